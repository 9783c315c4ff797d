/*
 * Classifies a runtime value as a TELNOLIXTypeCode and converts values to and from text by that
 * code. GetTypeCode picks the code. ToText formats primitives with XmlConvert, byte arrays with
 * StringHelper.ToBase64, and Internal values as BinaryStoreFormatter bytes encoded the same way;
 * FromText reverses this. The text alone does not say its type, so a caller has to keep the code
 * with it and hand the same code to FromText. An optional IObjectBinder is used only when loading
 * Internal values.
 */
using System;
using System.IO;
using System.Xml;

using Dalriza;

public class TypeCodeConverter
{
	/// <summary>
	/// Private constructor: all members are static.
	/// </summary>
	private TypeCodeConverter ( )
	{
	}

	/// <summary>
	/// Null maps to Empty before GetType is called. Otherwise the CLR TypeCode decides; for
	/// example, 42 gives Int32 and "a" gives String. Values whose TypeCode is Object go to the
	/// checks below.
	/// </summary>
	public static TELNOLIXTypeCode GetTypeCode ( object value )
	{
		if ( value == null )
		{
			return TELNOLIXTypeCode.Empty;
		}
		switch ( Type.GetTypeCode ( value.GetType ( ) ) )
		{
			case TypeCode.Boolean:
			{
				return TELNOLIXTypeCode.Boolean;
			}
			case TypeCode.Byte:
			{
				return TELNOLIXTypeCode.Byte;
			}
			case TypeCode.Char:
			{
				return TELNOLIXTypeCode.Char;
			}
			case TypeCode.DateTime:
			{
				return TELNOLIXTypeCode.DateTime;
			}
			case TypeCode.DBNull:
			{
				return TELNOLIXTypeCode.DBNull;
			}
			case TypeCode.Decimal:
			{
				return TELNOLIXTypeCode.Decimal;
			}
			case TypeCode.Double:
			{
				return TELNOLIXTypeCode.Double;
			}
			case TypeCode.Empty:
			{
				return TELNOLIXTypeCode.Empty;
			}
			case TypeCode.Int16:
			{
				return TELNOLIXTypeCode.Int16;
			}
			case TypeCode.Int32:
			{
				return TELNOLIXTypeCode.Int32;
			}
			case TypeCode.Int64:
			{
				return TELNOLIXTypeCode.Int64;
			}
			case TypeCode.SByte:
			{
				return TELNOLIXTypeCode.SByte;
			}
			case TypeCode.Single:
			{
				return TELNOLIXTypeCode.Single;
			}
			case TypeCode.String:
			{
				return TELNOLIXTypeCode.String;
			}
			case TypeCode.UInt16:
			{
				return TELNOLIXTypeCode.UInt16;
			}
			case TypeCode.UInt32:
			{
				return TELNOLIXTypeCode.UInt32;
			}
			case TypeCode.UInt64:
			{
				return TELNOLIXTypeCode.UInt64;
			}
			case TypeCode.Object:
			{
				// Order matters: byte[], Guid and TimeSpan are tested before IModelElement and
				// BinaryStoreWriter.CanWrite, so a value matching several tests gets the first
				// one's code; a value matching none raises ArgumentException naming its type.
				if ( value is byte [ ] )
				{
					return TELNOLIXTypeCode.ByteArray;
				}
				else if (value is Guid)
				{
					return TELNOLIXTypeCode.Guid;
				}
				else 
				if ( value is TimeSpan )
				{
					return TELNOLIXTypeCode.TimeSpan;
				}
				else if ( value is IModelElement )
				{
					return TELNOLIXTypeCode.ModelSerializable;
				}
				else if ( BinaryStoreWriter.CanWrite ( value ) )
				{
					return TELNOLIXTypeCode.Internal;
				}
				else 
				{
					throw new ArgumentException ( 
						string.Format ( StringTable.a (
						"\u001580?9.z5<z.#*?z}!j'}z9;445.z8?z*?()3).?>z-3.2z*(?<?(?49?)" ) ,
						(object) value.GetType( ).Name ) , 
						StringTable.a ( "580" ) );
				}
			}
			default:
			{
				return TELNOLIXTypeCode.Empty;
			}
		}
	}

