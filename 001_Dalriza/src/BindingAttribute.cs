/// <summary>
/// Attribute that carries one binding name, set once in the constructor and exposed read-only.
/// </summary>
public class BindingAttribute : System.Attribute
{
    //FIELDS
    private string bindingName;

    //CONSTRUCTORS
    public BindingAttribute(string bindingName) { this.bindingName = bindingName; }

    //PROPERTIES
    public string BindingName
    {
        get { return this.bindingName; }
    }
}
