/*
 * Describes the one-byte type tag stored with each field, and reads and writes field values
 * according to that tag. The low five bits pick a base type from 0 to 28, the 32 bit marks an
 * array of that type and the 128 bit marks an extension. The named static instances cover the base
 * codes. FromValue and FromType choose a tag for a CLR value or type, and WriteTo and ReadFrom put
 * the tag itself on a stream. The Write and Read methods then encode the value through
 * IStoreStream and IStoreObjectStream. Arrays are written in one call but read in two: ReadArray
 * builds an empty array from the stored shape, then ReadArrayItems fills it.
 */
using System.Collections;

public struct StoreFieldType
{
    public static readonly StoreFieldType Boolean;
    public static readonly StoreFieldType Byte;
    public static readonly StoreFieldType Char;
    public static readonly StoreFieldType DateTime;
    public static readonly StoreFieldType DbNull;
    public static readonly StoreFieldType Decimal;
    public static readonly StoreFieldType Double;
    public static readonly StoreFieldType Guid;
    public static readonly StoreFieldType Int16;
    public static readonly StoreFieldType Int32;
    public static readonly StoreFieldType Int64;
    public static readonly StoreFieldType SByte;
    public static readonly StoreFieldType Single;
    public static readonly StoreFieldType String;
    public static readonly StoreFieldType UInt16;
    public static readonly StoreFieldType UInt32;
    public static readonly StoreFieldType UInt64;
    public static readonly StoreFieldType TimeSpan;
    public static readonly StoreFieldType Point;
    public static readonly StoreFieldType PointF;
    public static readonly StoreFieldType Rectangle;
    public static readonly StoreFieldType RectangleF;
    public static readonly StoreFieldType Size;
    public static readonly StoreFieldType SizeF;
    public static readonly StoreFieldType Color;
    public static readonly StoreFieldType Null;
    public static readonly StoreFieldType Unknown;
    public static readonly StoreFieldType Structure;

    /// <summary>
    /// Maps the CLR types of the supported value structures (TimeSpan and the System.Drawing types)
    /// to their tags, so FromType can name them before it falls back to the generic Structure tag.
    /// </summary>
    private static Hashtable structureTypes;
    /// <summary>
    /// Type objects cached once, so FromType can match the most common types by reference before it
    /// calls Type.GetTypeCode.
    /// </summary>
    private static System.Type int32Type;
    private static System.Type booleanType;
    private static System.Type dateTimeType;
    private static System.Type byteType;
    private static System.Type stringType;
    private static System.Type guidType;

    /// <summary>
    /// The whole tag: base code in bits 0 to 4, array flag in the 32 bit, extension flag in the 128
    /// bit.
    /// </summary>
    private byte code;

    static StoreFieldType()
    {
        Boolean = new StoreFieldType(0);
        Byte = new StoreFieldType(1);
        Char = new StoreFieldType(2);
        DateTime = new StoreFieldType(3);
        DbNull = new StoreFieldType(4);
        Decimal = new StoreFieldType(5);
        Double = new StoreFieldType(6);
        Guid = new StoreFieldType(8);
        Int16 = new StoreFieldType(9);
        Int32 = new StoreFieldType(10);
        Int64 = new StoreFieldType(11);
        SByte = new StoreFieldType(12);
        Single = new StoreFieldType(13);
        String = new StoreFieldType(14);
        UInt16 = new StoreFieldType(15);
        UInt32 = new StoreFieldType(16);
        UInt64 = new StoreFieldType(17);
        TimeSpan = new StoreFieldType(18);
        Point = new StoreFieldType(19);
        PointF = new StoreFieldType(20);
        Rectangle = new StoreFieldType(21);
        RectangleF = new StoreFieldType(22);
        Size = new StoreFieldType(23);
        SizeF = new StoreFieldType(24);
        Color = new StoreFieldType(25);
        Null = new StoreFieldType(26);
        Unknown = new StoreFieldType(27);
        Structure = new StoreFieldType(28);

        int32Type = typeof(int);
        booleanType = typeof(bool);
        dateTimeType = typeof(System.DateTime);
        byteType = typeof(byte);
        stringType = typeof(string);
        guidType = typeof(System.Guid);

        structureTypes = new Hashtable();
        structureTypes[typeof(System.TimeSpan)] = TimeSpan;
        structureTypes[typeof(System.Drawing.Point)] = Point;
        structureTypes[typeof(System.Drawing.PointF)] = PointF;
        structureTypes[typeof(System.Drawing.Rectangle)] = Rectangle;
        structureTypes[typeof(System.Drawing.RectangleF)] = RectangleF;
        structureTypes[typeof(System.Drawing.Size)] = Size;
        structureTypes[typeof(System.Drawing.SizeF)] = SizeF;
        structureTypes[typeof(System.Drawing.Color)] = Color;
    }

