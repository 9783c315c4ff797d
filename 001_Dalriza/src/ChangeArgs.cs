/// <summary>
/// Tells which table value changed, from what and to what.
/// </summary>
public class ChangeArgs : System.EventArgs
{
	private PropertyMapping mapping;
	private object oldValue;
	private object newValue;

	public ChangeArgs(PropertyMapping mapping, object oldValue, object newValue)
	{
		this.mapping = mapping;
		this.oldValue = oldValue;
		this.newValue = newValue;
	}

	public PropertyMapping Mapping
	{
		get { return mapping; }
		set { mapping = value; }
	}

	public object OldValue
	{
		get { return oldValue; }
	}

	public object NewValue
	{
		get { return newValue; }
	}
}

/// <summary>
/// Handles a table value change.
/// </summary>
public delegate void ValueChangedHandler(object sender, ChangeArgs args);
