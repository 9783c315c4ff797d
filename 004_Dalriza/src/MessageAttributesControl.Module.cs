/// <summary>
/// The diagram window whose message attributes the control shows.
/// </summary>
public partial class MessageAttributesControl
{
	private ElementView2 m_Module;
}
