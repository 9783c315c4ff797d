/// <summary>
/// The views of the environment markers at the header's left and right edges.
/// </summary>
public partial class ElementGroupUI
{
	private LifelineUI _endMarker;
	private LifelineUI _startMarker;
}
