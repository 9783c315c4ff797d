/*
 * Collects error details for bug reports in process-wide static state. The LogAndThrow methods and
 * LogException each append formatted text to one accumulated message and record an id. That state
 * stays until ResetState clears it, and ShowErrorDialog hands the message to a dialog.
 * GetStandardExceptionId maps an exception to a numeric id from a type table built on first use.
 * GetStandardExceptionMessage builds a full report that walks the inner exception chain and passes
 * selected fields through Encode, a letter substitution that mirrors each ASCII letter in the
 * alphabet.
 */
using System;
using System.Collections;
using System.Text;

public class ExceptionHandler
{
	/// <summary>Stop the application when called from outside this assembly.</summary>
	internal static void EnsureTrustedCaller()
	{
		// Compares the assembly of the method that called this one with the assembly holding
		// AssemblyMarker; on a match it returns at once.
		if (System.Reflection.Assembly.GetCallingAssembly() == typeof(AssemblyMarker).Assembly)
		{
			return;
		}

		// Any other caller triggers an application exit request and then an abort of the current
		// thread.
		System.Windows.Forms.Application.Exit();
		System.Threading.Thread.CurrentThread.Abort();
		throw new InvalidOperationException();
	}

	public static void Initialize()
	{
	}

	public static string InfoText
	{
		get { return StringTable.a(""); }
	}

	/// <summary>Save the exception state, which can be used to duplicate a bug report, then throw the exception.</summary>
	public static void LogAndThrowWithDetails(int stdExceptionId, Exception ex, string txMessage)
	{
		// The id is overwritten on every call while the text below is appended, so the message
		// grows across calls until ResetState runs.
		LastStandardExceptionId = stdExceptionId;
		string fInfo = LastStandardExceptionMsg;
		// Six arguments fill the format: id, exception type name, message, source, the caller's
		// text and a line break.
		fInfo += string.Format(
			StringTable.a("g6cmFF:r8.x+fjE6gOlsgkZ-o.3Lxrz++\"#K$p4d*tnoc%")
			, stdExceptionId.ToString()
			, ex.GetType().ToString()
			, ex.Message
			, ex.Source
			, txMessage
			, ApplicationHost.NewLine);
		LastStandardExceptionMsg = fInfo;
		// Throws the same exception object after recording it, so this method never returns
		// normally.
		throw ex;
	}

	/// <summary>Save the exception state, which can be used to duplicate a bug report, then throw the exception.</summary>
	public static void LogAndThrow(int fExNum, Exception fEx)
	{
		// Works like LogAndThrowWithDetails without the caller's text, so the format takes five
		// arguments.
		LastStandardExceptionId = fExNum;
		string fInfo = LastStandardExceptionMsg;
		fInfo += string.Format(
			StringTable.a("g6cmFF:r8.x+fjE6gFAjE9gOls6*ktug+++")
			, fExNum.ToString()
			, fEx.GetType().ToString()
			, fEx.Message
			, fEx.Source
			, ApplicationHost.NewLine);
		LastStandardExceptionMsg = fInfo;
		throw fEx;
	}

