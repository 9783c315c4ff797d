/*
 * Static contract checks for arguments, preconditions, postconditions, invariants, verification
 * and plain assertions. Each group is compiled into callers only when one of its listed
 * TELNOLIX_CHECK_* symbols is defined. On a failed check the Enabled flag picks the path: while it
 * is false (the default), a new exception of the matching kind goes to
 * ExceptionHandler.LogAndThrowWithDetails with ExceptionHandler.InfoText as its message; while it
 * is true, Trace.Assert is called instead. Every Trace.Assert call is wrapped by the inTraceAssert
 * flag, so checks raised while one is running are skipped. The argument checks ignore Enabled and
 * always take the exception path.
 */
using System;
using System.Diagnostics;

/// <summary>
/// Holds only static members; the private constructor keeps it from being instantiated.
/// </summary>
public sealed class Assertions
{
	/// <summary>
	/// Both flags start false, so until Enabled is set, failures take the exception path and no
	/// trace assertion counts as in progress.
	/// </summary>
	static Assertions ( )
	{
		Assertions.enabled = false;
		Assertions.inTraceAssert = false;
	}

	private Assertions ( )
	{
	}

	/// <summary>
	/// Because of the Conditional attributes, the compiler drops calls to this method, arguments
	/// included, unless the caller's build defines TELNOLIX_CHECK_ARGUMENTS or TELNOLIX_CHECK_ALL;
	/// the other contract symbols do not enable it.
	/// </summary>
	[Conditional ("TELNOLIX_CHECK_ARGUMENTS"), DebuggerStepThroughAttribute, Conditional ("TELNOLIX_CHECK_ALL")]
	public static void CheckArgument ( bool condition , string argumentName , object value ,
		string message )
	{
		// Unlike the contract checks, argument checks never consult Enabled: a false condition
		// always builds an ArgumentException.
		if ( ! condition )
		{
			// A null argumentName or value is replaced with StringTable text, which keeps
			// value.ToString() from being called on null; message is passed through as the third
			// format argument.
			string text = string.Format ( StringTable.a (
				"" ) , 
				(object) ( argumentName != null ? argumentName : StringTable.a ( 
				"" ) ) , value != null
				? value.ToString ( ) : StringTable.a (
				"4/66" ) , message );

			// The exception carries ExceptionHandler.InfoText as its message, while the formatted
			// detail text goes alongside it as a separate argument.
			ExceptionHandler.LogAndThrowWithDetails ( -1 , new ArgumentException 
				( ExceptionHandler.InfoText ) , text );
		}
	}
	
