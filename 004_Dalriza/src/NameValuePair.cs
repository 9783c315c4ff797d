/// <summary>
/// Holds two mutable strings: the constructor's displayTerm is exposed as Name and namingTerm as
/// Value.
/// </summary>
public class NameValuePair
{
	public NameValuePair(string displayTerm, string namingTerm)
	{
		mDisplayTerm = displayTerm;
		mNamingTerm = namingTerm;
	}

	public string Name
	{
		get
		{
			return mDisplayTerm;
		}
		set
		{
			mDisplayTerm = value;
		}
	}

	public string Value
	{
		get
		{
			return mNamingTerm;
		}
		set
		{
			mNamingTerm = value;
		}
	}

	private string mDisplayTerm;
	private string mNamingTerm;
}
