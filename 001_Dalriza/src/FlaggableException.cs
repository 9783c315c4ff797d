using System;

/// <summary>
/// Base class of all exceptions that are to be thrown to the user of the object.
/// </summary>
public class FlaggableException : System.ApplicationException
{
	/// <summary>
	/// Boolean flag which is initialised to false.
	/// </summary>
	private bool flag = false;

	/// <summary>
	/// Construct a new exception.
	/// </summary>
	public FlaggableException()
	{
	}

	/// <summary>
	/// Construct an exception base class.
	/// </summary>
	/// <param name="sMessage"></param>
	public FlaggableException(string sMessage) : base(sMessage)
	{
	}

	/// <summary>
	/// Constuct an exception base class.
	/// </summary>
	/// <param name="sMessage"></param>
	/// <param name="Inner"></param>
	public FlaggableException(string sMessage, System.Exception Inner) : base( sMessage, Inner )
	{
	}

	/// <summary>
	/// Gets the boolean flag which is initialised to false.
	/// </summary>
	public bool GetInnerException()
	{
		return flag;
	}

	/// <summary>
	/// Sets the boolean flag.
	/// </summary>
	public void SetInnerException(bool value)
	{
		flag = value;
	}
}
