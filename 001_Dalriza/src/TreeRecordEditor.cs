using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// Embeddable editor for tree records.
/// </summary>
public class TreeRecordEditor : Infragistics.Win.EditorWithText, Infragistics.Win.IEmbeddableTextBoxListener
{
    #region Private Variables

    /// <summary>
    /// Record held while a cell is being edited; set on entering edit mode or by assigning a record
    /// to Value, and cleared on leaving edit mode or when Value is set to null.
    /// </summary>
    private DataRecord3.TreeRecord heldRecord = null;
    /// <summary>
    /// Text box font saved on entering edit mode and put back just before leaving it, so anything
    /// changed during editing does not carry over.
    /// </summary>
    private Font fontBeforeEnterEditMode = null;

    #endregion Private Variables

    #region Constructor

	/// <summary>
	/// Initializes a new instance of <see cref="TreeRecordEditor"/>.
	/// </summary>
	public TreeRecordEditor() { }

    /// <summary>
    /// Initializes a new instance of <see cref="TreeRecordEditor"/> from the specified owner.
    /// </summary>
    /// <param name="owner">valid <see cref="Infragistics.Win.EmbeddableEditorOwnerBase"/></param>
    public TreeRecordEditor(Infragistics.Win.EmbeddableEditorOwnerBase owner) : base(owner) { }

    #endregion Constructor

    #region Base Override: CanEditType

	/// <summary>
	/// returns a boolean indicating if this editor can edit the specified type.
	/// </summary>
	/// <param name="type"><see cref="Type"/> specified by this editor</param>
	/// <returns>boolean indicating if this editor can edit the specified type</returns>
	public override bool CanEditType( Type type )
    {
        // Accepts the record type and any type derived from it; the value is the whole record, but
        // only its Name is edited as text.
        return typeof(DataRecord3.TreeRecord).IsAssignableFrom(type);
    }

    /// <summary>
    /// Rendering uses the same rule as editing, so a record cell is both drawn and edited by this
    /// editor.
    /// </summary>
    public override bool CanRenderType(Type type)
    {
        return typeof(DataRecord3.TreeRecord).IsAssignableFrom(type);
    }

    /// <summary>
	/// returns an element that is a descendant of <see cref="RecordEditElement"/>.
	/// </summary>
	/// <returns></returns>
	public override Type GetEmbeddableElementType()
    {
        return typeof(RecordEditElement);
    }

	/// <summary>
	/// returns an <see cref="Infragistics.Win.EmbeddableUIElementBase"/> derived object.
	/// </summary>
	/// <param name="parent"><see cref="Infragistics.Win.UIElement"/> to be the parent of the returned element</param>
	/// <param name="owner"> </param>
	/// <param name="ownerContext"></param>
	/// <param name="includeEditElements"></param>
	/// <param name="reserveSpaceForEditElements"></param>
	/// <param name="drawOuterBorders"></param>
	/// <param name="isToolTip"></param>
	/// <param name="existingElement"><see cref="RecordEditElement"/></param>
	/// <returns></returns>
	public override Infragistics.Win.EmbeddableUIElementBase GetEmbeddableElement( 
        Infragistics.Win.UIElement parent, Infragistics.Win.EmbeddableEditorOwnerBase owner, object ownerContext,
        bool includeEditElements, bool reserveSpaceForEditElements, bool drawOuterBorders, bool isToolTip,
        Infragistics.Win.EmbeddableUIElementBase existingElement )
    {
        RecordEditElement el = null;
        // Only an element of exactly this type can be reused; an element of a derived type fails
        // the check and is not reused here.
        if (existingElement != null && existingElement.GetType() == typeof(RecordEditElement))
            el = existingElement as RecordEditElement;

        // The element currently being edited is always reinitialized and returned, wherever its
        // parent is, so the live text box is not lost to a new element.
        if (existingElement != null && ElementBeingEdited == existingElement)
        {
            existingElement.Initialize(owner, this, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip);
            return existingElement;
        }

        // Any other element is reused only under the same parent; a different parent gets a new
        // element.
        if (el != null && el.Parent == parent)
        {
            existingElement.Initialize(owner, this, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip);
            return existingElement;
        }

		// create a new element if we don't have a reusable element
        return new RecordEditElement(parent, owner, this, ownerContext, 
            includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip);
	}