	/// <summary>Build the report text of an exception.</summary>
	public static string GetStandardExceptionMessage(string fAppname, int fExNum, Exception fEx, string txErrorMessage)
	{
		// The header holds the application name and product version, then the OS version, the
		// culture's English name and a further fixed line, followed by the id, encoded type name
		// and encoded error text.
		StringBuilder builder = new StringBuilder();
		builder.AppendFormat(
			StringTable.a("g6cmFF:r8.x+fjE6gFAjE9gOls4*pTc+j%")
			, fAppname
			, System.Windows.Forms.Application.ProductVersion
			, ApplicationHost.NewLine);
		builder.AppendFormat(
			StringTable.a("g6cmFF:r8.x+fjE6gFAjE9gOls4*wc+q%")
			, System.Environment.OSVersion.ToString()
			, ApplicationHost.NewLine);
		builder.AppendFormat(
			StringTable.a("g6cmFF:r8.x+fjE6gFAjE9gOls4*sc-vc+w%")
			, System.Globalization.CultureInfo.CurrentCulture.EnglishName
			, ApplicationHost.NewLine);
		builder.AppendFormat(
			StringTable.a("g6cmFF:r8.x+fjE6gFAjE9gOls7dp*gDc+p8ct0~")
			, ApplicationHost.NewLine);
		// Only the type name, error text and per-exception fields go through Encode; the id, name,
		// version, OS and culture stay as they are. fEx must not be null, since its type is read
		// here.
		builder.AppendFormat(
			StringTable.a("g6cmFF:r8.x+fjE6gFAjE9gOls4ac-3Lxrz+*hE611gAg%")
			, fExNum
			, Encode(fEx.GetType().Name)
			, ApplicationHost.NewLine);
		builder.AppendFormat(
			StringTable.a("g6cmFF:r8.x+fjE6gFAjE9gOls5ac-0za~p~~")
			, Encode(txErrorMessage)
			, ApplicationHost.NewLine);
		// append the inner exceptions
		Exception fInnerEx = fEx;

		// Starts with the outer exception itself, so an exception with one inner exception yields
		// two blocks.
		while (fInnerEx != null)
		{
			// A null stack trace, source or message becomes empty text, since Encode starts from a
			// StringBuilder built from it.
			builder.AppendFormat(
				StringTable.a("g6cmFF:r8.x+fjE6gFAjE9gOls5ac-7l8A+wr6bsD++#~")
				, Encode(fInnerEx.StackTrace)
				, ApplicationHost.NewLine);
			builder.AppendFormat(
				StringTable.a("g6cmFF:r8.x+fjE6gFAjE9gOls5ac-5GJ+-++LwsDl9O+/0hE6jCcEsD++#~")
				, Encode(fInnerEx.Source)
				, ApplicationHost.NewLine);
			builder.AppendFormat(
				StringTable.a("g6cmFF:r8.x+fjE6gFAjE9gOls5ac-9iv+++L6%oDl1+~")
				, Encode(fInnerEx.Message)
				, ApplicationHost.NewLine);
			// Closes each exception's block with a fixed separator line.
			builder.Append(StringTable.a("0~oD^0a+j%"));
			builder.Append(ApplicationHost.NewLine);
			fInnerEx = fInnerEx.InnerException;
		}

		return builder.ToString();
	}

	/// <summary>Clear the last captured exception state.</summary>
	public static void ResetState()
	{
		// -1 matches the field's initial value and the id returned for a null or unmapped
		// exception.
		LastStandardExceptionId = -1;
		LastStandardExceptionMsg = string.Empty;
	}

	/// <summary>Save the exception state, which can be used to duplicate a bug report.</summary>
	public static void LogException(Exception ex)
	{
		// Records no id (-1) but still appends the type, message and source to the accumulated
		// text; the first format argument is a fixed label.
		LastStandardExceptionId = -1;
		string exInfo = LastStandardExceptionMsg;
		exInfo += string.Format(
			StringTable.a("0666j%p"),
			StringTable.a("w66go%y.3Lxrz++"),
			ex.GetType().ToString(),
			ex.Message,
			ex.Source);
		LastStandardExceptionMsg = exInfo;
	}

	/// <summary>Show an error message.</summary>
	public static void ShowErrorDialog(
		string txAppname
		, string asExInfo
		, int fExNum
		, Exception fEx
		, bool bSilent
		)
	{
		// The dialog receives the accumulated message as it stands at this call, and the using
		// block disposes the dialog once ApplicationHost.ShowDialog returns.
		using (ExceptionDialog fGUI = new ExceptionDialog(fExNum, fEx, LastExceptionMessage, txAppname, asExInfo))
		{
			fGUI.DetailsVisible = bSilent;
			ApplicationHost.ShowDialog(fGUI, null);
		}
	}

	/// <summary>Character transfer table.</summary>
	private static Hashtable transferTable = null;

