using System;
using System.Globalization;
using Dalriza.SDB.Diagram;

/// <summary>
/// A diagram measure: a value in a unit (inches, centimetres, millimetres). Views turn it into
/// device units through IDiagramView.PerformDUScaling; the zero value is a length of 0.
/// </summary>
[Serializable]
public struct Colour
{
	public const DMUnit INCH = DMUnit.Inches;
	public const DMUnit CM = DMUnit.Centimiters;
	public const DMUnit MM = DMUnit.Milimiters;

	private double m_value;
	private DMUnit m_unit;

	public Colour(double value, DMUnit unit)
	{
		m_value = value;
		m_unit = unit == DMUnit.Default ? DMUnit.Inches : unit;
	}

	public static Colour Create(double value, DMUnit unit)
	{
		return new Colour(value, unit);
	}

	/// <summary>
	/// Reads text such as "1.5", "1.5in", "3cm" or "30mm"; text that is not a measure gives
	/// the default.
	/// </summary>
	public static Colour Create(string text, Colour defaultValue)
	{
		return Parse(text, defaultValue);
	}

	public static Colour Parse(string text, Colour defaultValue)
	{
		if (text == null)
			return defaultValue;
		string s = text.Trim().ToLowerInvariant();
		DMUnit unit = DMUnit.Inches;
		if (s.EndsWith("mm")) { unit = DMUnit.Milimiters; s = s.Substring(0, s.Length - 2); }
		else if (s.EndsWith("cm")) { unit = DMUnit.Centimiters; s = s.Substring(0, s.Length - 2); }
		else if (s.EndsWith("in")) { s = s.Substring(0, s.Length - 2); }
		else if (s.EndsWith("\"")) { s = s.Substring(0, s.Length - 1); }
		double value;
		if (!double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, out value)
			&& !double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out value))
			return defaultValue;
		return new Colour(value, unit);
	}

	public double Value
	{
		get {return m_value;}
	}

	public double ToDouble()
	{
		return m_value;
	}

	public DMUnit Unit
	{
		get {return m_unit == DMUnit.Default ? DMUnit.Inches : m_unit;}
	}

	/// <summary>
	/// The measure in inches (the unit that 100 device units stand for).
	/// </summary>
	public double GetBase100Value()
	{
		switch (Unit)
		{
			case DMUnit.Centimiters: return m_value / 2.54;
			case DMUnit.Milimiters: return m_value / 25.4;
			default: return m_value;
		}
	}

	/// <summary>
	/// The measure in hundredths of an inch.
	/// </summary>
	public static explicit operator int(Colour value)
	{
		return (int)Math.Round(value.GetBase100Value() * 100);
	}

	public static bool AreDifferent(Colour a, Colour b)
	{
		return Math.Abs(a.GetBase100Value() - b.GetBase100Value()) > 1e-9;
	}

	public override string ToString()
	{
		string suffix = Unit == DMUnit.Centimiters ? "cm" : Unit == DMUnit.Milimiters ? "mm" : "in";
		return m_value.ToString(CultureInfo.CurrentCulture) + suffix;
	}
}
