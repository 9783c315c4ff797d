using System;

/// <summary>
/// Used to mark functions to receive a single command
/// </summary>
[AttributeUsage(AttributeTargets.Method, AllowMultiple=true, Inherited=false)]
public sealed class CommandIdAttribute : Attribute
{
	private long id = 0;
	public CommandIdAttribute(long command)
	{
		id = command;
	}
	public long Id
	{
		get { return id; }
	}
}

/// <summary>
/// Used to mark functions to receive range of commands
/// </summary>
[AttributeUsage(AttributeTargets.Method, AllowMultiple=true, Inherited=false)]
public sealed class CommandRangeAttribute : Attribute
{
	private long start = 0;
	private long end = 0;

	public CommandRangeAttribute(long p_start, long p_end)
	{
		start = p_start;
		end = p_end;
	}

	public long Start
	{
		get { return start; }
	}

	public long End
	{
		get { return end; }
	}
}
