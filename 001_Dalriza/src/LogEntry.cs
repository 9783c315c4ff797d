/// <summary>
/// Holds one trace entry: a level (Med by default), two ids that default to -1 and are exposed as
/// StartPosition and EndPosition, and text. IsRestartCondition becomes true once the text is set to
/// a non-null value.
/// </summary>
public class LogEntry
{
	private Dalriza.LogLevel mTxLogLevel = Dalriza.LogLevel.Med;

	private int mExId = -1;

	private int mTraceId = -1;

	private string mTraceMessage = null;

	public LogEntry(int exId, int traceId)
	{
		mExId = exId;
		mTraceId = traceId;
	}

	public LogEntry()
	{
	}

	public void SetText(string trace)
	{
		mTraceMessage = trace;
	}

	public bool IsRestartCondition
	{
		get { return !(mTraceMessage == null); }
	}

	public string Text
	{
		get { return mTraceMessage; }
		set { mTraceMessage = value; }
	}

	public Dalriza.LogLevel Level
	{
		get { return mTxLogLevel; }
		set { mTxLogLevel = value; }
	}

	public int StartPosition
	{
		get { return mExId; }
		set { mExId = value; }
	}

	public int EndPosition
	{
		get { return mTraceId; }
		set { mTraceId = value; }
	}
}
