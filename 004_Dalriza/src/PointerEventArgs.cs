/*
 * Carries a point and two numbers for an event. The constructor stores them unchanged, and each
 * property reads or replaces one of them: Index holds the itemType argument and Timestamp holds
 * the parentGuid argument.
 */
using System;

using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

/// <summary>
/// Event data carrying a location, an index and a timestamp.
/// </summary>
public class PointerEventArgs:EventArgs
{
	#region Private Properites

	private Point _position;
	private int _itemType;
	private long _parentGuid;
	#endregion
	
	#region Constructors

	public PointerEventArgs(Point positionArg, int itemType, long parentGuid)
	{
		this._position = positionArg;
		this._itemType = itemType;
		this._parentGuid = parentGuid;
	}
	#endregion

	#region Public Access Methods

	public Point Location
	{
		get{ return _position;}
		set{_position= value;}
	}
	public int Index
	{
		get{ return _itemType;}
		set{ _itemType = value;}
	}
	public long Timestamp
	{
		get{ return _parentGuid;}
		set{ _parentGuid = value;}
	}
	#endregion
}
