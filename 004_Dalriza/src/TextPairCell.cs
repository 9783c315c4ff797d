/*
 * Holds one printed table row, with a title in a left cell and a description in a right cell.
 * MeasureHeight gives the row height for given column widths, and the caller stores the row and
 * cell rectangles through the bound properties. Draw then outlines both cells and writes each text
 * inset by 3 pixels; it reads only LeftBounds and RightBounds.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;

public class TextPairCell
{
	public TextPairCell(String iTitle, String iDescription)
	{
		this.m_scenarioTitle = iTitle;
		this.m_scenarioDescription = iDescription;
	}

	public int MeasureHeight(System.Drawing.Graphics iGraph, System.Drawing.Font iFont, 
            int iLabelWidth, int iDataWidth)
	{
		// Both texts wrap at their column width and are measured with the same format.
		StringFormat iFormat = new StringFormat();
		iFormat.LineAlignment = StringAlignment.Center;
		iFormat.Alignment = StringAlignment.Near;

		SizeF iTitleSize = iGraph.MeasureString(this.m_scenarioTitle, 
                iFont, iLabelWidth, iFormat);

		SizeF iDescriptionSize = iGraph.MeasureString(this.m_scenarioDescription, 
                iFont,iDataWidth, iFormat);


		// Height of the taller wrapped text, truncated, plus 7: 6 for the 3-pixel inset above and
		// below in Draw, and 1 more. E.g. heights of 14.4 and 30.2 give 37.
		return (int)Math.Max(iTitleSize.Height, iDescriptionSize.Height) + 1 + 6;
	}

	public void Draw(System.Drawing.Graphics iGraph, System.Drawing.Font iFont)
	{
		StringFormat iLabelFormat = new StringFormat();
		StringFormat iDataFormat = new StringFormat();
		// Titles are right-aligned and vertically centred, while descriptions start at the top
		// left.
		iLabelFormat.Alignment = StringAlignment.Far;
		iLabelFormat.LineAlignment = StringAlignment.Center;
		iDataFormat.Alignment = StringAlignment.Near;
		iDataFormat.LineAlignment = StringAlignment.Near;

		iGraph.DrawRectangle(Pens.Black, m_propertyRect);
		iGraph.DrawRectangle(Pens.Black, m_dataRect);

		// Rectangle is a struct, so these copies can be inset without altering the stored bounds.
		System.Drawing.Rectangle iPropertyRect = m_propertyRect;
		// Inflate(-3,-3) pulls each side in by 3, keeping the text off the outlines.
		iPropertyRect.Inflate(-3,-3);
		System.Drawing.Rectangle iDataRect = m_dataRect;
		iDataRect.Inflate(-3,-3);


		iGraph.DrawString(this.m_scenarioTitle, iFont, Brushes.Black, iPropertyRect, iLabelFormat);
		iGraph.DrawString(this.m_scenarioDescription, iFont, Brushes.Black, iDataRect, iDataFormat);
	}


	#region Properties

	public String LeftText
	{
		get { return m_scenarioTitle; }
		set { m_scenarioTitle = value; }
	}

	public String RightText
	{
		get { return m_scenarioDescription; }
		set { m_scenarioDescription = value; }
	}

	public System.Drawing.Rectangle RowBounds
	{
		get { return m_positionRect; }
		set { m_positionRect = value; }
	}

	public System.Drawing.Rectangle LeftBounds
	{
		get { return m_propertyRect; }
		set { m_propertyRect = value; }
	}

	public System.Drawing.Rectangle RightBounds
	{
		get { return m_dataRect; }
		set { m_dataRect = value; }
	}

	#endregion Properties

	#region Class Members

	private String m_scenarioTitle;
	private String m_scenarioDescription;
	private System.Drawing.Rectangle m_positionRect;
	private System.Drawing.Rectangle m_propertyRect;
	private System.Drawing.Rectangle m_dataRect;

	#endregion Class Members
}
