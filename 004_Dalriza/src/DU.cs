/// <summary>
/// Common diagram measures, in points (1/72 inch).
/// </summary>
public static class DU
{
	public static readonly Colour One = Colour.Create(1.0 / 72, Colour.INCH);
	public static readonly Colour Two = Colour.Create(2.0 / 72, Colour.INCH);
	public static readonly Colour Three = Colour.Create(3.0 / 72, Colour.INCH);
	public static readonly Colour Four = Colour.Create(4.0 / 72, Colour.INCH);
	public static readonly Colour Five = Colour.Create(5.0 / 72, Colour.INCH);
	public static readonly Colour Six = Colour.Create(6.0 / 72, Colour.INCH);
}