    /// <summary>
    /// The field is assigned before the check because a struct constructor must set every field.
    /// IsValidCode tests only the low five bits, so flagged codes such as 42 (Int32 array) or 138
    /// (Int32 with extension) are accepted.
    /// </summary>
    public StoreFieldType(byte code)
    {
        this.code = code;
        if (!IsValidCode(code))
        {
            throw new StoreFormatException(string.Format(StringTable.a(""), (object)code));
        }
    }

    /// <summary>
    /// Compares the full byte, flags included, so Int32 (10) and an Int32 array (42) are not equal;
    /// IsCompatibleWith gives the looser test.
    /// </summary>
    public static bool operator ==(StoreFieldType left, StoreFieldType right)
    {
        return left.code == right.code;
    }

    public static bool operator !=(StoreFieldType left, StoreFieldType right)
    {
        return !(left == right);
    }

    public override bool Equals(object obj)
    {
        if (obj is StoreFieldType)
        {
            return code == ((StoreFieldType)obj).code;
        }
        return false;
    }

    public override int GetHashCode()
    {
        return base.GetHashCode();
    }

    /// <summary>
    /// Tags are compatible when they are identical; when they share a base type and array flag,
    /// ignoring only the extension bit (10 and 138 match); when both are structures; or when either
    /// one is nullable, meaning Null, a non-array string or any array.
    /// </summary>
    public bool IsCompatibleWith(StoreFieldType other)
    {
        if (code == other.code)
        {
            return true;
        }
        if (BaseType == other.BaseType && IsArray == other.IsArray)
        {
            return true;
        }
        if (IsStruct && other.IsStruct)
        {
            return true;
        }
        if (IsNullable || other.IsNullable)
        {
            return true;
        }
        return false;
    }

    /// <summary>
    /// Takes a base code only; a code carrying the array or extension bit falls to default and
    /// returns null. Null, Unknown and Structure all map to object, so CreateArray builds an
    /// object[] for them.
    /// </summary>
    public static System.Type GetClrType(byte code)
    {
        switch (code)
        {
            case 0:
                return typeof(bool);
            case 1:
                return typeof(byte);
            case 2:
                return typeof(char);
            case 3:
                return typeof(System.DateTime);
            case 4:
                return typeof(System.DBNull);
            case 5:
                return typeof(decimal);
            case 6:
                return typeof(double);
            case 8:
                return typeof(System.Guid);
            case 9:
                return typeof(short);
            case 10:
                return typeof(int);
            case 11:
                return typeof(long);
            case 12:
                return typeof(sbyte);
            case 13:
                return typeof(float);
            case 14:
                return typeof(string);
            case 15:
                return typeof(ushort);
            case 16:
                return typeof(uint);
            case 17:
                return typeof(ulong);
            case 18:
                return typeof(System.TimeSpan);
            case 19:
                return typeof(System.Drawing.Point);
            case 20:
                return typeof(System.Drawing.PointF);
            case 21:
                return typeof(System.Drawing.Rectangle);
            case 22:
                return typeof(System.Drawing.RectangleF);
            case 23:
                return typeof(System.Drawing.Size);
            case 24:
                return typeof(System.Drawing.SizeF);
            case 25:
                return typeof(System.Drawing.Color);
            case 26:
            case 27:
            case 28:
                return typeof(object);
            default:
                return null;
        }
    }

