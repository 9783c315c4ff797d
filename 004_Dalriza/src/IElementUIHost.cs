/// <summary>
/// A view that holds the views of its element's sub-elements.
/// </summary>
public interface IElementUIHost
{
	System.Collections.ArrayList SubElementUIs {get;}
}
