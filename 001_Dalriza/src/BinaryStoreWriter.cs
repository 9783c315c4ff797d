using System;
using System.IO;

/// <summary>
/// Writes a stream of stored objects behind a header (the stream's guid and version) and reads it back; tells which
/// objects the binary store (BinaryStoreFormatter) can save.
/// </summary>
public class BinaryStoreWriter
{
	private Guid streamId;
	private int version;

	/// <summary>A reader: it takes the stream's guid and version from the header.</summary>
	public BinaryStoreWriter()
	{
	}

	/// <summary>A writer of a stream with the given guid and version.</summary>
	public BinaryStoreWriter(Guid streamId, int version)
	{
		this.streamId = streamId;
		this.version = version;
	}

	/// <summary>Writes the header and returns the serializer that saves the objects after it.</summary>
	public IStreamSerializer SaveBinary(Stream stream)
	{
		BinaryWriter writer = new BinaryWriter(stream);
		writer.Write(streamId.ToByteArray());
		writer.Write(version);
		writer.Flush();
		return new BinaryStoreFormatter();
	}

	/// <summary>Reads the header and returns the serializer that loads the objects after it.</summary>
	public IStreamSerializer LoadBinary(Stream stream)
	{
		BinaryReader reader = new BinaryReader(stream);
		streamId = new Guid(reader.ReadBytes(16));
		version = reader.ReadInt32();
		return new BinaryStoreFormatter();
	}

	public Guid StreamId
	{
		get { return streamId; }
	}

	public int Version
	{
		get { return version; }
	}

	/// <summary>
	/// True when the value's type carries a PersistentType attribute or the store holds a surrogate for it.
	/// </summary>
	public static bool CanWrite(object value)
	{
		if (value == null)
			return false;
		return ObjectStoreHelper.FindStructureAttribute(value) != null || new BinaryStoreFormatter().HasSurrogate(value.GetType());
	}
}
