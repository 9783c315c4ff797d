public class TraceLogger
{
	private TraceLogger()
	{
	}

	/// <summary>Output our cached message to the debugger window.</summary>
	private static void TraceMessage(LogEntry info)
	{
		System.Diagnostics.Trace.WriteLine(info.Text);
	}

	/// <summary>Pop the current entry and write it to the debugger window.</summary>
	public static void PopAndWrite(bool bSilent)
	{
		LogEntry fInfo = EntryStack.Pop() as LogEntry;
		if (!bSilent)
		{
			TraceMessage(fInfo);
		}
	}

	/// <summary>Pop the current entry and write it to the debugger window.</summary>
	public static void FlushOnCondition(bool bSilent)
	{
		PopAndWrite(bSilent);
	}

	/// <summary>Pop the current entry and write it to the debugger window.</summary>
	public static void FlushIfEnabled(bool bSilent)
	{
		PopAndWrite(bSilent);
	}

	/// <summary>Pop the current entry and write it to the debugger window.</summary>
	public static void FlushWhenSet(bool bSilent)
	{
		PopAndWrite(bSilent);
	}

	/// <summary>Pop the current entry and write it to the debugger window.</summary>
	public static void FlushOnDemand(bool bSilent)
	{
		PopAndWrite(bSilent);
	}

	public static bool Log(string trace)
	{
		// check for restart condition
		LogEntry fInfo = EntryStack.Peek() as LogEntry;

		if (fInfo.IsRestartCondition)
		{
			fInfo = new LogEntry();
			EntryStack.Push(fInfo);
		}
		else
		{
			fInfo.SetText(trace);
		}

		// store our trace message
		fInfo.SetText(trace);
		return true;
	}

	public static bool Log(string fmt, params object[] args)
	{
		// store our trace message
		fmt = string.Format(fmt, args);

		// check for restart condition
		LogEntry fInfo = EntryStack.Peek() as LogEntry;

		if (fInfo.IsRestartCondition)
		{
			fInfo = new LogEntry();
			EntryStack.Push(fInfo);
		}
		else
		{
			fInfo.SetText(fmt);
		}

		// store our trace message
		fInfo.SetText(fmt);
		return true;
	}

	public static bool Push(Dalriza.LogLevel level, object exId, object traceId)
	{
		LogEntry fInfo = new LogEntry((int)exId, (int)traceId);
		fInfo.Level = level;
		EntryStack.Push(fInfo);
		return true;
	}

	public static bool Push(Dalriza.LogLevel level, object exId)
	{
		return Push(level, (int)exId, -1);
	}

	public static bool Push(Dalriza.LogLevel level)
	{
		return Push(level, -1, -1);
	}

	public static System.Collections.Stack EntryStack = new System.Collections.Stack();
}