    public void WriteTo(IStoreStream stream)
    {
        stream.Write(code);
    }

    /// <summary>
    /// An invalid byte is first reported through the stream's GenerateException. If that call
    /// returns rather than throws, the constructor's own check still throws.
    /// </summary>
    public static StoreFieldType ReadFrom(IStoreObjectStream stream)
    {
        byte value = stream.Byte();
        if (!IsValidCode(value))
        {
            stream.GenerateException(new StoreFormatException(string.Format(StringTable.a(""), (object)value)), false);
        }
        return new StoreFieldType(value);
    }

    public static bool IsValidCode(byte code)
    {
        // Masks with 31 so the array and extension flags do not affect validity; a base value
        // above 28 is rejected.
        return (code & 31) <= 28;
    }

    public static StoreFieldType FromValue(object value)
    {
        if (value == null)
        {
            return Null;
        }
        return FromType(value.GetType());
    }

    /// <summary>
    /// Lookups by reference come first for the six cached types; other types go through their
    /// TypeCode. An enum reports the TypeCode of its underlying type, so an int-backed enum gets
    /// Int32.
    /// </summary>
    public static StoreFieldType FromType(System.Type type)
    {
        if ((object)type == (object)int32Type)
        {
            return Int32;
        }
        if ((object)type == (object)booleanType)
        {
            return Boolean;
        }
        if ((object)type == (object)guidType)
        {
            return Guid;
        }
        if ((object)type == (object)dateTimeType)
        {
            return DateTime;
        }
        if ((object)type == (object)byteType)
        {
            return Byte;
        }
        if ((object)type == (object)stringType)
        {
            return String;
        }
        switch (System.Type.GetTypeCode(type))
        {
            case System.TypeCode.Boolean:
                return Boolean;
            case System.TypeCode.Byte:
                return Byte;
            case System.TypeCode.Char:
                return Char;
            case System.TypeCode.DateTime:
                return DateTime;
            case System.TypeCode.DBNull:
                return DbNull;
            case System.TypeCode.Decimal:
                return Decimal;
            case System.TypeCode.Double:
                return Double;
            case System.TypeCode.Empty:
                return Null;
            case System.TypeCode.Int16:
                return Int16;
            case System.TypeCode.Int32:
                return Int32;
            case System.TypeCode.Int64:
                return Int64;
            case System.TypeCode.SByte:
                return SByte;
            case System.TypeCode.Single:
                return Single;
            case System.TypeCode.String:
                return String;
            case System.TypeCode.UInt16:
                return UInt16;
            case System.TypeCode.UInt32:
                return UInt32;
            case System.TypeCode.UInt64:
                return UInt64;
            case System.TypeCode.Object:
                // Array types recurse on the element type and set the array flag, so int[] becomes
                // 10 | 32 = 42. Only one flag exists, so int[][] also yields 42.
                if (type.IsArray)
                {
                    StoreFieldType elementType = FromType(type.GetElementType());
                    elementType.IsArray = true;
                    return elementType;
                }
                // Value types known to structureTypes get their own tag. Any other value type,
                // such as a user struct or Nullable<T>, gets Structure, and non-array reference
                // types get Null.
                if (type.IsValueType)
                {
                    object structureType = structureTypes[(object)type];
                    if (structureType != null)
                    {
                        return (StoreFieldType)structureType;
                    }
                    return Structure;
                }
                return Null;
            default:
                return Null;
        }
    }

