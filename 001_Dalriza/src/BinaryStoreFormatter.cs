/*
 * Writes and reads each value kind as a fixed binary layout over a BinaryWriter and BinaryReader
 * that are built when a stream is attached. Composite drawing values are written as their parts in
 * a fixed order through the primitive overloads. Each Read method consumes exactly what its Write
 * counterpart produced, in the same order, so both sides must change together. Colors carry a tag
 * byte and enums a width chosen from their underlying type, and the reader must mirror both;
 * byte-array lengths use the base class's escaped WriteCount.
 */
using System;
using System.Text;
using System.IO;

public class BinaryStoreFormatter : StoreFormatter
{
    public BinaryStoreFormatter()
    {
    }

    protected override void Write(bool val)
    {
        Writer.Write(val);
    }

    protected override void Write(byte val)
    {
        Writer.Write(val);
    }

    protected override void Write(sbyte val)
    {
        Writer.Write(val);
    }

    /// <summary>
    /// A char is stored as its 16-bit code through the ushort overload, so its width does not
    /// depend on the text encoding; ReadChar reverses it with ReadUInt16.
    /// </summary>
    protected override void Write(char val)
    {
        Write((ushort)val);
    }

    /// <summary>
    /// Only Ticks is stored and DateTimeKind is not written, so ReadDateTime returns values of
    /// Unspecified kind.
    /// </summary>
    protected override void Write(DateTime val)
    {
        Writer.Write(val.Ticks);
    }

    protected override void Write(decimal val)
    {
        Writer.Write(val);
    }

    protected override void Write(double val)
    {
        Writer.Write(val);
    }

    protected override void Write(short val)
    {
        Writer.Write(val);
    }

    protected override void Write(int val)
    {
        Writer.Write(val);
    }

    protected override void Write(long val)
    {
        Writer.Write(val);
    }

    protected override void Write(ushort val)
    {
        Writer.Write(val);
    }

    protected override void Write(uint val)
    {
        Writer.Write(val);
    }

    protected override void Write(ulong val)
    {
        Writer.Write(val);
    }

    protected override void Write(float val)
    {
        Writer.Write(val);
    }

    protected override void Write(string val)
    {
        Writer.Write(val);
    }

    /// <summary>
    /// The value is written at the width of its underlying type: an enum declared as byte takes one
    /// byte and a long enum takes eight. ReadEnum must be given the same enum type to read the same
    /// width. Underlying types outside the seven listed go to GenerateException.
    /// </summary>
    protected override void Write(Enum val)
    {
        Type baseType = Enum.GetUnderlyingType(val.GetType());
        if (baseType == typeof(Int32))
            Writer.Write(Convert.ToInt32(val));
        else if (baseType == typeof(byte))
            Writer.Write(Convert.ToByte(val));
        else if (baseType == typeof(Int16))
            Writer.Write(Convert.ToInt16(val));
        else if (baseType == typeof(Int64))
            Writer.Write(Convert.ToInt64(val));
        else if (baseType == typeof(UInt16))
            Writer.Write(Convert.ToUInt16(val));
        else if (baseType == typeof(UInt32))
            Writer.Write(Convert.ToUInt32(val));
        else if (baseType == typeof(UInt64))
            Writer.Write(Convert.ToUInt64(val));
        else
            GenerateException(new StoreFormatException(StringTable.Get(StringTable.StoreWriter_NotInt16)), false);
    }

    protected override void Write(System.Drawing.Color val)
    {
        // Empty is tested first because an empty color is not named, and its ToArgb would read
        // back through FromArgb as an ordinary color rather than Color.Empty.
        if (val.IsEmpty)
        {
            Write((byte)2);
            return;
        }

        // Tag 0 stores known and system colors by name only, so FromName rebuilds them on load.
        // Tag 1 stores any other color as one 32-bit ARGB int.
        if (val.IsNamedColor)
        {
            Write((byte)0);
            Write(val.Name);
        }
        else
        {
            Write((byte)1);
            Write(val.ToArgb());
        }
    }

