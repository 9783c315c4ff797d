/*
 * Draws one tree-record cell for the embeddable editor. It lays out an expansion indicator
 * indented by outline level, notification images packed against the right edge, and a text element
 * in the space left between them. Record facts (outline level, children, expansion, notifier, grid
 * line count) come from the owning TreeRecordEditor, and images come from the hosting GridControl.
 * PositionChildElements rebuilds the child list on every layout, reusing old children where it
 * can, while OnBeforeDraw marks children dirty so layout reruns before drawing. HitTestIndicator
 * and IsDataFullyVisible depend on the rectangle and indent that layout produces.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;

/// <summary>
/// The element for the <see cref="TreeRecordEditor"/> editor.
/// </summary>
internal class RecordEditElement : Infragistics.Win.EmbeddableUIElementBase
{
    #region Member Variables

    /// <summary>
    /// Set in the constructor with an "as" cast, so it is null when the element was built for
    /// another editor type; GetIndentWidth, InitAppearance and PositionChildElements call through
    /// it unchecked and so need a TreeRecordEditor.
    /// </summary>
    private TreeRecordEditor parentEditor = null;

    /// <summary>
    /// True only while PositionChildElements runs, so that OnBeforeDraw does not dirty the children
    /// in the middle of a layout.
    /// </summary>
    private bool inPositionChildElements = false;

    /// <summary>
    /// The indicator rectangle from the most recent layout, or Rectangle.Empty when that layout
    /// showed no indicator; HitTestIndicator reads only this value.
    /// </summary>
    private Rectangle toggleImageElementRect = Rectangle.Empty;

    #endregion Member Variables
    #region Constructor
	/// <summary>
	/// Initializes an instance of <see cref="RecordEditElement"/>.
	/// </summary>
	/// <param name="parent"><see cref="Infragistics.Win.UIElement"/></param>
	/// <param name="context"><see cref="Infragistics.Win.EmbeddableEditorOwnerBase"/></param>
	/// <param name="editor"><see cref="Infragistics.Win.EmbeddableEditorBase"/></param>
	/// <param name="value"><see cref="Object"/></param>
	/// <param name="includeEditElements"></param>
	/// <param name="reserveSpaceForEditElements"></param>
	/// <param name="drawOuterBorders"></param>
	/// <param name="isToolTip"></param>
	public RecordEditElement(Infragistics.Win.UIElement parent,
		Infragistics.Win.EmbeddableEditorOwnerBase context,
		Infragistics.Win.EmbeddableEditorBase editor,
		object value,
		bool includeEditElements, bool reserveSpaceForEditElements,
		bool drawOuterBorders, bool isToolTip)
		: base(parent, context, editor, value, 
		includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
	{
		this.parentEditor = editor as TreeRecordEditor;
	}
	#endregion Constructor

    #region GetIndentWidth

    /// <summary>
    /// Returns the X offset of the expansion indicator for the associated
    /// record.
    /// </summary>
    /// <param name="outlineLevel">The associated record's outline level.</param>
    /// <returns>The X offset of the expansion indicator.</returns>
    public int GetIndentWidth( int outlineLevel )
    {
        // Multiplies before dividing so the integer truncation happens once: with 1 grid line, a
        // 16-pixel scroll bar width and outline level 2, (2 + 1) * 16 * 2 / 4 = 24. Level 0 always
        // gives 0.
        return (2 + parentEditor.GetGridLineCount(this)) * SystemInformation.VerticalScrollBarWidth * outlineLevel / 4;
    }

    #endregion GetIndentWidth

    #region HitTestIndicator

    /// <summary>
    /// Determines if the specified point is on the element's 
    /// expansion indicator.
    /// </summary>
    /// <param name="point">The point to be tested.</param>
    /// <returns>Flag indicating if the point is on the element.</returns>
    public bool HitTestIndicator(Point point)
    {
        // Rectangle is a struct, so the Inflate below widens this local copy and leaves the stored
        // layout rectangle unchanged.
        Rectangle rect = this.toggleImageElementRect;

        // No indicator was laid out last time, so no point can hit it.
        if (rect.IsEmpty)
            return false;

        int tolerance = 4;
        // Grows the target by 4 pixels on every side: a 9x9 indicator at (10,5) becomes 17x17 at
        // (6,1), which makes the small glyph easier to click.
        rect.Inflate(tolerance, tolerance);

        return rect.Contains(point);
    }

    #endregion HitTestIndicator

    #region Base Override: InitAppearance

	/// <summary>
	/// resolves the element's appearance based on the interactions between the <see cref="Infragistics.Win.EmbeddableEditorOwnerBase"/> 
	/// and <see cref="Infragistics.Win.AppearancePropFlags"/>.
	/// </summary>
	/// <param name="appearance"><see cref="Infragistics.Win.AppearanceData"/></param>
	/// <param name="requestedProps"><see cref="Infragistics.Win.AppearancePropFlags"/></param>
	protected override void InitAppearance(ref Infragistics.Win.AppearanceData appearance, ref Infragistics.Win.AppearancePropFlags requestedProps)
    {
        // In the OfficeXP style the border is forced to the highlight color, and the flag is
        // cleared so the owner's resolution below cannot replace it.
        if ( this.GetDisplayStyle() == EmbeddableElementDisplayStyle.OfficeXP )
        {
            appearance.BorderColor = System.Drawing.SystemColors.Highlight;

            requestedProps = requestedProps & ~AppearancePropFlags.BorderColor;
        }
        // The owner resolves first; when it returns false, the editor's defaults fill in whatever
        // flags are still requested.
        if ( false == this.Owner.ResolveAppearance(
            this.OwnerContext, ref appearance, ref requestedProps, Infragistics.Win.EmbeddableEditorArea.Value, this.IsHotTracking ))
        {
			this.parentEditor.ApplyDefaultAppearance(ref appearance, ref requestedProps);
		}
    }
    #endregion Base Override: InitAppearance

    #region Base Override: PositionChildElements

    /// <summary>
    /// Positions the child elements.
    /// </summary>
    protected override void PositionChildElements()
    {
        try
        {
            // Set inside the try so the finally block clears it even if layout throws.
            this.inPositionChildElements = true;

            // The old children are kept aside so existing elements can be pulled out and reused;
            // the collection is then nulled so the children added below form a new list.
            UIElementsCollection oldChildElements = this.childElementsCollection;
            TreeRecordEditor editor = this.Editor as TreeRecordEditor;

            Infragistics.Win.EmbeddableElementDisplayStyle currentDisplayStyle = this.GetDisplayStyle();

            if (this.childElementsCollection != null)
            {
                this.childElementsCollection = null;
            }

            // Takes any existing text element out of the old children; reusing it instead of
            // creating a new one keeps its state across layouts.
            Infragistics.Win.EditorWithTextUIElement textElement =
                (Infragistics.Win.EditorWithTextUIElement)UIElement.ExtractExistingElement(oldChildElements, typeof(Infragistics.Win.EditorWithTextUIElement), true);

            if (textElement == null)
            {
                textElement = new Infragistics.Win.EditorWithTextUIElement(this, this.Owner, this.Editor, this.OwnerContext,
                    this.IncludeEditElements, this.ReserveSpaceForEditElements, this.DrawOuterBorders, this.IsToolTip);
            }
            else
            {
                // A reused text element is re-initialized so it picks up the current owner,
                // context and flags.
                textElement.Initialize(this.Owner, this.Editor, this.OwnerContext, this.IncludeEditElements, this.ReserveSpaceForEditElements, this.DrawOuterBorders, this.IsToolTip);
            }

            // Determine which child elements are shown
            //
            bool useColor = true;
            bool useExpansionIndicator = true;
            int xOffset = 0;
            // The inset xOffset is 2 for Office2000, 1 for OfficeXP and 0 for the other styles; it
            // insets the text and spaces the notification images.
            if (currentDisplayStyle == EmbeddableElementDisplayStyle.Office2000)
            {
                xOffset = 2;
            }
            else if (currentDisplayStyle == EmbeddableElementDisplayStyle.OfficeXP)
            {
                xOffset = 1;
            }
            int yOffset = 0;
            int expansionIndicatorSize = 0;
            int outlineLevel = this.parentEditor.GetOutlineLevel(this);
            int outlineLevelOffset = GetIndentWidth(outlineLevel);

            // Tooltips show plain text only: no indicator, no images and no indent.
            if (this.IsToolTip)
            {
                useColor = false;
                useExpansionIndicator = false;
                outlineLevelOffset = 0;
            }

            // A record without children gets no indicator.
            if (editor.HasChildRecords(this) == false)
            {
                useExpansionIndicator = false;
            }

            // While this element is being edited, the indicator, images and indent are dropped so
            // the text area covers the whole cell.
            if (((Infragistics.Win.EmbeddableEditorBase)editor).IsInEditMode &&
                ((Infragistics.Win.EmbeddableEditorBase)editor).ElementBeingEdited == this)
            {
                useExpansionIndicator = false;
                useColor = false;
                outlineLevelOffset = 0;
            }

            // Gap left of the indicator; with the indicator size of 9 it is 9 / 4 = 2 pixels.
            int expansionIndicatorSpaceReserved = 0;

            if (useExpansionIndicator)
            {
                ExpansionIndicatorElement toggleExpansionIndicatorElement =
                    (ExpansionIndicatorElement)UIElement.ExtractExistingElement(
                    oldChildElements,
                    typeof(ExpansionIndicatorElement),
                    true);
                if (toggleExpansionIndicatorElement == null)
                {
                    toggleExpansionIndicatorElement = 
                        new ExpansionIndicatorElement(this);
                }

                expansionIndicatorSize = ExpansionIndicatorElement.GetIndicatorSize();
                expansionIndicatorSpaceReserved = expansionIndicatorSize / 4;
                // The size is clamped so the indicator fits vertically: Standard uses the
                // inside-border height, the Office styles use Rect height minus 2 * xOffset, so an
                // 8-pixel Office2000 row gives min(9, 8 - 4) = 4.
                if (currentDisplayStyle == EmbeddableElementDisplayStyle.Standard)
                {
                    expansionIndicatorSize =
                        Math.Min(expansionIndicatorSize, this.RectInsideBorders.Height);
                }
                else if (currentDisplayStyle == EmbeddableElementDisplayStyle.OfficeXP ||
                    currentDisplayStyle == EmbeddableElementDisplayStyle.Office2000)
                {
                    expansionIndicatorSize =
                        Math.Min(expansionIndicatorSize, this.Rect.Height - xOffset * 2);
                }
                // Centers the indicator vertically: an inside height of 18 and size 9 give (18 -
                // 9) / 2 = 4; Max keeps the offset from going negative when the row is shorter.
                yOffset =
                    Math.Max(0, (this.RectInsideBorders.Height - expansionIndicatorSize) / 2);
                // Horizontal position is inside-left plus the indent plus the 2-pixel gap.
                toggleExpansionIndicatorElement.Rect =
                    new Rectangle(this.RectInsideBorders.Left + outlineLevelOffset + expansionIndicatorSpaceReserved,
                    this.RectInsideBorders.Top + yOffset, expansionIndicatorSize, expansionIndicatorSize);
                // Stored for HitTestIndicator, which runs outside layout.
                this.toggleImageElementRect = toggleExpansionIndicatorElement.Rect;

                // The open state is copied from the record on every layout, so any state the
                // indicator holds between layouts is overwritten here.
                if (editor.IsNodeExpanded(this))
                {
                    toggleExpansionIndicatorElement.SetOpenState(true);
                }
                else
                {
                    toggleExpansionIndicatorElement.SetOpenState(false);
                }
                this.ChildElements.Add(
                    toggleExpansionIndicatorElement);
            }
            else
            {
                // Clearing the rectangle makes HitTestIndicator return false for rows without an
                // indicator.
                this.toggleImageElementRect = Rectangle.Empty;
                if ( false == this.IsToolTip )
                {
                    // Outside tooltips the indicator space is still reserved, so text in rows
                    // without children lines up with text in rows that have them.
                    expansionIndicatorSize = ExpansionIndicatorElement.GetIndicatorSize();
                    expansionIndicatorSpaceReserved = expansionIndicatorSize / 4;
                }
            }

            // Both totals grow by the same amount per image: imagesWidth sets where the next image
            // goes, and largestImageWidth is later taken off the text width.
            int imagesWidth = 0;
            int largestImageWidth = 0;

            if (useColor)
            {
                // Images are shown only when the record's notifier reports notifications and the
                // host control is a GridControl.
                IRecordGridNotifier node = editor.GetRecordCellInfo(this);
                if (node != null && node.HasRecordGridCellNotifications)
                {
                    GridControl control =
                        this.Control as GridControl;

                    if (control != null)
                    {
                        Guid[] notifications =
                            node.RecordGridCellNotifications;

                        if (notifications != null)
                        {
                            // Notifications whose image is null are skipped; each of the others
                            // gets its own image element, placed right to left.
                            foreach (Guid notification in notifications)
                            {
                                Image image =
                                    control.GetNotificationImage(notification);

                                if (image != null)
                                {
                                    // Takes one old image element out per notification, so
                                    // elements are reused one for one until the old list runs out.
                                    ImageUIElement notificationElement =
                                        (ImageUIElement)UIElement.ExtractExistingElement(
                                        oldChildElements,
                                        typeof(ImageUIElement),
                                        true);

                                    if (notificationElement == null)
                                    {
                                        notificationElement = new ImageUIElement(this,
                                            image);
                                    }
                                    else
                                    {
                                        notificationElement.Image =
                                            image;
                                    }

                                    int imageSpace = 2;

                                    // Scaling with the aspect ratio kept lets a large image shrink
                                    // to the row height.
                                    notificationElement.Scaled = true;
                                    notificationElement.MaintainAspectRatio =
                                        true;

                                    Rectangle imageRect =
                                        notificationElement.ImageRect;

                                    Size imageSize =
                                        imageRect.Size;

                                    int imageHeight =
                                        imageSize.Height;

                                    // The image height is clamped the same way as the indicator
                                    // size for each display style.
                                    if (currentDisplayStyle == EmbeddableElementDisplayStyle.Standard)
                                    {
                                        imageHeight =
                                            Math.Min(imageHeight, this.RectInsideBorders.Height);
                                    }
                                    else if (currentDisplayStyle == EmbeddableElementDisplayStyle.OfficeXP ||
                                        currentDisplayStyle == EmbeddableElementDisplayStyle.Office2000)
                                    {
                                        imageHeight =
                                            Math.Min(imageHeight, this.Rect.Height - xOffset * 2);
                                    }

                                    int imageWidth =
                                        imageSize.Width;

                                    // Width is scaled in proportion to the clamped height: a 32x16
                                    // image clamped to height 12 becomes round(32 * 12 / 16) = 24
                                    // wide. The check avoids dividing by zero for an image with no
                                    // height.
                                    if (imageSize.Height > 0)
                                    {
                                        imageWidth =
                                            (int)Math.Round((double)imageWidth * ((double)imageHeight /
                                            (double)imageSize.Height), 0);
                                    }

                                    yOffset =
                                        Math.Max(0, (this.RectInsideBorders.Height - imageHeight) / 2);

                                    // Each image sits to the left of those already placed, with a
                                    // 2-pixel gap and the style inset.
                                    notificationElement.Rect =
                                        new Rectangle(
                                        this.RectInsideBorders.Right - imageWidth - imagesWidth - xOffset - imageSpace,
                                        this.RectInsideBorders.Top + yOffset,
                                        imageWidth,
                                        imageHeight);

                                    // With xOffset 0 and two 16-pixel images, the first sits at
                                    // right - 18; the total becomes 18, so the second sits at
                                    // right - 16 - 18 - 2 = right - 36.
                                    imagesWidth +=
                                        imageWidth + xOffset + imageSpace;

                                    largestImageWidth +=
                                        imageWidth + xOffset + imageSpace;

                                    this.ChildElements.Add(
                                        notificationElement);
                                }
                            }
                        }
                    }
                }
            }
            {
                // Indicator size plus gap; it stays 0 only for tooltips without an indicator, and
                // is the unclamped 9 + 2 = 11 when space is reserved for a missing indicator.
                int offset = 0;

                if (useExpansionIndicator)
                {
                    offset = expansionIndicatorSize + expansionIndicatorSpaceReserved;
                }
                else if (false == this.IsToolTip)
                {
                    offset = expansionIndicatorSize + expansionIndicatorSpaceReserved;
                }

                // Tooltips leave no 1-pixel border between the parts.
                int borderSize = 0;
                if (false == this.IsToolTip)
                {
                    borderSize = 1;
                }
                {
                    {
                        {
                            {
                                // Standard style: text starts at inside-left plus indent, border,
                                // offset and a further border; its width loses the same amounts
                                // plus the images and xOffset. Indent 24, offset 11, border 1 and
                                // no images give left + 37 and width - 37.
                                if (currentDisplayStyle == EmbeddableElementDisplayStyle.Standard)
                                {
                                    int textSize = this.RectInsideBorders.Left + outlineLevelOffset;
                                    int textWidth =
                                        outlineLevelOffset;
                                    textWidth += largestImageWidth;

                                    if (false == this.IsToolTip)
                                    {
                                        textSize += borderSize;
                                        textWidth +=
                                            borderSize;
                                    }

                                    textSize += offset;

                                    if (offset > 0)
                                    {
                                        textSize += borderSize;
                                        textWidth +=
                                            offset + borderSize;
                                    }

                                    textElement.Rect =
                                        new Rectangle(
                                        textSize,
                                        this.RectInsideBorders.Top,
                                        this.RectInsideBorders.Width - textWidth - xOffset,
                                        this.RectInsideBorders.Height);
                                }
                                else
                                {
                                    // Office styles work from Rect rather than the inside-border
                                    // area: text starts 1 + xOffset + indent + offset in, loses 4
                                    // more pixels of width plus the images, and is inset by
                                    // xOffset at top and bottom.
                                    int textSize =
                                        this.Rect.Left + 1 + xOffset +
                                        outlineLevelOffset;
                                    textSize +=
                                        offset;
                                    textElement.Rect =
                                        new Rectangle(
                                        textSize,
                                        this.Rect.Top + xOffset,
                                        this.Rect.Width -
                                        (offset + outlineLevelOffset + xOffset + largestImageWidth) - 4,
                                        this.Rect.Height - xOffset * 2);
                                }

                                // The text element is added after the indicator and images.
                                this.ChildElements.Add(
                                    textElement);
                            }
                        }
                    }
                }
            }
        }
        finally
        {
            // Always cleared so later draws mark children dirty again.
            this.inPositionChildElements = false;
        }
	}

    #endregion Base Override: PositionChildElements

    #region Base Override: Enabled

	/// <summary>
	/// determines if the element is enabled.
	/// </summary>
	public override bool Enabled 
	{ 
		// The getter asks the owner about the current context each time; the setter stores the
		// value in the base class.
		get { return this.Owner.IsEnabled(this.OwnerContext); } 
		set { base.Enabled = value; }
	}

    #endregion Base Override: Enabled

    #region Base Override: IsDataFullyVisible

	/// <summary>
	/// gets an indication of whether the element's data will be fully visible.
	/// </summary>
	public override bool IsDataFullyVisible
	{
		get
		{
			// With no display-text descendant or no host control the text cannot be measured, so
			// it is reported as not fully visible.
			EditorWithTextDisplayTextUIElement textElement = this.GetDescendant( typeof(EditorWithTextDisplayTextUIElement) ) as EditorWithTextDisplayTextUIElement;
			if( textElement == null )
				return false;

			Control control = this.Owner.GetControl( this.OwnerContext );
			if( control == null )
				return false;

			// measure the text
			Size textSize;
			AppearanceData appData = new AppearanceData();
			// Only the font and BackColor2 are requested; InitAppearance runs the same OfficeXP,
			// owner and default steps used for drawing.
			const AppearancePropFlags requestedProps = 
				AppearancePropFlags.BackColor2 | AppearancePropFlags.FontData;
			AppearancePropFlags flags = requestedProps;
			InitAppearance( ref appData, ref flags );

            using (Graphics g = control.CreateGraphics())
            {
                // Uses a font built from the resolved appearance over the control font, or the
                // control font itself when none is built.
                Font font = appData.CreateFont(control.Font);
                if (font != null)
                {
                    // Multi-line text is measured wrapped to the text element's inner width and
                    // checked by height; single-line text is checked by width.
                    if (textElement.MultiLine)
                        textSize =
                            g.MeasureString(textElement.Text, font, textElement.RectInsideBorders.Width).ToSize();
                    else
                        textSize =
                            g.MeasureString(textElement.Text, font).ToSize();
                }
                else
                {
                    if (textElement.MultiLine)
                        textSize =
                            g.MeasureString(textElement.Text, control.Font, textElement.RectInsideBorders.Width).ToSize();
                    else
                        textSize =
                            g.MeasureString(textElement.Text, control.Font).ToSize();
                }
                // Padding is taken off both measured dimensions before the fit checks.
                int tempWidth = textSize.Width;
                textSize.Width = tempWidth - textElement.Padding.Width;
                int tempHeight = textSize.Height;
                textSize.Height = tempHeight - textElement.Padding.Height;

                // Only the font created above is disposed; the control's own font is left alone.
                if (font != null)
                    font.Dispose();

                g.Dispose();
            }
			// see if it will fit
			if( textElement.MultiLine )
			{
				if( textSize.Height > textElement.RectInsideBorders.Height )
					return false;
			}
			else
			{
				if( textSize.Width > textElement.RectInsideBorders.Width )
					return false;
			}

			TreeRecordEditor editor = this.Editor as TreeRecordEditor;

			int outlineLevel = 0;
			if (editor != null)
			{
				outlineLevel =
					editor.GetOutlineLevel(this);
			}

			// The text must also fit beside the 9-pixel indicator and the indent within the whole
			// element: 80 pixels of text at indent 24 needs 113 and fails in a 100-pixel element.
			// A non-TreeRecordEditor gives outline level 0 and so no indent.
			textSize.Width += ExpansionIndicatorElement.GetIndicatorSize();
			textSize.Width += this.GetIndentWidth( outlineLevel );

			if (textSize.Width > this.RectInsideBorders.Width)
				return false;

            return true;
        }
    }

    #endregion Base Override: IsDataFullyVisible

    #region Base Override: OnBeforeDraw

    /// <summary>
    /// Dirties the child elements unless they are being positioned.
    /// </summary>
    protected override void OnBeforeDraw()
    {
        // Skipped during layout so positioning is not undone while it runs.
        if (false == this.inPositionChildElements)
            this.DirtyChildElements(false);

        base.OnBeforeDraw();
    }

    #endregion Base Override: OnBeforeDraw

    #region DrawTheme
    /// <summary>
    /// Draws the theme.
    /// </summary>
    /// <param name="drawParams">The draw params.</param>
    /// <returns></returns>
    protected override bool DrawTheme(ref UIElementDrawParams drawParams)
    {
        // Themed drawing needs an UltraControlBase with themes on, the Standard style and outer
        // borders; otherwise false reports that nothing themed was drawn.
        UltraControlBase ultraControl = this.Control as UltraControlBase;

        // Theme drawing is not supported on this control.
        if (ultraControl == null || ultraControl.SupportThemes == false)
            return false;

        if (this.GetDisplayStyle() != EmbeddableElementDisplayStyle.Standard)
            return false;

        if (this.DrawOuterBorders == false)
            return false;

        // Determine the state of the edit box
        ThemedEdit.EditState state = ThemedEdit.EditState.Normal;

        // Disabled is checked after read-only, so a disabled read-only cell draws as disabled.
        if (this.Owner.IsReadOnly(this.OwnerContext))
            state = ThemedEdit.EditState.ReadOnly;

        if (this.Owner.IsEnabled(this.OwnerContext) == false)
            state = ThemedEdit.EditState.Disabled;

        // Draws the themed edit area over the element's rectangle, limited to the invalid region.
        return XPThemes.Edit.DrawEditArea(state, ref drawParams, this.Rect, drawParams.InvalidRect);
    }
    #endregion DrawTheme

    #region GetDisplayStyle
    /// <summary>
    /// Gets the display style the owner uses for this element.
    /// </summary>
    internal EmbeddableElementDisplayStyle GetDisplayStyle()
    {
        // The owner picks the style per context; layout, appearance and theme drawing all branch
        // on it.
        return this.Owner.GetDisplayStyle(this.OwnerContext);
    }
    #endregion GetDisplayStyle
}