    /// <summary>
    /// returns the <see cref="Size"/> necessary to display the specified value.
    /// </summary>
    /// <param name="context"><see cref="Infragistics.Win.EmbeddableEditorOwnerBase"/></param>
    /// <param name="value"><see cref="Object"/></param>
    /// <param name="includeEditElements"></param>
    /// <param name="reserveSpaceForEditElements"></param>
    /// <param name="drawOuterBorders"></param>
    /// <param name="minWidth"></param>
    /// <returns>Size object</returns>
    public override System.Drawing.Size GetSize( 
        Infragistics.Win.EmbeddableEditorOwnerBase context, object value,
		bool includeEditElements, bool reserveSpaceForEditElements, bool drawOuterBorders, int minWidth )
    {
        // Size comes from the base text editor only; indentation, the expansion indicator and
        // notification icons add nothing to it.
        Size size = base.GetSize(context, value, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, minWidth);
        return size;
    }

    #endregion Base Override: CanEditType

    #region Clone

    /// <summary>
    /// Returns a cloned copy of this embeddable editor object
    /// </summary>
    /// <returns>A copy of this embeddable editor object</returns>
    public TreeRecordEditor Clone()
    {
        // A new editor has no owner; InitializeFrom copies settings from this editor, while the
        // record held during editing is a private field and is not carried over.
        TreeRecordEditor clonedEditor = new TreeRecordEditor();
        clonedEditor.InitializeFrom(this);
        return clonedEditor;
    }

    #endregion Clone

    #region Element record helpers

    /// <summary>
    /// Returns the grid line count of the grid hosting the specified element.
    /// </summary>
    /// <param name="element">the element</param>
    /// <returns>the grid line count, 1 if it cannot be determined</returns>
    public int GetGridLineCount(Infragistics.Win.EmbeddableUIElementBase element)
    {
        // Each of the element helpers below returns a neutral default (here 1) when there is no
        // element, the element belongs to another editor, or there is no record.
        if (element == null)
            return 1;

        TreeRecordEditor editor = element.Editor as TreeRecordEditor;
        if (editor == null)
            return 1;

        // The count comes only from the app's own grid control; any other host gives 1.
        GridControl control = element.Control as GridControl;
        if (control != null)
            return control.GetGridLineCount();

        return 1;
    }

    /// <summary>
    /// Returns the outline level of the record shown by the specified element.
    /// </summary>
    /// <param name="element">the element</param>
    /// <returns>the outline level</returns>
    public int GetOutlineLevel(Infragistics.Win.EmbeddableUIElementBase element)
    {
        if (element == null)
            return 0;

        TreeRecordEditor editor = element.Editor as TreeRecordEditor;
        if (editor == null)
            return 0;

        // While this element is being edited, the held record is read rather than the owner's
        // stored value; see GetElementValue.
        object value = GetElementValue(element);
        if (value == null || value is DBNull)
            return 0;

        DataRecord3.TreeRecord record = value as DataRecord3.TreeRecord;
        if (record != null)
            return record.OutlineLevel;

        return 0;
    }

    /// <summary>
    /// Returns the notification information of the record shown by the specified element.
    /// </summary>
    /// <param name="element">the element</param>
    /// <returns>the notification information or null</returns>
    public IRecordGridNotifier GetRecordCellInfo(Infragistics.Win.EmbeddableUIElementBase element)
    {
        if (element == null)
            return null;

        TreeRecordEditor editor = element.Editor as TreeRecordEditor;
        if (editor == null)
            return null;

        object value = GetElementValue(element);
        if (value == null || value is DBNull)
            return null;

        DataRecord3.TreeRecord record = value as DataRecord3.TreeRecord;
        // A record whose notifier does not implement IRecordGridNotifier gives null, so no
        // notification icons are drawn.
        if (record != null)
            return record.GetNotifier() as IRecordGridNotifier;

        return null;
    }