    /// <summary>
    /// Uses the base code, so the array and extension bits do not change how the value is encoded.
    /// An InvalidCastException from the unboxing casts in WriteValue, which happens when value does
    /// not match the tag, is reported as a StoreFormatException.
    /// </summary>
    public void WriteObject(object value, IStoreObjectStream stream)
    {
        try
        {
            WriteValue(value, BaseType.Code, stream);
        }
        catch (System.InvalidCastException ex)
        {
            stream.GenerateException(new StoreFormatException(StringTable.a(""), ex), false);
        }
    }

    public void WriteString(object value, IStoreObjectStream stream)
    {
        ((IStoreStream)stream).Write((string)value);
    }

    public object ReadObject(IStoreObjectStream stream)
    {
        return ReadValue(BaseType.Code, stream);
    }

    public string ReadString(IStoreObjectStream stream)
    {
        return stream.String();
    }

    public void WriteBinary(object value, IStoreObjectStream stream)
    {
        byte[] data = (byte[])value;
        ((IStoreStream)stream).Write(data);
    }

    public byte[] ReadBinary(IStoreObjectStream stream)
    {
        return stream.Binary();
    }

    /// <summary>
    /// Reads only the shape written by WriteArray: a multi-dimensional flag, then a rank if the
    /// flag is set, then one length per dimension. The returned array is empty until ReadArrayItems
    /// fills it from the same stream.
    /// </summary>
    public System.Array ReadArray(IStoreObjectStream stream)
    {
        bool multiDimensional = stream.Boolean();
        int rank = 1;
        if (multiDimensional)
        {
            rank = stream.ReadCount();
        }
        int[] lengths = new int[rank];
        for (int index = 0; index < rank; index++)
        {
            int length = stream.ReadCount();
            lengths[index] = length;
        }
        return CreateArray(lengths);
    }

    /// <summary>
    /// The rank is written only when it is above 1, and ReadArray treats a missing rank as 1. The
    /// lengths always follow, one per dimension.
    /// </summary>
    public void WriteArray(System.Array array, IStoreObjectStream stream)
    {
        IStoreStream output = (IStoreStream)stream;
        output.Write(array.Rank > 1);
        if (array.Rank > 1)
        {
            output.WriteCount(array.Rank);
        }
        for (int index = 0; index < array.Rank; index++)
        {
            output.WriteCount(array.GetLength(index));
        }
        // A one-dimensional byte array is written as raw bytes, with no per-item encoding.
        // ReadArrayItems checks the same condition to read it back.
        if (BaseType == Byte && array.Rank == 1)
        {
            WriteRawArray(array, stream);
            return;
        }
        // Array enumeration runs in row-major order, the order ReadArrayItems rebuilds. Fixed-size
        // items are encoded inline, while strings and Null, Unknown or Structure items go through
        // SaveObject.
        foreach (object item in array)
        {
            if (IsFixedSizeCode(BaseType.Code))
            {
                WriteValue(item, BaseType.Code, stream);
            }
            else
            {
                output.SaveObject(item);
            }
        }
    }

    public void ReadArrayItems(System.Array array, IStoreObjectStream stream)
    {
        if (BaseType == Byte && array.Rank == 1)
        {
            ReadRawArray(array, stream);
            return;
        }
        // Turns the flat counter into row-major indices, with the last dimension varying fastest,
        // to match the write order. In a 2x3 array, count 4 gives 4 % 3 = 1 and rest 1 for
        // dimension 1, then 1 % 2 = 1 for dimension 0, so [1,1].
        int[] indices = new int[array.Rank];
        for (int count = 0; count < array.Length; count++)
        {
            int rest = count;
            for (int dimension = array.Rank - 1; dimension >= 0; dimension--)
            {
                indices[dimension] = rest % array.GetLength(dimension);
                rest /= array.GetLength(dimension);
            }
            // Must mirror the choice in WriteArray, or the reader would decode inline values as
            // objects and lose its place in the stream.
            object item = IsFixedSizeCode(BaseType.Code) ? ReadValue(BaseType.Code, stream) : stream.LoadObject();
            array.SetValue(item, indices);
        }
    }