    protected override void Write(System.Drawing.Point val)
    {
        Write(val.X);
        Write(val.Y);
    }

    protected override void Write(System.Drawing.PointF val)
    {
        Write(val.X);
        Write(val.Y);
    }

    protected override void Write(System.Drawing.Rectangle val)
    {
        // Location and then Size reach the Point and Size overloads, so a Rectangle is four ints
        // in the order X, Y, Width, Height, and ReadRectangle reads them in that order; RectangleF
        // is the same with floats.
        Write(val.Location);
        Write(val.Size);
    }

    protected override void Write(System.Drawing.RectangleF val)
    {
        Write(val.Location);
        Write(val.Size);
    }

    protected override void Write(System.Drawing.Size val)
    {
        Write(val.Width);
        Write(val.Height);
    }


    protected override void Write(System.Drawing.SizeF val)
    {
        Write(val.Width);
        Write(val.Height);
    }

    /// <summary>
    /// buf must not be null. Its length goes first through WriteCount (two bytes below 0xFFFF, six
    /// otherwise), so ReadBinary knows how many bytes follow.
    /// </summary>
    protected override void Write(byte[] buf)
    {
        WriteCount(buf.Length);
        Writer.Write(buf);
    }

    /// <summary>
    /// No length prefix is written, so the reader must already know the length and pass it to
    /// ReadRawBytes.
    /// </summary>
    protected override void WriteRawBytes(byte[] buf)
    {
        Writer.Write(buf);
    }

    protected override void Write(System.Guid guid)
    {
        // A Guid is always 16 bytes, so no length is stored and ReadGuid reads exactly 16.
        Writer.Write(guid.ToByteArray());
    }

    protected override bool ReadBoolean()
    {
        return Reader.ReadBoolean();
    }

    protected override byte ReadByte()
    {
        return Reader.ReadByte();
    }

    protected override sbyte ReadSByte()
    {
        return Reader.ReadSByte();
    }

    protected override char ReadChar()
    {
        return (char)Reader.ReadUInt16();
    }

    protected override DateTime ReadDateTime()
    {
        return new DateTime(Reader.ReadInt64());
    }

    protected override decimal ReadDecimal()
    {
        return Reader.ReadDecimal();
    }

    protected override double ReadDouble()
    {
        return Reader.ReadDouble();
    }

    protected override short ReadShort()
    {
        return Reader.ReadInt16();
    }

    protected override int ReadInt()
    {
        return Reader.ReadInt32();
    }

    protected override long ReadLong()
    {
        return Reader.ReadInt64();
    }

    protected override ushort ReadUShort()
    {
        return Reader.ReadUInt16();
    }

    protected override uint ReadUInt()
    {
        return Reader.ReadUInt32();
    }

    protected override ulong ReadULong()
    {
        return Reader.ReadUInt64();
    }

    protected override float ReadFloat()
    {
        return Reader.ReadSingle();
    }

    protected override string ReadString()
    {
        return Reader.ReadString();
    }

    protected override object ReadEnum(Type enumType)
    {
        // obj stays null only when GenerateException is overridden so that it does not throw.
        object obj = null;
        Type baseType = Enum.GetUnderlyingType(enumType);
        if (baseType == typeof(Int32))
            obj = Enum.ToObject(enumType, ReadInt());
        else if (baseType == typeof(byte))
            obj = Enum.ToObject(enumType, ReadByte());
        else if (baseType == typeof(Int16))
            obj = Enum.ToObject(enumType, ReadShort());
        else if (baseType == typeof(Int64))
            obj = Enum.ToObject(enumType, ReadLong());
        else if (baseType == typeof(UInt16))
            obj = Enum.ToObject(enumType, ReadUShort());
        else if (baseType == typeof(UInt32))
            obj = Enum.ToObject(enumType, ReadUInt());
        else if (baseType == typeof(UInt64))
            obj = Enum.ToObject(enumType, ReadULong());
        else
            GenerateException(new StoreFormatException(StringTable.Get(StringTable.StoreReader_InvalidEnumValue)), false);
        return obj;
    }