    /// <summary>
    /// Determines if the record shown by the specified element has children.
    /// </summary>
    /// <param name="element">the element</param>
    /// <returns>flag indicating if the record has children</returns>
    public bool HasChildRecords(Infragistics.Win.EmbeddableUIElementBase element)
    {
        if (element == null)
            return false;

        TreeRecordEditor editor = element.Editor as TreeRecordEditor;
        if (editor == null)
            return false;

        object value = GetElementValue(element);
        if (value == null || value is DBNull)
            return false;

        DataRecord3.TreeRecord record = value as DataRecord3.TreeRecord;
        return record != null && record.HasChildren;
    }

    /// <summary>
    /// Determines if the record shown by the specified element is expanded.
    /// </summary>
    /// <param name="element">the element</param>
    /// <returns>flag indicating if the record is expanded</returns>
    public bool IsNodeExpanded(Infragistics.Win.EmbeddableUIElementBase element)
    {
        // The default here is true (expanded), unlike the other helpers, which default to false or
        // zero.
        if (element == null)
            return true;

        TreeRecordEditor editor = element.Editor as TreeRecordEditor;
        if (editor == null)
            return true;

        object value = GetElementValue(element);
        if (value == null || value is DBNull)
            return true;

        DataRecord3.TreeRecord record = value as DataRecord3.TreeRecord;
        // A value that is not a tree record counts as expanded.
        return record == null || record.IsExpanded;
    }

    private object GetElementValue(Infragistics.Win.EmbeddableUIElementBase element)
    {
        // During editing the owner's stored value can differ from the record being edited, so the
        // held record takes precedence for the element being edited.
        if (element == this.ElementBeingEdited && this.heldRecord != null)
            return this.heldRecord;

        return element.Owner.GetValue(element.OwnerContext);
    }

    #endregion Element record helpers

    #region ApplyDefaultAppearance

	/// <summary>
	/// Resolves the default appearance for the properties that are still requested.
	/// </summary>
	/// <param name="appData"></param>
	/// <param name="data"></param>
	public virtual void ApplyDefaultAppearance(ref Infragistics.Win.AppearanceData appData, ref Infragistics.Win.AppearancePropFlags data)
    {
        if ((data & Infragistics.Win.AppearancePropFlags.BackColor) != 0
            && false == appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.BackColor))
        {
            appData.BackColor = System.Drawing.SystemColors.Window;

            // clear the flag indicating that the back color has to be resolved
            // subsequently
            data = data & (~Infragistics.Win.AppearancePropFlags.BackColor);
        }

