using System;
using System.Collections;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.Sequence;

/// <summary>
/// A horizontal line across the body on which guidelined elements (messages, actions, states)
/// stand; elements that may share one stand on the same line, side by side.
/// </summary>
public class Guideline2 : LayoutElement
{
	private ArrayList m_elements = new ArrayList();
	private int m_identifier;
	private int m_left;
	private int m_right;

	public Guideline2()
	{
	}

	public int Identifier
	{
		get {return m_identifier;}
		set {m_identifier = value;}
	}

	/// <summary>
	/// The elements standing on the guideline.
	/// </summary>
	public ArrayList Guidelined
	{
		get {return m_elements;}
	}

	public void AddGuidelined(GuidelinedElementUI element)
	{
		if (!m_elements.Contains(element))
			m_elements.Add(element);
	}

	public void RemoveGuidelined(GuidelinedElementUI element)
	{
		m_elements.Remove(element);
	}

	/// <summary>
	/// True when the element may stand on this guideline beside the ones already on it.
	/// </summary>
	public bool IsSharedWith(GuidelinedElementUI element)
	{
		if (m_elements.Count == 0)
			return false;
		foreach (GuidelinedElementUI other in m_elements)
		{
			if (!other.CanShareGuidelineWithElement(element))
				return false;
		}
		return true;
	}

	/// <summary>
	/// Where the guideline runs (y).
	/// </summary>
	public int LayoutAreaTop
	{
		get {return diagramRectangle.Top;}
		set {diagramRectangle = new Rectangle(diagramRectangle.Left, value, diagramRectangle.Width, diagramRectangle.Height);}
	}

	/// <summary>
	/// The bottom of the lowest element on the guideline.
	/// </summary>
	public int LayoutAreaBottom
	{
		get
		{
			int bottom = diagramRectangle.Top;
			foreach (GuidelinedElementUI element in m_elements)
				bottom = Math.Max(bottom, element.DiagramRectangle.Bottom);
			return bottom;
		}
	}

	public void SetExtent(int left, int right)
	{
		m_left = left;
		m_right = right;
		diagramRectangle = new Rectangle(left, diagramRectangle.Top, Math.Max(0, right - left), 0);
	}

	/// <summary>
	/// Guidelines are not painted: they only place the elements.
	/// </summary>
	public override void Draw(Graphics graphics, Rectangle clippingRect)
	{
	}
}
