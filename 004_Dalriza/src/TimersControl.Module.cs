/// <summary>
/// The diagram window whose timer names the control shows.
/// </summary>
public partial class TimersControl
{
	private ElementView2 m_Module;
}
