using System;

/// <summary>
/// Raised when a checked assertion (see Assertions) fails.
/// </summary>
public class AssertionFailedException : ApplicationException
{
	public AssertionFailedException(string message) : base(message)
	{
	}

	public AssertionFailedException(string message, Exception inner) : base(message, inner)
	{
	}
}

/// <summary>
/// Raised when a checked precondition (Assertions.Require) fails.
/// </summary>
public class PreconditionException2 : AssertionFailedException
{
	public PreconditionException2(string message) : base(message)
	{
	}

	public PreconditionException2(string message, Exception inner) : base(message, inner)
	{
	}
}

/// <summary>
/// Raised when a checked postcondition (Assertions.Ensure) fails.
/// </summary>
public class PostconditionException2 : AssertionFailedException
{
	public PostconditionException2(string message) : base(message)
	{
	}

	public PostconditionException2(string message, Exception inner) : base(message, inner)
	{
	}
}

/// <summary>
/// Raised when a checked invariant (Assertions.Invariant) fails.
/// </summary>
public class InvariantException2 : AssertionFailedException
{
	public InvariantException2(string message) : base(message)
	{
	}

	public InvariantException2(string message, Exception inner) : base(message, inner)
	{
	}
}