	/// <summary>Builds the character transfer table.</summary>
	private static void CreateTransferTable()
	{
		// The table is built once, on the first Encode or Decode call, and reused afterwards.
		if (transferTable == null)
		{
			transferTable = new Hashtable();

			// load up the lowers
			transferTable['a'] = 'z';
			// Each letter maps to the one at the same distance from the other end of the alphabet,
			// so 'b' maps to 'y' and 'y' maps back to 'b'.
			transferTable['b'] = 'y';
			transferTable['c'] = 'x';
			transferTable['d'] = 'w';
			transferTable['e'] = 'v';
			transferTable['f'] = 'u';
			transferTable['g'] = 't';
			transferTable['h'] = 's';
			transferTable['i'] = 'r';
			transferTable['j'] = 'q';
			transferTable['k'] = 'p';
			transferTable['l'] = 'o';
			transferTable['m'] = 'n';
			transferTable['n'] = 'm';
			transferTable['o'] = 'l';
			transferTable['p'] = 'k';
			transferTable['q'] = 'j';
			transferTable['r'] = 'i';
			transferTable['s'] = 'h';
			transferTable['t'] = 'g';
			transferTable['u'] = 'f';
			transferTable['v'] = 'e';
			transferTable['w'] = 'd';
			transferTable['x'] = 'c';
			transferTable['y'] = 'b';
			transferTable['z'] = 'a';

			// load up the uppers
			transferTable['A'] = 'Z';
			// Capitals follow the same mirror. Digits, punctuation, whitespace and non-ASCII
			// letters have no entry and pass through unchanged.
			transferTable['B'] = 'Y';
			transferTable['C'] = 'X';
			transferTable['D'] = 'W';
			transferTable['E'] = 'V';
			transferTable['F'] = 'U';
			transferTable['G'] = 'T';
			transferTable['H'] = 'S';
			transferTable['I'] = 'R';
			transferTable['J'] = 'Q';
			transferTable['K'] = 'P';
			transferTable['L'] = 'O';
			transferTable['M'] = 'N';
			transferTable['N'] = 'M';
			transferTable['O'] = 'L';
			transferTable['P'] = 'K';
			transferTable['Q'] = 'J';
			transferTable['R'] = 'I';
			transferTable['S'] = 'H';
			transferTable['T'] = 'G';
			transferTable['U'] = 'F';
			transferTable['V'] = 'E';
			transferTable['W'] = 'D';
			transferTable['X'] = 'C';
			transferTable['Y'] = 'B';
			transferTable['Z'] = 'A';
		}
	}

	/// <summary>Encodes the input string.</summary>
	public static string Encode(string input)
	{
		CreateTransferTable();
		StringBuilder builder = new StringBuilder(input);

		// Replaces characters in place. For example, "Abc1" becomes "Zyx1".
		for (int i = 0; i < builder.Length; i++)
		{
			if (transferTable.ContainsKey(builder[i]))
			{
				builder[i] = (char)transferTable[builder[i]];
			}
		}

		return builder.ToString();
	}

	/// <summary>Decodes the input string.</summary>
	public static string Decode(string input)
	{
		// Uses the same table as Encode, and because every pair maps both ways, Decode(Encode(s))
		// returns s.
		CreateTransferTable();
		StringBuilder builder = new StringBuilder(input);

		for (int i = 0; i < builder.Length; i++)
		{
			if (transferTable.ContainsKey(builder[i]))
			{
				builder[i] = (char)transferTable[builder[i]];
			}
		}

		return builder.ToString();
	}

	public static void HandleSilently(Exception ex)
	{
	}

	public static int LastExceptionId
	{
		get { return LastStandardExceptionId; }
	}

	public static string LastExceptionMessage
	{
		get { return LastStandardExceptionMsg; }
	}

