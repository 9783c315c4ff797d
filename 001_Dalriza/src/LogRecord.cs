/// <summary>Hold trace information.</summary>
public class LogRecord
{
	/// <summary>
	/// The trace id defaults to -1, but the constructor always sets it. It has no public accessor,
	/// so only Message and Level are exposed.
	/// </summary>
	private int mTraceId = -1;
	private string mMessage = null;
	private Dalriza.LogLevel mLogLevel = Dalriza.LogLevel.Med;

	public LogRecord(int traceId, string message)
	{
		mTraceId = traceId;
		mMessage = message;
	}

	public string Message
	{
		get { return mMessage; }
		set { mMessage = value; }
	}

	public Dalriza.LogLevel Level
	{
		get { return mLogLevel; }
		set { mLogLevel = value; }
	}
}
