using System;
using System.Diagnostics;

/// <summary>
/// The application's error policy: reports errors, sends error and feedback reports and takes the commands no window
/// handled. The application's controller derives from it; without one, a plain policy stands in.
/// </summary>
public class ErrorPolicy : CommandHandler
{
	private static ErrorPolicy instance;

	public ErrorPolicy()
	{
		instance = this;
	}

	/// <summary>Gets the application's policy (a plain one when the application made none).</summary>
	public static ErrorPolicy GetInstance()
	{
		if (instance == null)
			instance = new ErrorPolicy();
		return instance;
	}

	/// <summary>Whether a failure should be raised where it happens (while a debugger is attached).</summary>
	public static bool BreakOnFirstChanceExceptions()
	{
		return Debugger.IsAttached;
	}

	/// <summary>Takes a command that no window handled; the plain policy handles none.</summary>
	public virtual bool RouteCommand(CommandDefinition command, CommandHandleCode code, object param)
	{
		return false;
	}

	/// <summary>Records the error (ExceptionHandler.LogException); unless silent, shows the error dialog.</summary>
	public virtual void ReportError(Exception exception, bool silent)
	{
		ExceptionHandler.LogException(exception);
		if (!silent)
			ExceptionHandler.ShowErrorDialog(System.Windows.Forms.Application.ProductName, string.Empty, ExceptionHandler.GetStandardExceptionId(exception), exception, false);
	}

	/// <summary>Sends an error report with the person's message; the plain policy writes it to the trace.</summary>
	public virtual void SendReport(string report, string message)
	{
		Trace.WriteLine(message);
		Trace.WriteLine(report);
	}

	/// <summary>Sends the person's feedback; the plain policy writes it to the trace.</summary>
	public virtual void SendFeedback(string feedback)
	{
		Trace.WriteLine(feedback);
	}
}