	/// <summary>
	/// Same as the four-argument overload but without a message, so the format template takes only
	/// the name and the value.
	/// </summary>
	[Conditional ("TELNOLIX_CHECK_ARGUMENTS"), DebuggerStepThroughAttribute, Conditional ( "TELNOLIX_CHECK_ALL" )]
	public static void CheckArgument ( bool condition , string msg1 , object value )
	{
		if ( ! condition )
		{
			string text = string.Format ( StringTable.a (
				"" ) , 
				(object) ( msg1 != null ? msg1 : StringTable.a ( 
				"" ) ) , value != null
				? value.ToString ( ) : StringTable.a (
				"4/66" ) );

			ExceptionHandler.LogAndThrowWithDetails ( -1 , new ArgumentException
				( ExceptionHandler.InfoText ) , text );
		}
	}
	/// <summary>
	/// Fails only when value is null; an empty string or a default struct value passes. With
	/// neither symbol defined the call disappears and a null goes through unchecked.
	/// </summary>
	[Conditional ("TELNOLIX_CHECK_ARGUMENTS"), Conditional ( "TELNOLIX_CHECK_ALL" ), DebuggerStepThroughAttribute]
	public static void CheckArgumentNotNull ( string argumentName , 
		object value , string message )
	{
		if ( value == null )
		{
			string text = string.Format ( StringTable.a ( 
				"" ) , (object) ( argumentName != null ? argumentName : StringTable.a ( 
				"" ) ) , message );

			ExceptionHandler.LogAndThrowWithDetails ( -1 , new ArgumentNullException 
				( ExceptionHandler.InfoText ) , text );
		}
	}
	[Conditional ( "TELNOLIX_CHECK_ARGUMENTS" ), Conditional ( "TELNOLIX_CHECK_ALL" ), DebuggerStepThroughAttribute]
	public static void CheckArgumentNotNull ( string argumentName , object value )
	{
		if ( value == null )
		{
			string text = string.Format ( StringTable.a ( 
				"" ) , (object) ( argumentName != null ? argumentName : StringTable.a ( 
				"" ) ) );

			ExceptionHandler.LogAndThrowWithDetails ( -1 , new ArgumentNullException 
				( ExceptionHandler.InfoText ) , text );
		}
	}
	/// <summary>
	/// Any one of the precondition, invariant, postcondition or CHECK_ALL symbols compiles Require
	/// calls in. Example: with Enabled false and condition false, a PreconditionException2 goes to
	/// ExceptionHandler; with Enabled true, Trace.Assert receives false and a StringTable prefix
	/// followed by message.
	/// </summary>
	[Conditional ( "TELNOLIX_CHECK_PRECONDITION" ), Conditional ( "TELNOLIX_CHECK_INVARIANT" ), Conditional ( "TELNOLIX_CHECK_POSTCONDITION" ), Conditional ( "TELNOLIX_CHECK_ALL" ), DebuggerStepThroughAttribute]
	public static void Require ( bool condition , string message )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 ,
					new PreconditionException2 ( ExceptionHandler.InfoText ) , message );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			// Reached only when Enabled is true and no Trace.Assert from this class is already
			// running; a check raised during one, for instance from a trace listener, does
			// nothing, which prevents nested or recursive assertion output.
			Assertions.inTraceAssert = true;

			try 
			{
				// Trace.Assert is itself compiled only when TRACE is defined for this assembly, so
				// without it the trace path only toggles the flag.
				Trace.Assert ( condition , 
					StringTable.a ( "" ) + message );
			}
			finally
			{
				// Resetting in finally keeps the flag from staying true if Trace.Assert or a
				// listener throws, which would otherwise silence every later trace-path check.
				Assertions.inTraceAssert = false;
			}
		}
	}
	/// <summary>
	/// Passes innerException into the exception on the exception path; the trace path has no use
	/// for it and drops it.
	/// </summary>
	[Conditional ( "TELNOLIX_CHECK_POSTCONDITION" ), Conditional ( "TELNOLIX_CHECK_INVARIANT" ), Conditional ( "TELNOLIX_CHECK_PRECONDITION" ), Conditional ( "TELNOLIX_CHECK_ALL" ), DebuggerStepThroughAttribute]
	public static void Require ( bool condition , string message , 
		Exception innerException )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 ,
					new PreconditionException2 ( ExceptionHandler.InfoText , innerException ) , message );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , 
					StringTable.a ( "" ) + message );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	/// <summary>
	/// Message-less overload: both paths use fixed StringTable text in place of a caller message.
	/// </summary>
	[Conditional ( "TELNOLIX_CHECK_POSTCONDITION" ), Conditional ( "TELNOLIX_CHECK_PRECONDITION" ), Conditional ( "TELNOLIX_CHECK_INVARIANT" ), Conditional ( "TELNOLIX_CHECK_ALL" ), DebuggerStepThroughAttribute]
	public static void Require ( bool condition )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 , new PreconditionException2 ( ExceptionHandler.InfoText ) , StringTable.a ( "" ) );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , StringTable.a ( "" ) );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	/// <summary>
	/// Postcondition check; unlike Require, defining only TELNOLIX_CHECK_PRECONDITION does not
	/// compile it in. Failures produce PostconditionException2.
	/// </summary>
	[Conditional ( "TELNOLIX_CHECK_INVARIANT" ), DebuggerStepThroughAttribute, Conditional ( "TELNOLIX_CHECK_POSTCONDITION" ), Conditional ( "TELNOLIX_CHECK_ALL" )]
	public static void Ensure ( bool condition , string message )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 , 
					new PostconditionException2 ( ExceptionHandler.InfoText ) , message );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , 
					StringTable.a ( "" ) + message );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	[Conditional ( "TELNOLIX_CHECK_POSTCONDITION" ), Conditional ( "TELNOLIX_CHECK_INVARIANT" ), DebuggerStepThroughAttribute, Conditional ( "TELNOLIX_CHECK_ALL" )]
	public static void Ensure ( bool condition , string message , 
		Exception innerException )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 , new PostconditionException2 ( ExceptionHandler.InfoText , innerException ) , message );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , 
					StringTable.a ( "" ) + message );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	[Conditional ( "TELNOLIX_CHECK_INVARIANT" ), Conditional ( "TELNOLIX_CHECK_POSTCONDITION" ), Conditional ( "TELNOLIX_CHECK_ALL" ), DebuggerStepThroughAttribute]
	public static void Ensure ( bool condition )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 , 
					new PostconditionException2 ( ExceptionHandler.InfoText ) , StringTable.a ( "" ) );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , StringTable.a ( "" ) );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	/// <summary>
	/// Compiled in only under TELNOLIX_CHECK_INVARIANT or TELNOLIX_CHECK_ALL; failures produce
	/// InvariantException2.
	/// </summary>
	[Conditional ( "TELNOLIX_CHECK_INVARIANT" ), Conditional ( "TELNOLIX_CHECK_ALL" ), DebuggerStepThroughAttribute]
	public static void MaintainInvariant ( bool condition , string message )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 , 
					new InvariantException2 ( ExceptionHandler.InfoText ) , message );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , 
					StringTable.a ( "" ) + message );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	[DebuggerStepThroughAttribute, Conditional ( "TELNOLIX_CHECK_INVARIANT" ), Conditional ( "TELNOLIX_CHECK_ALL" )]
	public static void MaintainInvariant ( bool condition , string message , 
		Exception innerException )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 , new InvariantException2 ( ExceptionHandler.InfoText , innerException ) , message );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , 
					StringTable.a ( "" ) + message );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	[Conditional ( "TELNOLIX_CHECK_INVARIANT" ), DebuggerStepThroughAttribute, Conditional ( "TELNOLIX_CHECK_ALL" )]
	public static void MaintainInvariant ( bool condition )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 , new InvariantException2 ( ExceptionHandler.InfoText ) , StringTable.a ( "" ) );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , StringTable.a ( "" ) );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	/// <summary>
	/// Verify has its own symbol, TELNOLIX_CHECK_VERIFY, which the contract symbols do not cover;
	/// failures produce AssertionFailedException, and the trace message carries a different
	/// StringTable prefix than the contract checks.
	/// </summary>
	[Conditional ( "TELNOLIX_CHECK_VERIFY" ), DebuggerStepThroughAttribute, Conditional ( "TELNOLIX_CHECK_ALL" )]
	public static void Verify ( bool condition , string message )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 , 
					new AssertionFailedException ( ExceptionHandler.InfoText ) , message );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , StringTable.a ( 
					"\x001B))?(.354`z") + message );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	[Conditional ( "TELNOLIX_CHECK_VERIFY" ), DebuggerStepThroughAttribute, Conditional ( "TELNOLIX_CHECK_ALL" )]
	public static void Verify ( bool condition , string message , 
		Exception innerException )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails( -1 , new AssertionFailedException ( ExceptionHandler.InfoText , innerException ) , message );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , 
					StringTable.a ( "\x001B))?(.354`z" ) + message );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	/// <summary>
	/// Message-less Verify gives Trace.Assert a different StringTable text than the one it passes
	/// as exception detail.
	/// </summary>
	[Conditional ( "TELNOLIX_CHECK_VERIFY" ), DebuggerStepThroughAttribute, Conditional ( "TELNOLIX_CHECK_ALL" )]
	public static void Verify ( bool condition )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 , new AssertionFailedException ( ExceptionHandler.InfoText ) , StringTable.a ( "" ) );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , 
					StringTable.a ( "\x001B))?(.354z<;36?>t" ) );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	/// <summary>
	/// Compiled in only under TELNOLIX_CHECK_ALL. On the trace path the message goes to
	/// Trace.Assert unchanged, with no StringTable prefix.
	/// </summary>
	[DebuggerStepThroughAttribute, Conditional ( "TELNOLIX_CHECK_ALL" )]
	public static void Assert ( bool condition , string message )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 , new AssertionFailedException ( ExceptionHandler.InfoText ) , message );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , message );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}
	/// <summary>
	/// Both paths use the same StringTable text that the message-less Verify passes to
	/// Trace.Assert.
	/// </summary>
	[DebuggerStepThroughAttribute, Conditional ( "TELNOLIX_CHECK_ALL" )]
	public static void Assert ( bool condition )
	{
		if ( UseExceptions )
		{
			if ( ! condition )
			{
				ExceptionHandler.LogAndThrowWithDetails ( -1 , new AssertionFailedException ( ExceptionHandler.InfoText ) , 
					StringTable.a ( "\x001B))?(.354z<;36?>t" ) );
			}
		}
		else if ( ! Assertions.inTraceAssert )
		{
			Assertions.inTraceAssert = true;

			try 
			{
				Trace.Assert ( condition , 
					StringTable.a ( "\x001B))?(.354z<;36?>t" ) );
			}
			finally
			{
				Assertions.inTraceAssert = false;
			}
		}
	}

	#region Accessor methods

	/// <summary>
	/// Static, so it switches the failure path for every caller of this class at once: true sends
	/// failures to Trace.Assert, false to ExceptionHandler.
	/// </summary>
	public static bool Enabled
	{
		get
		{
			return Assertions.enabled;
		}
		set
		{
			Assertions.enabled = value;
		}
	}

	#endregion

	#region Private methods

	/// <summary>
	/// Inverse of enabled: true, and so exceptions, while Enabled is false.
	/// </summary>
	private static bool UseExceptions
	{
		get
		{
			return ! Assertions.enabled;
		}
	}

	#endregion
	
	private static bool enabled;
	/// <summary>
	/// True only while a Trace.Assert call from this class is in progress; being static, it also
	/// mutes trace-path checks made on other threads during that time.
	/// </summary>
	private static bool inTraceAssert;
}
