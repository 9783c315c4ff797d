using System;

/// <summary>
/// A stream of stored values: each value type is written and read back by its own member; objects go through
/// SaveObject/LoadObject.
/// </summary>
public interface IStoreStream
{
	void Write(bool val);
	void Write(byte val);
	void Write(sbyte val);
	void Write(char val);
	void Write(DateTime val);
	void Write(decimal val);
	void Write(double val);
	void Write(short val);
	void Write(int val);
	void Write(long val);
	void Write(ushort val);
	void Write(uint val);
	void Write(ulong val);
	void Write(float val);
	void Write(string val);
	void Write(Enum val);
	void Write(System.Drawing.Color val);
	void Write(System.Drawing.Point val);
	void Write(System.Drawing.PointF val);
	void Write(System.Drawing.Rectangle val);
	void Write(System.Drawing.RectangleF val);
	void Write(System.Drawing.Size val);
	void Write(System.Drawing.SizeF val);
	void Write(byte[] buf);
	void WriteRawBytes(byte[] buf);
	void Write(System.Guid val);
	void WriteCount(int val);
	void WriteID(long val);
	bool Boolean();
	byte Byte();
	sbyte SByte();
	char Char();
	DateTime DateTime();
	decimal Decimal();
	double Double();
	short Short();
	int Int();
	long Long();
	ushort UShort();
	uint UInt();
	ulong ULong();
	float Float();
	string String();
	object Enum(Type enumType);
	System.Drawing.Color Color();
	System.Drawing.Point Point();
	System.Drawing.PointF PointF();
	System.Drawing.Rectangle Rectangle();
	System.Drawing.RectangleF RectangleF();
	System.Drawing.Size Size();
	System.Drawing.SizeF SizeF();
	System.Guid Guid();
	byte[] Binary();
	byte[] ReadRawBytes(int length);
	int ReadCount();
	long ReadID();
	void SaveObject(object obj);
	void LoadExistingObject(object obj);
	object LoadObject();
}
