using System;
/// <summary>
/// Summary description for PropertyLabelAttribute.
/// </summary>
[AttributeUsage(AttributeTargets.Method)]
public class PropertyLabelAttribute : Attribute
{
    private string funcHeader;
    public PropertyLabelAttribute(string header)
    {
      funcHeader = header;
    }
    public string Label
    {
      get
      {
        return funcHeader;
      }
    }
}
