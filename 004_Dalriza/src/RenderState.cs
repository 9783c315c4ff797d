/*
 * Keeps a drawn object's level, pending level, active flag and bounds; RaiseLevel and RaisePending
 * never lower their values, while Reset, ClearLevel and ClearPending return them to zero.
 */
using System;
using System.Drawing;

/// <summary>
/// Holds the level, pending level, active flag and bounds of a drawn object.
/// </summary>
public class RenderState
{
	private int level = 0;
	private bool isActive = false;
	private Rectangle bounds = Rectangle.Empty;
	private int pending = 0;

	public RenderState()
	{
	}

	/// <summary>
	/// Returns every field to the value its initialiser gives.
	/// </summary>
	public void Reset() 
	{
		Level = 0;
		IsActive = false;
		pending = 0;
		bounds = Rectangle.Empty;
	}//end start over

	public void ClearLevel()
	{
		Level = 0;
	}

	public void RaiseLevel(int value)
	{
		level = System.Math.Max(level, value);
	}

	public void ClearPending()
	{
		pending = 0;
	}

	/// <summary>
	/// Pending has no setter, so it falls only through ClearPending or Reset.
	/// </summary>
	public void RaisePending(int value)
	{
		pending = System.Math.Max(value, pending);
	}

	public int Level
	{
		get
		{
			return level;
		}
		set
		{
			level = value;
		}
	}

	public bool IsActive
	{
		get
		{
			return isActive;
		}
		set
		{
			isActive = value;
		}
	}

	public Rectangle Bounds
	{
		get
		{
			return bounds;
		}
		set
		{
			bounds = value;
		}
	}

	public int Pending
	{
		get
		{
			return pending;
		}
	}
}
