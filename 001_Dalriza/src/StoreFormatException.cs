using System;

/// <summary>
/// Raised when an object can't be stored or a stream can't be loaded.
/// </summary>
public class StoreFormatException : ApplicationException
{
	public StoreFormatException(string message) : base(message)
	{
	}

	public StoreFormatException(string message, Exception inner) : base(message, inner)
	{
	}
}