    private void WriteValue(object value, byte valueCode, IStoreObjectStream stream)
    {
        IStoreStream output = (IStoreStream)stream;
        switch (valueCode)
        {
            case 0:
                output.Write((bool)value);
                return;
            case 1:
                output.Write((byte)value);
                return;
            case 2:
                output.Write((char)value);
                return;
            case 3:
                output.Write((System.DateTime)value);
                return;
            // DBNull carries no data, but one false boolean is written as a placeholder; ReadValue
            // reads and discards it.
            case 4:
                output.Write(false);
                return;
            case 5:
                output.Write((decimal)value);
                return;
            case 6:
                output.Write((double)value);
                return;
            case 8:
                output.Write((System.Guid)value);
                return;
            case 9:
                output.Write((short)value);
                return;
            case 10:
                output.Write((int)value);
                return;
            case 11:
                output.Write((long)value);
                return;
            case 12:
                output.Write((sbyte)value);
                return;
            case 13:
                output.Write((float)value);
                return;
            case 14:
                output.Write((string)value);
                return;
            case 15:
                output.Write((ushort)value);
                return;
            case 16:
                output.Write((uint)value);
                return;
            case 17:
                output.Write((ulong)value);
                return;
            case 19:
                output.Write((System.Drawing.Point)value);
                return;
            case 20:
                output.Write((System.Drawing.PointF)value);
                return;
            case 21:
                output.Write((System.Drawing.Rectangle)value);
                return;
            case 22:
                output.Write((System.Drawing.RectangleF)value);
                return;
            case 23:
                output.Write((System.Drawing.Size)value);
                return;
            case 24:
                output.Write((System.Drawing.SizeF)value);
                return;
            case 25:
                output.Write((System.Drawing.Color)value);
                return;
            // TimeSpan is stored as its tick count in a long, and ReadValue rebuilds it with the
            // TimeSpan(long) constructor.
            case 18:
                output.Write(((System.TimeSpan)value).Ticks);
                return;
            // Null, Unknown and Structure have no inline encoding and are reported as a format
            // error.
            case 26:
            case 27:
            case 28:
                stream.GenerateException(new StoreFormatException(StringTable.a("\u0019;445.z-(3.?z580?9.z(?<?(?49?z;)z*(373.3,?z,;6/?")), false);
                return;
            default:
                stream.GenerateException(new StoreFormatException(StringTable.a("")), false);
                return;
        }
    }

    /// <summary>
    /// Decodes one value for a base code, matching WriteValue case by case. For codes it cannot
    /// decode it reports an error, and returns null if GenerateException returns.
    /// </summary>
    private object ReadValue(byte valueCode, IStoreObjectStream stream)
    {
        switch (valueCode)
        {
            case 0:
                return stream.Boolean();
            case 1:
                return stream.Byte();
            case 2:
                return stream.Char();
            case 3:
                return stream.DateTime();
            case 4:
                stream.Boolean();
                return System.DBNull.Value;
            case 5:
                return stream.Decimal();
            case 6:
                return stream.Double();
            case 8:
                return stream.Guid();
            case 9:
                return stream.Short();
            case 10:
                return stream.Int();
            case 11:
                return stream.Long();
            case 12:
                return stream.SByte();
            case 13:
                return stream.Float();
            case 14:
                return stream.String();
            case 15:
                return stream.UShort();
            case 16:
                return stream.UInt();
            case 17:
                return stream.ULong();
            case 19:
                return stream.Point();
            case 20:
                return stream.PointF();
            case 21:
                return stream.Rectangle();
            case 22:
                return stream.RectangleF();
            case 23:
                return stream.Size();
            case 24:
                return stream.SizeF();
            case 25:
                return stream.Color();
            case 18:
                long ticks = stream.Long();
                return new System.TimeSpan(ticks);
            case 26:
            case 27:
            case 28:
                stream.GenerateException(new StoreFormatException(StringTable.a("\u0019;445.z-(3.?z580?9.z(?<?(?49?z;)z*(373.3,?z,;6/?")), false);
                break;
            default:
                stream.GenerateException(new StoreFormatException(StringTable.a("")), false);
                break;
        }
        return null;
    }

