/*
 * Shows the sequence diagram's Description text as a block that cannot be selected, activated,
 * dragged or edited. Update clears the cached layout properties, builds a ContentRenderer through
 * ParentPage when none exists or the reason ranks at least ModelChange, passes the reason on and
 * copies in the description. LayoutContent measures the text within a width, places it using the
 * layout's justification, sets LocalSize and moves the renderer there. PositionElements makes this
 * element the renderer's parent, and Draw paints the renderer while the note is visible. Until
 * Update creates the renderer, the other methods skip their renderer work.
 */
using System;
using System.Drawing;
using Dalriza.SDB;
using Dalriza.SDB.UI;

//
// Diagram element displaying the sequence diagram's description text.
//

public class NoteElement : DiagramElementUI
{
    /// <summary>
    /// This stays null until Update runs, and whenever CreateElementUI returns something that is
    /// not a ContentRenderer.
    /// </summary>
    ContentRenderer m_pSequenceDiagramElementUI = null;
    /// <summary>
    /// Holds the cached layout properties, which Update clears and the next read of
    /// SequenceDiagramProperties rebuilds.
    /// </summary>
    ContentLayout m_pModelElement = null;
    
    //
    // ctor
    //

    public NoteElement(): base()
    {
    }

    public override void Draw(Graphics graphics, Rectangle clipBounds)
    {
		if ( Visible )
		{
            base.Draw( graphics, clipBounds );

            // Draw the text block.
            //
            ContentLayout layout = SequenceDiagramProperties;
            if (m_pSequenceDiagramElementUI != null)
            {
                m_pSequenceDiagramElementUI.Paint(graphics, layout);
            }
        }
    }

    //
    // IDiagramElement methods.
    //

    public override void Update(ModelUpdateEventType reason)
    {
        // Let the base update.
        //
        base.Update(reason);

        // Dropping the cache makes the properties be read again from the model after a change.
        m_pModelElement = null;
        LocalSize = new Rectangle(0, 0, -1, -1);

        // Without a sequence diagram this returns early, keeping any existing renderer but leaving
        // its text unchanged.
        if ( ElementModel == null )
        {
            return;
        }

        // The check uses enum order, so reasons ranked below ModelChange reuse the existing
        // renderer.
        if ( m_pSequenceDiagramElementUI == null || reason >= ModelUpdateEventType.ModelChange )
        {
            m_pSequenceDiagramElementUI = ParentPage.CreateElementUI(ElementUIContext.SequenceDiagram, this) as ContentRenderer;
        }
        if ( m_pSequenceDiagramElementUI != null )
        {
            m_pSequenceDiagramElementUI.Update( reason );
            m_pSequenceDiagramElementUI.Text = ElementModel.Description;
        }
    }

    public override Size MinimumRequiredSize()
    {
        return Size.Empty;
    }

    public override void PositionElements()
    {
        // Let the base class operate.
        //
        base.PositionElements();

        if ( m_pSequenceDiagramElementUI != null )
        {
            m_pSequenceDiagramElementUI.ParentItem = this;
            m_pSequenceDiagramElementUI.PositionElements();
        }
    }

    //
    // LayoutContent method.
    //
    public void LayoutContent( System.Drawing.Rectangle boundingRect )
    {
        if ( ElementModel != null && m_pSequenceDiagramElementUI != null )
        {
            // Hidden or empty text collapses the element to an empty rectangle, and the renderer
            // is not moved.
            if ( !Visible || m_pSequenceDiagramElementUI.Text.Length == 0 )
            {
                // Empty rectangle.
                //
                LocalSize = System.Drawing.Rectangle.Empty;
                return;
            }

            // Compute text height.
            //
            ContentLayout layout = SequenceDiagramProperties;

            int width = boundingRect.Width;
            // Unless the layout is full scale, the width is capped at the scaled diagram width;
            // for example, a bound of 800 against a scaled width of 500 gives 500, while a bound
            // of 400 stays 400.
            if ( !layout.FullScale )
            {
                width = Math.Min( width, ParentPage.PerformDUScaling( layout.DiagramWidth, false ) );
            }

            Rectangle textRect = m_pSequenceDiagramElementUI.Layout( layout, width );

            // Shrinking the bound to the text height leaves no vertical slack, so the top-aligned
            // placement below only applies the horizontal justification.
            boundingRect.Height = textRect.Height;

            // Position the element.
            //
            textRect = LayoutElement.PositionInBoundingRect( boundingRect, textRect.Size, 0, layout.Justify, VAlign.Top );

            // Set the content rectangle.
            //
            LocalSize = textRect;

            // Move the text UI element.
            //
            m_pSequenceDiagramElementUI.MoveTo( textRect.Location );
        }
    }

    //
    // Element properties
    //
    public new EditContext ElementModel
    {
        get
        {
            // A missing base model yields null, which in turn makes Visible false.
            if ( base.ElementModel != null )
            {
                return base.ElementModel.SequenceDiagram;
            }
            return null;
        }
    }

    public bool Visible
    {
        get
        {
            return ElementModel != null && ElementModel.IsVisible;
        }
    }

    public ContentLayout SequenceDiagramProperties
    {
        get
        {
            // The properties are built at most once between Updates, and only when a model exists.
            if ( m_pModelElement == null && ElementModel != null )
            {
                m_pModelElement = new ContentLayout();
                ElementModel.SetProperties( m_pModelElement );
            }

            return m_pModelElement;
        }
    }

    //
    // Misc properties
    //

    public override bool IsSelectable
    {
        // Together with the three flags below, this keeps the note out of selection, activation,
        // dragging and editing.
        get { return false; }
    }

    public override bool IsActivatable
    {
        get { return false; }
    }

    public override bool IsDraggable
    {
        get { return false; }
    }

    public override bool IsEditable
    {
        get { return false; }
    }
}
