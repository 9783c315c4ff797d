using System.IO;

/// <summary>
/// Saves an object graph to a stream and loads it back.
/// </summary>
public interface IStreamSerializer
{
	void Save(Stream serializationStream, object graph);
	object Load(Stream serializationStream);
	void Load(Stream serializationStream, object graph);
}