        if ((data & Infragistics.Win.AppearancePropFlags.ForeColor) != 0
            && false == appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.ForeColor))
        {
            appData.ForeColor = System.Drawing.SystemColors.WindowText;

            // clear the flag indicating that the fore color has to be resolved
            // subsequently
            data = data & (~Infragistics.Win.AppearancePropFlags.ForeColor);
        }

        if ((data & Infragistics.Win.AppearancePropFlags.BackColorDisabled) != 0
            && false == appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.BackColorDisabled))
        {
            appData.BackColorDisabled = System.Drawing.SystemColors.Window;

            // clear the flag indicating that the back color has to be resolved
            // subsequently
            data = data & (~Infragistics.Win.AppearancePropFlags.BackColorDisabled);
        }

        if ((data & Infragistics.Win.AppearancePropFlags.ForeColorDisabled) != 0
            && false == appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.ForeColorDisabled))
        {
            appData.ForeColorDisabled = System.Drawing.SystemColors.ControlDark;

            // clear the flag indicating that the fore color has to be resolved
            // subsequently
            data = data & (~Infragistics.Win.AppearancePropFlags.ForeColorDisabled);
        }

        if ((data & Infragistics.Win.AppearancePropFlags.BorderColor) != 0
            && false == appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.BorderColor))
        {
            appData.BorderColor = System.Drawing.SystemColors.WindowText;

            // clear the flag indicating that the border color has to be resolved
            // subsequently
            data = data & (~Infragistics.Win.AppearancePropFlags.BorderColor);
        }

        if ((data & Infragistics.Win.AppearancePropFlags.TextHAlign) != 0
            && false == appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.TextHAlign))
        {
            appData.TextHAlign = Infragistics.Win.HAlign.Left;

            // clear the flag indicating that the TextHAlign has to be resolved
            // subsequently
            data = data & (~Infragistics.Win.AppearancePropFlags.TextHAlign);
        }

        if ((data & Infragistics.Win.AppearancePropFlags.TextVAlign) != 0
            && false == appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.TextVAlign))
        {
            appData.TextVAlign = Infragistics.Win.VAlign.Middle;

            // clear the flag indicating that the TextVAlign has to be resolved
            // subsequently
            data = data & (~Infragistics.Win.AppearancePropFlags.TextVAlign);
        }

        if ((data & Infragistics.Win.AppearancePropFlags.ImageHAlign) != 0
            && false == appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.ImageHAlign))
        {
            appData.ImageHAlign = Infragistics.Win.HAlign.Left;

            // clear the flag indicating that the ImageHAlign has to be resolved
            // subsequently
            data = data & (~Infragistics.Win.AppearancePropFlags.ImageHAlign);
        }

        if ((data & Infragistics.Win.AppearancePropFlags.ImageVAlign) != 0
            && false == appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.ImageVAlign))
        {
            appData.ImageVAlign = Infragistics.Win.VAlign.Middle;

            // clear the flag indicating that the ImageVAlign has to be resolved
            // subsequently
            data = data & (~Infragistics.Win.AppearancePropFlags.ImageVAlign);
        }
    }

    #endregion ApplyDefaultAppearance

    #region ApplyValueAppearance

	/// <summary>
	/// resolves the appearance based on the specified <see cref="Object"/>.
	/// </summary>
	/// <param name="appData"><see cref="Infragistics.Win.AppearanceData"/></param>
	/// <param name="data"><see cref="Infragistics.Win.AppearancePropFlags"/></param>
	/// <param name="value"><see cref="Object"/></param>
	/// <param name="context"><see cref="Infragistics.Win.EmbeddableEditorOwnerBase"/></param>
	/// <param name="ownerContext"></param>
	public override void ApplyValueAppearance(ref Infragistics.Win.AppearanceData appData, 
		ref Infragistics.Win.AppearancePropFlags data, 
		object value, Infragistics.Win.EmbeddableEditorOwnerBase context, object ownerContext)
    {
        base.ApplyValueAppearance(ref appData, ref data, value, context, ownerContext);
    }

    #endregion ApplyValueAppearance

    #region Base override - Value

    public override object Value
    {
        // Reading the value writes any text back into the record's Name and returns the record
        // itself, not the string; with no record held the result is always null, even when text
        // was typed.
        get
        {
            object value = base.EditorValue;

            // Nothing typed and no record held: there is nothing to return.
            if (value == null && this.heldRecord == null)
                return null;

            // OnTextChanged clears EditorValue on every keystroke, so the typed text is read from
            // the text box instead.
            if (value == null && this.heldRecord != null)
                value = this.CurrentEditText;

            if (value is string)
            {
                string name = (string)value;
                if (heldRecord != null)
                    heldRecord.Name= name;
            }

            return this.heldRecord; 
        }
        // Assigning a record holds it and shows its Name; assigning a string renames the held
        // record; assigning null also drops the held record.
        set
        {
            if (value is DataRecord3.TreeRecord )
            {
                this.heldRecord = (DataRecord3.TreeRecord)value;
                base.Value = heldRecord.Name;
            }
            else
            {
                base.Value = value;
                if (heldRecord != null && value != null)
                    heldRecord.Name = (string)value;
            }
            if (value == null)
                this.heldRecord = null;
        }
    }

    #endregion Base override - Value

    #region Base override Properties

	/// <summary>
	/// returns the validity of the value.
	/// </summary>
	/// <returns>boolean</returns>
	public override bool IsValid
    {
        get
        {
            // A held record is always valid; otherwise validity depends on whether the owner
            // accepts null for this cell.
            if (this.heldRecord != null)
                return true;

            // Reached only when no record is held; requires an element to be in edit; with none,
            // ElementBeingEdited is null and this throws.
            Infragistics.Win.EmbeddableEditorOwnerBase owner = this.ElementBeingEdited.Owner;
            object ownerContext = this.ElementBeingEdited.OwnerContext;

            return owner.IsNullable(ownerContext);
        }
    }

    #endregion Base override Properties

    #region Base override - OnAfterEnterEditMode

    /// <summary>
    /// Called after the editor entered edit mode.
    /// </summary>
    protected override void OnAfterEnterEditMode()
    {
        // Saved before the base call so the font is captured as it was before edit mode could
        // change it.
        fontBeforeEnterEditMode = TextBox.Font;

        base.OnAfterEnterEditMode();

        if (this.ElementBeingEdited != null)
        {
            // Loaded after the base call so the record's Name replaces whatever text the base put
            // into the text box.
            object value = this.ElementBeingEdited.Owner.GetValue(this.ElementBeingEdited.OwnerContext);
            if( value is DataRecord3.TreeRecord )
            {
                heldRecord = (DataRecord3.TreeRecord)value;
                base.EditorValue = heldRecord.Name;
            }
        }
    }

    #endregion Base override - OnAfterEnterEditMode

    #region Base override - OnBeforeExitEditMode

    /// <summary>
    /// Called before the active editor is exited.
    /// </summary>
    /// <param name="exitedEditorElement">Out parameter indicating whether editor element was exited. Ignored if this method returns true and the provided value is ignored</param>
    /// <param name="saveChanges">Indicates whether changes made while in EditMode were saved.This can be accessed via CurrentEditMode </param>
    /// <param name="undoChanges">tends to be true by default on the value editor as opposed to text editors</param>
    protected override void OnBeforeExitEditMode(ref bool exitedEditorElement, bool saveChanges, bool undoChanges)
    {
        // The font is put back before the base exits so the text box leaves edit mode with its
        // original font.
        TextBox.Font = fontBeforeEnterEditMode;
        fontBeforeEnterEditMode = null;
        base.OnBeforeExitEditMode(ref exitedEditorElement, saveChanges, undoChanges);

        // Cleared last, after the base exit, which may still read Value and so needs the held
        // record.
        this.heldRecord = null;
    }

    #endregion Base override - OnBeforeExitEditMode

    #region DisplayTextBox
    protected override void DisplayTextBox()
    {
        base.DisplayTextBox();

        if (this.IsInEditMode == false)
            return;

        // Focus is set again after the text box is shown or moved so that typing continues without
        // an extra click.
        TextBox.Focus();
    }
    #endregion DisplayTextBox

    #region RepositionTextBox
    protected override void RepositionTextBox()
    {
        base.RepositionTextBox();

        if (this.IsInEditMode == false)
            return;

        TextBox.Focus();
    }
    #endregion RepositionTextBox

    #region IEmbeddableTextBoxListener.OnTextChanged
    void Infragistics.Win.IEmbeddableTextBoxListener.OnTextChanged()
    {
        try
        {
            if (this.IsInEditMode == true)
            {
                // EditorValue is cleared on every text change so the Value getter reads the live
                // text; ValueChanged is raised in finally even if the clear throws.
                this.EditorValue = null;
            }
        }
        finally
        {
            this.RaiseValueChangedEvent();
        }
    }
    #endregion IEmbeddableTextBoxListener.OnTextChanged
}
