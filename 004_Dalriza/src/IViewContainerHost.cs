/// <summary>
/// A window that shows diagrams whose links (to other diagrams) the main window follows.
/// </summary>
public interface IViewContainerHost
{
	void RegisterDiagramLinkActionClientHandler(ElementEventHandler handler);
}
