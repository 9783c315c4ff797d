using System.Drawing;
using System.Drawing.Drawing2D;

using Dalriza;
using Dalriza.SDB;
using Dalriza.SDB.Files;
using Dalriza.SDB.Sequence;
using Dalriza.SDB.Structure;
using Dalriza.SDB.Use;
using Dalriza.SDB.Task;
using Dalriza.SDB.Diagram;
using Dalriza.Tracing;

/// <summary>
/// Displays a note and its text.
/// </summary>
public class NoteView : FlowElementUI
{
	private ContentRenderer m_summary = null;

	//
	// Constructor
	//
	public NoteView()
	{
		BoundingBox = new Rectangle(0,0,-1,-1);
	}


	/// <summary>
	/// Draws the note.
	/// </summary>
	/// <param name="dc"></param>
	/// <param name="bounds"></param>
	public override void Draw(System.Drawing.Graphics dc, Rectangle bounds)
	{
		// First draw the base
		base.Draw(dc, bounds);

		// Then draw the note
		ElementBase.Appearance2 ad = ResolvedAppearance;

		// Draw summary
		if (m_summary != null)
		{
			m_summary.Paint(dc, ad.getDefaultTextAppearance());
		}

		// Draw border when selected
		if (IsSelected && m_summary != null)
		{
			m_summary.DrawBorder(dc, DefaultMargin, DropIndicatorColor);
		}
	}

	/// <summary>
	/// The update method is called just before a paint pass, in order to perform any drawing
	/// preparation required of the object in case the diagram has been changed.
	/// </summary>
	public override void Update(ModelUpdateEventType t)
	{
		base.Update(t);

		// Very first thing to do when we get an update is to clear out
		// old value(s).  We will reserve again if need be.
		BoundingBox = new Rectangle(0,0,-1,-1);

		// See if we need to recreate the summary element
		if (this.m_summary == null || t >= ModelUpdateEventType.ModelChange)
		{
			m_summary = Model.CreateElementUI("", this) as ContentRenderer;
		}

		NoteElement2 notecomment = ElementModel;

		if (notecomment == null)
		{
			return;
		}

		// Update text block
		if (m_summary != null)
		{
			m_summary.Update(t);
			m_summary.Text = notecomment.Text;
		}

		if (notecomment.OwningDocument != null)
		{
			NoteDisplayLevel ndl;
			ndl = notecomment.OwningDocument.Level;

			SetHidden(false);

			switch (ndl)
			{
				case NoteDisplayLevel.Summary:
				{
					if (notecomment.DetailLevel > NoteDetailLevel.Summary)
					{
						SetHidden(true);
					}
					break;
				}
				case NoteDisplayLevel.Information:
				{
					if (notecomment.DetailLevel > NoteDetailLevel.Information)
					{
						SetHidden(true);
					}
					break;
				}
				case NoteDisplayLevel.None:
				{
					SetHidden(true);
					break;
				}
			}
		}
	}

	/// <summary>
	/// Gets the area needed to render the content.
	/// </summary>
	public override Rectangle ComputeContentRectangle(Rectangle avl)
	{
		if (base.ElementModel != null && Element != null && m_summary != null)
		{
			ElementBase.Appearance2 appearance = ResolvedAppearance;
			// Reserve space for the text.
			int wrapLimit = avl.Width - 8;
			Rectangle textBounds = m_summary.Layout(appearance.getDefaultTextAppearance(), appearance.getDefaultTextAppearance().Wrap ? wrapLimit : -1);

			int horizPos = 0;
			switch ( appearance.getDefaultTextAppearance().halign )
			{
				case HAlign.Default:
				case HAlign.Center:
				{
					horizPos = (avl.Width - textBounds.Width)/2;
					break;
				}
				case HAlign.Near:
				{
					horizPos = 4;
					break;
				}
				case HAlign.Far:
				{
					horizPos = avl.Width - textBounds.Width - 4;
					break;
				}
			}

			// Compute the area	+ client area
			m_summary.MoveTo(new Point(avl.Left + horizPos, 0));
			Rectangle result = new Rectangle(new Point(avl.Left + horizPos,0), textBounds.Size);
			return result;
		}
		return Rectangle.Empty;
	}

	public override Size MinimumRequiredSize()
	{
		return Size.Empty;
	}

	public override void PositionElements()
	{
		base.PositionElements();

		if (m_summary != null)
		{
			Rectangle clientRect = BoundingBox;
			m_summary.BoundingBox = clientRect;
			m_summary.PositionElements();
		}
	}

	/// <summary>
	/// Loads the note into the given input form.
	/// </summary>
	/// <param name="inputForm"></param>
	/// <param name="mask"></param>
	public override void LoadInputForm(ControlPage inputForm, long mask)
	{
		NoteInputForm icif = inputForm as NoteInputForm;
		if (icif != null)
		{
			icif.SetData(ElementModel);
		}
	}


	/// <summary>
	/// Gets the note that this node is displaying.
	/// </summary>
	public new NoteElement2 ElementModel
	{
		get { return Element as NoteElement2; }
	}

	/// <summary>
	// Item type determines the derived instance.
	/// </summary>
	public override long ItemType
	{
		get { return 12; }
	}
}
