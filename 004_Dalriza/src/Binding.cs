/*
 * Pairs a source and target with a count that, once constructed, changes only through RaiseCount
 * and so never shrinks; State and IsReady are free settable slots.
 */
using System;

/// <summary>
/// Links two objects with a count that only grows.
/// </summary>
public class Binding
{
	private object source;
	private object target;
	private int count;
	private RenderState state;
	private bool isReady;

	public Binding(object source, object target, int count)
	{
		this.source = source;
		this.target = target;
		this.count = count;
	}//end constructor

	/// <summary>
	/// Keeps the larger value: count 5 stays 5 for 3, becomes 8 for 8.
	/// </summary>
	public void RaiseCount(int value)
	{
		count = System.Math.Max(count, value);
	}

	public RenderState State
	{
		get
		{
			return state;
		}
		set
		{
			state = value;
		}
	}

	public bool IsReady
	{
		get
		{
			return isReady;
		}
		set
		{
			isReady = value;
		}
	}

	public object Source
	{
		get
		{
			return source;
		}
	}

	public object Target
	{
		get
		{
			return target;
		}
	}

	public int Count
	{
		get
		{
			return count;
		}
	}
}