    protected override System.Drawing.Color ReadColor()
    {
        // The tags mirror Write(Color): 0 is a name, 1 is an ARGB int and 2 is Color.Empty. Any
        // other byte is reported with the tag value in the message.
        byte type = ReadByte();
        if (type == 1)
        {
            int arg = ReadInt();
            return System.Drawing.Color.FromArgb(arg);
        }
        else if (type == 0)
        {
            string name = ReadString();
            return System.Drawing.Color.FromName(name);
        }
        else if (type == 2)
        {
            return System.Drawing.Color.Empty;
        }
        else
        {
            GenerateException(new StoreFormatException(String.Format(StringTable.Get(StringTable.StoreReader_BadColorType), type)), false);
            return System.Drawing.Color.Empty;
        }
    }

    protected override System.Drawing.Point ReadPoint()
    {
        int x = ReadInt();
        int y = ReadInt();

        return new System.Drawing.Point(x, y);
    }

    protected override System.Drawing.PointF ReadPointF()
    {
        float x = ReadFloat();
        float y = ReadFloat();

        return new System.Drawing.PointF(x, y);
    }
    protected override System.Drawing.Rectangle ReadRectangle()
    {
        System.Drawing.Point point = ReadPoint();
        System.Drawing.Size size = ReadSize();

        return new System.Drawing.Rectangle(point, size);
    }

    protected override System.Drawing.RectangleF ReadRectangleF()
    {
        System.Drawing.PointF point = ReadPointF();
        System.Drawing.SizeF size = ReadSizeF();

        return new System.Drawing.RectangleF(point, size);
    }

    protected override System.Drawing.Size ReadSize()
    {
        int width = ReadInt();
        int height = ReadInt();

        return new System.Drawing.Size(width, height);
    }

    protected override System.Drawing.SizeF ReadSizeF()
    {
        float width = ReadFloat();
        float height = ReadFloat();

        return new System.Drawing.SizeF(width, height);
    }

    protected override System.Guid ReadGuid()
    {
        // If the stream ends early, ReadBytes returns fewer than 16 bytes and the Guid constructor
        // throws ArgumentException.
        byte[] tab = Reader.ReadBytes(16);
        return new System.Guid(tab);
    }

    protected override byte[] ReadBinary()
    {
        // Mirrors Write(byte[]): the count comes from ReadCount's escaped encoding, so a leading
        // ushort of 3 means three bytes follow.
        int count = ReadCount();
        return Reader.ReadBytes(count);
    }


    protected override byte[] ReadRawBytes(int length)
    {
        return Reader.ReadBytes(length);
    }

    /// <summary>
    /// Virtual so a subclass can supply its own writer; the base one exists only after a writable
    /// stream has been attached.
    /// </summary>
    protected virtual BinaryWriter Writer
    {
        get { return writer; }
    }

    protected virtual BinaryReader Reader
    {
        get { return reader; }
    }

    protected override Stream AttachedStream
    {
        get
        {
            return base.AttachedStream;
        }
        set
        {
            // The base setter only stores the stream; this override also keeps the reader and
            // writer bound to it.
            base.AttachedStream = value;

            // Setting null, as Save and Load do in their finally blocks, leaves the existing
            // reader and writer in place. They are rebuilt only when a different stream is
            // attached, as compared through BaseStream.
            if (value != null)
            {
                if (reader == null || reader.BaseStream != value)
                {
                    if (value.CanRead)
                    {
                        // Strings are written as their UTF-7 encoded bytes with a length prefix,
                        // so the reader must be built with the same encoding as the writer.
                        reader = new BinaryReader(value,System.Text.Encoding.UTF7);
                    }
                }
                if (writer == null || writer.BaseStream != value)
                {
                    if (value.CanWrite)
                    {
                        writer = new BinaryWriter(value, System.Text.Encoding.UTF7);
                    }
                }
            }
        }
    }

    private System.IO.BinaryWriter writer;
    private System.IO.BinaryReader reader;
}