	/// <summary>Gets an integer from the general id types table.</summary>
	public static int GetStandardExceptionId(Exception ex)
	{
		// A null exception gets -1, the same id as an exception outside both base classes and the
		// table.
		if (ex == null)
		{
			return -1;
		}

		if (exceptionsIdTable == null)
		{
			// Keys are exact runtime types, so a subclass is not matched by its base type's entry.
			exceptionsIdTable = new Hashtable();
			exceptionsIdTable[typeof(System.ArgumentException)] = Dalriza.StandardExceptionId.Argument;
			exceptionsIdTable[typeof(System.ArithmeticException)] = Dalriza.StandardExceptionId.Arithmetic;
			exceptionsIdTable[typeof(System.ArrayTypeMismatchException)] = Dalriza.StandardExceptionId.ArrayTypeMismatch;
			exceptionsIdTable[typeof(System.ComponentModel.LicenseException)] = Dalriza.StandardExceptionId.License;
			exceptionsIdTable[typeof(System.Data.DataException)] = Dalriza.StandardExceptionId.Data;
			exceptionsIdTable[typeof(System.Data.DBConcurrencyException)] = Dalriza.StandardExceptionId.DBConcurrency;
			exceptionsIdTable[typeof(System.FormatException)] = Dalriza.StandardExceptionId.Format;
			exceptionsIdTable[typeof(System.IndexOutOfRangeException)] = Dalriza.StandardExceptionId.IndexOutOfRange;
			exceptionsIdTable[typeof(System.InvalidCastException)] = Dalriza.StandardExceptionId.InvalidCast;
			exceptionsIdTable[typeof(System.InvalidOperationException)] = Dalriza.StandardExceptionId.InvalidOperation;
			exceptionsIdTable[typeof(System.IO.IOException)] = Dalriza.StandardExceptionId.IO;
			exceptionsIdTable[typeof(System.MemberAccessException)] = Dalriza.StandardExceptionId.MemberAccess;
			exceptionsIdTable[typeof(System.NotImplementedException)] = Dalriza.StandardExceptionId.NotImplemented;
			exceptionsIdTable[typeof(System.NotSupportedException)] = Dalriza.StandardExceptionId.NotSupported;
			exceptionsIdTable[typeof(System.NullReferenceException)] = Dalriza.StandardExceptionId.NullReference;
			exceptionsIdTable[typeof(System.OutOfMemoryException)] = Dalriza.StandardExceptionId.OutOfMemory;
			exceptionsIdTable[typeof(System.RankException)] = Dalriza.StandardExceptionId.Rank;
			exceptionsIdTable[typeof(System.Runtime.Serialization.SerializationException)] = Dalriza.StandardExceptionId.Serialization;
			exceptionsIdTable[typeof(System.Security.SecurityException)] = Dalriza.StandardExceptionId.Security;
			exceptionsIdTable[typeof(System.StackOverflowException)] = Dalriza.StandardExceptionId.StackOverflow;
			exceptionsIdTable[typeof(System.Reflection.TargetInvocationException)] = Dalriza.StandardExceptionId.TargetInvocation;
			exceptionsIdTable[typeof(System.Reflection.TargetException)] = Dalriza.StandardExceptionId.Target;
			exceptionsIdTable[typeof(System.Reflection.TargetParameterCountException)] = Dalriza.StandardExceptionId.TargetParameterCount;
			exceptionsIdTable[typeof(System.Drawing.Printing.InvalidPrinterException)] = Dalriza.StandardExceptionId.InvalidPrinter;
			exceptionsIdTable[typeof(AssertionFailedException)] = Dalriza.StandardExceptionId.AssertionException;
			exceptionsIdTable[typeof(InvariantException2)] = Dalriza.StandardExceptionId.InvariantException;
			exceptionsIdTable[typeof(PreconditionException2)] = Dalriza.StandardExceptionId.PreconditionException;
			exceptionsIdTable[typeof(PostconditionException2)] = Dalriza.StandardExceptionId.PostconditionException;
		}

		int fId = -1;

		// The fallback is 0 for a SystemException, 100 for an ApplicationException and -1
		// otherwise.
		if (ex is System.SystemException)
		{
			fId = 0;
		}
		else if (ex is System.ApplicationException)
		{
			fId = 100;
		}

		// An exact type match overrides the fallback. FileNotFoundException has no entry but
		// derives from IOException, a SystemException, so it gets 0 rather than the IO id.
		if (exceptionsIdTable.ContainsKey(ex.GetType()))
		{
			fId = (int)exceptionsIdTable[ex.GetType()];
		}

		return fId;
	}


	#region Protected Members
	private static Hashtable exceptionsIdTable = null;

	/// <summary>
	/// Shared by all callers; -1 means that no id is recorded.
	/// </summary>
	private static int LastStandardExceptionId = -1;

	/// <summary>
	/// Accumulated report text; it starts empty and is cleared only by ResetState.
	/// </summary>
	private static string LastStandardExceptionMsg = string.Empty;
	#endregion
}
