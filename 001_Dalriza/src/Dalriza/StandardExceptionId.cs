namespace Dalriza
{
	/// <summary>
	/// The numbers that error reports give the standard kinds of exception (see ExceptionHandler.GetStandardExceptionId):
	/// framework exceptions count from 1, the program's own assertion exceptions from 101.
	/// </summary>
	public enum StandardExceptionId
	{
		Argument				= 1,
		Arithmetic				= 2,
		ArrayTypeMismatch		= 3,
		License					= 4,
		Data					= 5,
		DBConcurrency			= 6,
		Format					= 7,
		IndexOutOfRange			= 8,
		InvalidCast				= 9,
		InvalidOperation		= 10,
		IO						= 11,
		MemberAccess			= 12,
		NotImplemented			= 13,
		NotSupported			= 14,
		NullReference			= 15,
		OutOfMemory				= 16,
		Rank					= 17,
		Serialization			= 18,
		Security				= 19,
		StackOverflow			= 20,
		TargetInvocation		= 21,
		Target					= 22,
		TargetParameterCount	= 23,
		InvalidPrinter			= 24,
		AssertionException		= 101,
		InvariantException		= 102,
		PreconditionException	= 103,
		PostconditionException	= 104,
	}
}