    /// <summary>
    /// The element type comes from the base code, so an Int32-array tag (42) creates an int array
    /// with the given lengths.
    /// </summary>
    private System.Array CreateArray(int[] lengths)
    {
        return System.Array.CreateInstance(GetClrType(BaseType.Code), lengths);
    }

    /// <summary>
    /// True only for non-array tags whose base is neither String (14) nor Null, Unknown or
    /// Structure (26 to 28). DBNull counts as fixed because it writes a single placeholder boolean.
    /// </summary>
    private static bool IsFixedSizeCode(byte code)
    {
        return (code & 32) == 0 && (code & 31) != 14 && (code & 31) < 26;
    }

    private void WriteRawArray(System.Array array, IStoreObjectStream stream)
    {
        stream.WriteRawBytes((byte[])array);
    }

    /// <summary>
    /// Reads exactly array.Length bytes, the count that WriteArray already stored as the single
    /// dimension length.
    /// </summary>
    private void ReadRawArray(System.Array array, IStoreObjectStream stream)
    {
        byte[] data = stream.ReadRawBytes(array.Length);
        System.Array.Copy(data, 0, array, 0, array.Length);
    }

    /// <summary>
    /// Keeps only bits 0 to 4, dropping both the array and extension flags.
    /// </summary>
    public StoreFieldType BaseType
    {
        get { return new StoreFieldType((byte)(code & 31)); }
    }

    /// <summary>
    /// The setter stores the byte without the validation the constructor applies.
    /// </summary>
    public byte Code
    {
        get { return code; }
        set { code = value; }
    }

    public bool IsFixedSize
    {
        get { return IsFixedSizeCode(code); }
    }

    public bool IsArray
    {
        get { return (code & 32) != 0; }
        // 223 clears only the 32 bit and leaves the base code and extension bit unchanged.
        set
        {
            if (value)
            {
                code |= 32;
                return;
            }
            code &= 223;
        }
    }

    /// <summary>
    /// Strings, arrays and the Null tag are the tags whose values may be null. A string array (46)
    /// is nullable through IsArray.
    /// </summary>
    public bool IsNullable
    {
        get { return TypeWithoutExtension == Null || IsString || IsArray; }
    }

    /// <summary>
    /// Compares after removing only the extension bit, so a Structure array (60) is not a structure
    /// here.
    /// </summary>
    public bool IsStruct
    {
        get { return TypeWithoutExtension == Structure; }
    }

    public bool IsUnknown
    {
        get { return TypeWithoutExtension == Unknown; }
    }

    /// <summary>
    /// 127 clears only the 128 bit, so the base code and array flag are unchanged.
    /// </summary>
    public bool HasExtension
    {
        get { return (code & 128) != 0; }
        set
        {
            if (value)
            {
                code |= 128;
                return;
            }
            code &= 127;
        }
    }

    /// <summary>
    /// A string array gives false here, even though its base type is String.
    /// </summary>
    public bool IsString
    {
        get { return BaseType == String && !IsArray; }
    }

    /// <summary>
    /// Clears the extension bit but keeps the array flag. This is why IsStruct and IsUnknown are
    /// false for arrays, and IsNullable sees an array of Null (58) as nullable only through
    /// IsArray.
    /// </summary>
    public StoreFieldType TypeWithoutExtension
    {
        get { return new StoreFieldType((byte)(code & 127)); }
    }
}