	public static string ToText ( object value , 
		TELNOLIXTypeCode typeCode )
	{
		// The casts unbox, so value must be of exactly the code's type: a boxed int passed with
		// Int64 throws InvalidCastException. ModelSerializable and any other code without a case
		// here give string.Empty.
		switch ( typeCode )
		{
			case TELNOLIXTypeCode.Boolean:
			{
				return XmlConvert.ToString ( (bool)value );
			}
			case TELNOLIXTypeCode.Byte:
			{
				return XmlConvert.ToString ( (byte)value );
			}
			case TELNOLIXTypeCode.ByteArray:
			{
				return StringHelper.ToBase64 ( (byte [])value );
			}
			case TELNOLIXTypeCode.Char:
			{
				return XmlConvert.ToString ( (char)value );
			}
			case TELNOLIXTypeCode.DateTime:
			{
				return XmlConvert.ToString ( (DateTime) value );
			}
			// DBNull and Empty write fixed StringTable text; FromText ignores the text for these
			// codes.
			case TELNOLIXTypeCode.DBNull:
			{
				return StringTable.a ( "" );
			}
			case TELNOLIXTypeCode.Decimal:
			{
				return XmlConvert.ToString ( (decimal)value );
			}
			case TELNOLIXTypeCode.Double:
			{
				return XmlConvert.ToString ( (double)value );
			}
			case TELNOLIXTypeCode.Empty:
			{
				return StringTable.a ( "4/66" );
			}
			case TELNOLIXTypeCode.Guid:
			{
				return XmlConvert.ToString ( (Guid) value );
			}
			case TELNOLIXTypeCode.Int16:
			{
				return XmlConvert.ToString ( (short)value );
			}
			case TELNOLIXTypeCode.Int32:
			{
				return XmlConvert.ToString ( (int)value );
			}
			case TELNOLIXTypeCode.Int64:
			{
				return XmlConvert.ToString ( (long)value );
			}
			case TELNOLIXTypeCode.SByte:
			{
				return XmlConvert.ToString ( (sbyte)value );
			}
			case TELNOLIXTypeCode.Single:
			{
				return XmlConvert.ToString ( (float)value );
			}
			// Strings pass through unchanged, without encoding.
			case TELNOLIXTypeCode.String:
			{
				return (string)value;
			}
			case TELNOLIXTypeCode.TimeSpan:
			{
				return XmlConvert.ToString ( (TimeSpan) value );
			}
			case TELNOLIXTypeCode.UInt16:
			{
				return XmlConvert.ToString ( (ushort)value );
			}
			case TELNOLIXTypeCode.UInt32:
			{
				return XmlConvert.ToString ( (uint)value );
			}
			case TELNOLIXTypeCode.UInt64:
			{
				return XmlConvert.ToString ( (ulong)value );
			}
			case TELNOLIXTypeCode.Internal:
			{
				// Internal values go through SerializeObject, which uses BinaryStoreFormatter and
				// then base64.
				return SerializeObject ( value );
			}
			default:
			{
				return string.Empty;
			}
		}
	}
	/// <summary>
	/// Parses text back by code. The XmlConvert calls throw FormatException or OverflowException on
	/// malformed or out-of-range text; for example, "300" read as Byte overflows. Codes without a
	/// case, ModelSerializable included, return string.Empty rather than null.
	/// </summary>
	public static object FromText ( string text , 
		TELNOLIXTypeCode typeCode , IObjectBinder binder )
	{
		switch ( typeCode )
		{
			case TELNOLIXTypeCode.Boolean:
			{
				return XmlConvert.ToBoolean ( text );
			}
			case TELNOLIXTypeCode.Byte:
			{
				return XmlConvert.ToByte ( text );
			}
			case TELNOLIXTypeCode.ByteArray:
			{
				return StringHelper.TryFromBase64 ( text );
			}
			case TELNOLIXTypeCode.Char:
			{
				return XmlConvert.ToChar ( text );
			}
			case TELNOLIXTypeCode.DateTime:
			{
				return XmlConvert.ToDateTime ( text );
			}
			case TELNOLIXTypeCode.DBNull:
			{
				// DBNull.Value here and null for Empty come back regardless of text, matching
				// ToText's fixed strings.
				return DBNull.Value;
			}
			case TELNOLIXTypeCode.Decimal:
			{
				return XmlConvert.ToDecimal ( text );
			}
			case TELNOLIXTypeCode.Double:
			{
				return XmlConvert.ToDouble ( text );
			}
			case TELNOLIXTypeCode.Empty:
			{
				return null;
			}
			case TELNOLIXTypeCode.Guid:
			{
				return XmlConvert.ToGuid ( text );
			}
			case TELNOLIXTypeCode.Int16:
			{
				return XmlConvert.ToInt16 ( text );
			}
			case TELNOLIXTypeCode.Int32:
			{
				return XmlConvert.ToInt32 ( text );
			}
			case TELNOLIXTypeCode.Int64:
			{
				return XmlConvert.ToInt64 ( text );
			}
			case TELNOLIXTypeCode.SByte:
			{
				return XmlConvert.ToSByte ( text );
			}
			case TELNOLIXTypeCode.Single:
			{
				return XmlConvert.ToSingle ( text );
			}
			case TELNOLIXTypeCode.String:
			{
				return text;
			}
			case TELNOLIXTypeCode.TimeSpan:
			{
				return XmlConvert.ToTimeSpan ( text );
			}
			case TELNOLIXTypeCode.UInt16:
			{
				return XmlConvert.ToUInt16 ( text );
			}
			case TELNOLIXTypeCode.UInt32:
			{
				return XmlConvert.ToUInt32 ( text );
			}
			case TELNOLIXTypeCode.UInt64:
			{
				return XmlConvert.ToUInt64 ( text );
			}
			case TELNOLIXTypeCode.Internal:
			{
				// binder is used only for Internal values; other codes ignore it.
				return DeserializeObject ( text, binder );
			}
			default:
			{
				return string.Empty;
			}
		}
	}

	/// <summary>
	/// Saves value with a new BinaryStoreFormatter into a MemoryStream and base64-encodes the
	/// bytes. ToArray is called after Close, which MemoryStream allows, so the buffer is read once
	/// the formatter has finished writing.
	/// </summary>
	protected static string SerializeObject ( object value )
	{
		MemoryStream stream = new MemoryStream ( );

		try 
		{
			BinaryStoreFormatter formatter = new BinaryStoreFormatter ( );

			formatter.Save ( stream , value );
		}
		finally 
		{
			stream.Close ( );
		}

		return StringHelper.ToBase64 ( stream.ToArray ( ) );
	}
	protected static object DeserializeObject ( string text , IObjectBinder binder )
	{
		object result = null;

		// When TryFromBase64 gives null, result stays null and no formatter is created.
		byte [] data = StringHelper.TryFromBase64 ( text );

		if ( data != null )
		{
			MemoryStream stream  = new MemoryStream ( data );

			try 
			{
				BinaryStoreFormatter formatter = new BinaryStoreFormatter ( );

				// The binder is set only when one is given; otherwise the formatter keeps its own
				// default.
				if ( binder != null )
				{
					formatter.Binder = binder;
				}
				result = formatter.Load ( stream );
			}
			finally
			{
				stream.Close ( );
			}
		}

		return result;
	}
}
