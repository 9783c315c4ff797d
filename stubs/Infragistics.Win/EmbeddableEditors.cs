// Stand-in for the control suite's Windows Forms base library (Infragistics.Win): embeddable
// editors (EmbeddableEditorBase, EditorWithText, EditorWithCombo, EditorWithMask,
// DateTimeEditor, CheckEditor, ColorPickerEditor, EmbeddableImageRenderer), the owner base that
// tells an editor about the value it shows (EmbeddableEditorOwnerBase) and the editor's
// element. Plain stand-ins: an editor turns its owner's value into text (through the owner's
// value list and format) and takes an edited value back; it draws nothing itself (a text editor
// edits in a text box over the element, a combo editor drops its owner's value list down).
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
	public enum ConversionDirection { EditorToOwner, OwnerToEditor }

	/// <summary>Tells an editor what it shows and how: one owner serves many values, told apart by
	/// the owner context.</summary>
	public abstract partial class EmbeddableEditorOwnerBase
	{
		protected EmbeddableEditorOwnerBase() { }

		public abstract object GetValue(object ownerContext);

		public virtual void AccessibilityNotifyClients(object ownerContext, AccessibleEvents eventId) { }
		public virtual bool CanProcessMouseWheel(object ownerContext) { return true; }
		public virtual bool DesignMode { get { return false; } }
		public virtual DefaultableBoolean DrawAsActive(object ownerContext) { return DefaultableBoolean.Default; }
		public virtual bool EnsureValueIsInList(object ownerContext) { return false; }
		public virtual bool EnterEditModeOnClick(object ownerContext) { return true; }
		public virtual bool GetAutoEdit(object ownerContext) { return true; }
		public virtual bool GetBorderStyle(object ownerContext, out UIElementBorderStyle borderStyle) { borderStyle = UIElementBorderStyle.Default; return false; }
		public virtual Graphics GetCachedGraphics(object ownerContext) { return DrawUtility.GetCachedGraphics(this.GetControl(ownerContext)); }
		public virtual CharacterCasing GetCharacterCasing(object ownerContext) { return CharacterCasing.Normal; }
		public virtual Infragistics.Shared.ValueConstraint GetConstraints(object ownerContext) { return null; }
		public virtual ContextMenu GetContextMenu(object ownerContext) { return null; }
		public virtual Control GetControl(object ownerContext) { return null; }
		public virtual Type GetDataType(object ownerContext) { object v = this.GetValue(ownerContext); return v != null && !(v is DBNull) ? v.GetType() : typeof(object); }
		public virtual EmbeddableElementDisplayStyle GetDisplayStyle(object ownerContext) { return EmbeddableElementDisplayStyle.Standard; }
		public virtual Size GetDropDownListOffset(object ownerContext) { return Size.Empty; }
		public virtual EmbeddableEditorBase GetEditor(object ownerContext) { return null; }
		public virtual object GetEditorContext(object ownerContext) { return null; }
		public virtual EmbeddableUIElementBase GetEditorElement(object ownerContext) { return null; }
		public virtual object GetExternalContext(object ownerContext) { return ownerContext; }
		public virtual void GetFormatInfo(object ownerContext, ref string format, ref IFormatProvider provider) { }
		public virtual ImageList GetImageList(object ownerContext) { return null; }
		public virtual bool GetMaskInfo(object ownerContext, out string mask, out UltraWinMaskedEdit.MaskMode dataMode, out UltraWinMaskedEdit.MaskMode displayMode, out UltraWinMaskedEdit.MaskMode clipMode) { mask = null; dataMode = displayMode = clipMode = UltraWinMaskedEdit.MaskMode.Raw; return false; }
		public virtual bool GetMaxLength(object ownerContext, out int maxLength) { maxLength = 0; return false; }
		public virtual object GetMaxValue(object ownerContext) { return null; }
		public virtual object GetMinValue(object ownerContext) { return null; }
		public virtual bool GetNullText(object ownerContext, out string nullText) { nullText = null; return false; }
		public virtual bool GetPadChar(object ownerContext, out char padChar) { padChar = ' '; return false; }
		public virtual bool GetPadding(object ownerContext, out Size size) { size = Size.Empty; return false; }
		public virtual bool GetPromptChar(object ownerContext, out char promptChar) { promptChar = '_'; return false; }
		public virtual ShowInkButton GetShowInkButton(object ownerContext) { return ShowInkButton.Default; }
		public virtual bool GetSizeOfImages(object ownerContext, out Size sizeOfImages) { sizeOfImages = Size.Empty; return false; }
		public virtual ScrollBars GetTextBoxScrollBars(object ownerContext) { return ScrollBars.None; }
		public virtual IValueList GetValueList(object ownerContext) { return null; }
		public virtual bool IsEnabled(object ownerContext) { return true; }
		public virtual bool IsHotTrackingEnabled(object ownerContext) { return false; }
		public virtual bool IsKeyMapped(Keys keyData, EmbeddableUIElementBase element) { return false; }
		public virtual bool IsMultiLine(object ownerContext) { return false; }
		public virtual bool IsNullable(object ownerContext) { return true; }
		public virtual bool IsReadOnly(object ownerContext) { return false; }
		public virtual bool IsVertical(object ownerContext) { return false; }
		public virtual bool MustDisplayFromList(object ownerContext) { return false; }
		public virtual bool MustSelectFromList(object ownerContext) { return false; }
		protected internal virtual bool OnEditorBeforeEnterEditMode(EmbeddableEditorBase editor, EmbeddableUIElementBase embeddableElement) { return true; }
		public virtual void OnEditorDoubleClick(EmbeddableUIElementBase embeddableElem, EmbeddableClickEventArgs e) { }
		public virtual void OnEditorMouseDown(EmbeddableUIElementBase embeddableElem, EmbeddableMouseDownEventArgs e) { }
		public virtual void OnEnterEditor(EmbeddableEditorBase editor) { }
		public virtual void OnLeaveEditor(EmbeddableEditorBase editor) { }
		public virtual void ReleaseCachedGraphics(Graphics gr) { DrawUtility.ReleaseCachedGraphics(gr); }
		public virtual bool ResolveAppearance(object ownerContext, ref AppearanceData appearance, ref AppearancePropFlags requestedProps, EmbeddableEditorArea area, bool hotTracking, string customArea) { return false; }
		public virtual void SetEditorContext(object ownerContext, object editorContext) { }
		public virtual bool ShouldDrawFocus(object ownerContext) { return false; }
		public virtual void ShouldShowOverflowIndicator(object ownerContext, ref bool showOverflowIndicator, ref bool showToolTip, ref Image indicatorImage) { showOverflowIndicator = false; showToolTip = false; }
		public virtual bool UseDefaultEditorCursor(object ownerContext) { return true; }
		public virtual bool WrapText(object ownerContext) { return false; }
		public virtual bool GetPasswordChar(object ownerContext, out char passwordChar) { passwordChar = '\0'; return false; }
		public virtual int GetDropDownListAdditionalWidth(object ownerContext) { return 0; }
		public virtual ValueListsCollection GetValueListsCollection(object ownerContext) { return null; }
		public virtual bool GetButtonStyle(object ownerContext, out UIElementButtonStyle buttonStyle) { buttonStyle = UIElementButtonStyle.Default; return false; }
		public virtual void OnEditorGotFocus(EmbeddableEditorBase editor) { }
		public virtual void OnEditorLostFocus(EmbeddableEditorBase editor) { }
		public virtual void OnEditorMouseUp(EmbeddableUIElementBase embeddableElem, EmbeddableMouseEventArgs e) { }
		public virtual Color GetImageTransparentColor(object ownerContext) { return Color.Empty; }
		public virtual bool GetAutoSizeEditInfo(object ownerContext, out bool autoSizeEdit, out Size startSize, out Size maximumSize) { autoSizeEdit = false; startSize = maximumSize = Size.Empty; return false; }
		public virtual bool GetExtendedInfo(object ownerContext, ref object extendedInfo) { return false; }
		public virtual bool ShowHotkeyPrefix(object ownerContext) { return false; }
	}

	/// <summary>An editor that shows and edits a value inside a host element.</summary>
	public abstract partial class EmbeddableEditorBase : IDisposable
	{
		private EmbeddableEditorOwnerBase defaultOwner;
		private EmbeddableUIElementBase elementBeingEdited;
		private object editValue;
		private bool isInEditMode;
		private bool isDroppedDown;

		protected EmbeddableEditorBase() { }

		protected EmbeddableEditorBase(EmbeddableEditorOwnerBase defaultOwner) { this.defaultOwner = defaultOwner; }

		public EmbeddableEditorOwnerBase DefaultOwner { get { return this.defaultOwner; } }

		public event EventHandler ValueChanged;
		public event EventHandler SelectionChanged;
		public event KeyEventHandler KeyDown;
		public event KeyEventHandler KeyUp;
		public event KeyPressEventHandler KeyPress;
		public event CancelEventHandler BeforeEnterEditMode;
		public event EventHandler AfterEnterEditMode;
		public event BeforeExitEditModeEventHandler BeforeExitEditMode;
		public event EventHandler AfterExitEditMode;
		public event CancelEventHandler BeforeDropDown;
		public event EventHandler AfterDropDown;
		public event EventHandler AfterCloseUp;

		public bool IsInEditMode { get { return this.isInEditMode; } }

		public bool IsDroppedDown { get { return this.isDroppedDown; } }

		public EmbeddableUIElementBase ElementBeingEdited { get { return this.elementBeingEdited; } }

		public virtual bool SupportsDropDown { get { return false; } }

		public virtual bool CanFocus { get { return this.isInEditMode; } }

		public bool Focused { get { return this.isInEditMode; } }

		/// <summary>The value being edited; outside edit mode, Nothing.</summary>
		public virtual object Value
		{
			get { return this.editValue; }
			set
			{
				if (!object.Equals(this.editValue, value))
				{
					this.editValue = value;
					this.OnValueChanged();
				}
			}
		}

		/// <summary>The text being edited.</summary>
		public virtual string CurrentEditText
		{
			get
			{
				if (!this.isInEditMode)
					return null;
				return this.DataValueToText(this.editValue, this.elementBeingEdited.Owner, this.elementBeingEdited.OwnerContext);
			}
		}

		/// <summary>True when the text being edited makes a value of the owner's type.</summary>
		public virtual bool IsValid
		{
			get
			{
				if (!this.isInEditMode)
					return true;
				object value;
				return this.TryGetOwnerValue(this.CurrentEditText, out value);
			}
		}

		protected void OnValueChanged()
		{
			EventHandler handler = this.ValueChanged;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}

		protected void OnSelectionChanged()
		{
			EventHandler handler = this.SelectionChanged;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}

		protected void RaiseKeyDown(KeyEventArgs e) { KeyEventHandler h = this.KeyDown; if (h != null) h(this, e); }
		protected void RaiseKeyUp(KeyEventArgs e) { KeyEventHandler h = this.KeyUp; if (h != null) h(this, e); }
		protected void RaiseKeyPress(KeyPressEventArgs e) { KeyPressEventHandler h = this.KeyPress; if (h != null) h(this, e); }

		/// <summary>True when the editor can edit values of the type.</summary>
		public virtual bool CanEditType(Type type)
		{
			return true;
		}

		/// <summary>True when the editor can show values of the type.</summary>
		public virtual bool CanRenderType(Type type)
		{
			return this.CanEditType(type);
		}

		/// <summary>The type of the element GetEmbeddableElement returns.</summary>
		public virtual Type GetEmbeddableElementType()
		{
			return typeof(EmbeddableUIElementBase);
		}

		/// <summary>True when the editor compares its values as values (not as the texts shown).</summary>
		public virtual bool ComparesByValue(EmbeddableEditorOwnerBase owner, object ownerContext)
		{
			return owner == null || owner.GetValueList(ownerContext) == null;
		}

		/// <summary>The text the editor shows for the value: the value list's text when the owner has
		/// one, else the value formatted with the owner's format; the owner's null text for nothing.</summary>
		public virtual string DataValueToText(object valueToConvert, EmbeddableEditorOwnerBase owner, object ownerContext)
		{
			if (valueToConvert == null || valueToConvert is DBNull)
			{
				string nullText;
				if (owner != null && owner.GetNullText(ownerContext, out nullText))
					return nullText;
				return string.Empty;
			}
			IValueList valueList = owner != null ? owner.GetValueList(ownerContext) : null;
			if (valueList != null)
			{
				int index = -1;
				string text = valueList.GetText(valueToConvert, ref index);
				if (index >= 0)
					return text;
			}
			string format = null;
			IFormatProvider provider = null;
			if (owner != null)
				owner.GetFormatInfo(ownerContext, ref format, ref provider);
			IFormattable formattable = valueToConvert as IFormattable;
			if (formattable != null && !string.IsNullOrEmpty(format))
				return formattable.ToString(format, provider);
			return Convert.ToString(valueToConvert, provider ?? System.Globalization.CultureInfo.CurrentCulture);
		}

		/// <summary>The value as the other side wants it: a value list's data value for a shown text,
		/// else the value unchanged.</summary>
		public virtual object GetDataFilteredDestinationValue(object sourceVal, ConversionDirection direction, EmbeddableEditorOwnerBase owner, object ownerContext)
		{
			if (direction == ConversionDirection.EditorToOwner)
			{
				string text = sourceVal as string;
				if (text != null)
				{
					object value;
					if (this.TryGetOwnerValue(text, owner, ownerContext, out value))
						return value;
				}
			}
			return sourceVal;
		}

		private bool TryGetOwnerValue(string text, out object value)
		{
			EmbeddableEditorOwnerBase owner = this.elementBeingEdited != null ? this.elementBeingEdited.Owner : this.defaultOwner;
			object context = this.elementBeingEdited != null ? this.elementBeingEdited.OwnerContext : null;
			return this.TryGetOwnerValue(text, owner, context, out value);
		}

		private bool TryGetOwnerValue(string text, EmbeddableEditorOwnerBase owner, object ownerContext, out object value)
		{
			value = text;
			if (owner == null)
				return true;
			IValueList valueList = owner.GetValueList(ownerContext);
			if (valueList != null)
			{
				int index = -1;
				object listValue = valueList.GetValue(text, ref index);
				if (index >= 0)
				{
					value = listValue;
					return true;
				}
			}
			if (string.IsNullOrEmpty(text))
			{
				value = DBNull.Value;
				return owner.IsNullable(ownerContext);
			}
			Type type = owner.GetDataType(ownerContext);
			if (type == null || type == typeof(object) || type == typeof(string))
				return true;
			Type underlying = Nullable.GetUnderlyingType(type) ?? type;
			try
			{
				TypeConverter converter = TypeDescriptor.GetConverter(underlying);
				value = converter.ConvertFromString(text);
				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>The element that shows the editor inside parent, reusing previousElement when it is one.</summary>
		public virtual EmbeddableUIElementBase GetEmbeddableElement(UIElement parent, EmbeddableEditorOwnerBase owner, object ownerContext, bool includeEditElements, bool reserveSpaceForEditElements, bool drawOuterBorders, bool isToolTip, EmbeddableUIElementBase previousElement)
		{
			EmbeddableUIElementBase element = previousElement != null && previousElement.Editor == this ? previousElement : this.CreateEmbeddableElement(parent, owner, ownerContext);
			element.Parent = parent;
			element.Initialize(owner, this, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip);
			return element;
		}

		public EmbeddableUIElementBase GetEmbeddableElement(UIElement parent, EmbeddableEditorOwnerBase owner, object ownerContext, bool includeEditElements, bool reserveSpaceForEditElements, bool drawOuterBorders, EmbeddableUIElementBase previousElement)
		{
			return this.GetEmbeddableElement(parent, owner, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, false, previousElement);
		}

		protected virtual EmbeddableUIElementBase CreateEmbeddableElement(UIElement parent, EmbeddableEditorOwnerBase owner, object ownerContext)
		{
			return new EmbeddableUIElementBase(parent, owner, this, ownerContext);
		}

		/// <summary>Lets the editor put the value's own appearance (e.g. a value list item's) into appData.</summary>
		public virtual void ApplyValueAppearance(ref AppearanceData appData, ref AppearancePropFlags flags, object value, EmbeddableEditorOwnerBase owner, object ownerContext)
		{
			IValueList valueList = owner != null ? owner.GetValueList(ownerContext) : null;
			if (valueList == null)
				return;
			int index = -1;
			valueList.GetText(value, ref index);
			if (index >= 0)
				valueList.ResolveItemAppearance(index, ref appData, ref flags);
		}

		/// <summary>The size the value needs, at least minWidth wide.</summary>
		public virtual Size GetSize(EmbeddableEditorOwnerBase owner, object ownerContext, bool includeEditElements, bool reserveSpaceForEditElements, bool drawOuterBorders, int minWidth)
		{
			Size size = this.GetSize(owner, ownerContext, false, includeEditElements, drawOuterBorders, 0, 0);
			if (size.Width < minWidth)
				size.Width = minWidth;
			return size;
		}

		/// <summary>The size the value needs: its text measured in the control's font.</summary>
		public virtual Size GetSize(EmbeddableEditorOwnerBase owner, object ownerContext, bool valueOnly, bool includeEditElements, bool includeBorders, int maxWidth, int maxHeight)
		{
			string text = this.DataValueToText(owner != null ? owner.GetValue(ownerContext) : null, owner, ownerContext);
			Control control = owner != null ? owner.GetControl(ownerContext) : null;
			Font font = control != null ? control.Font : Control.DefaultFont;
			Size size = TextRenderer.MeasureText(text ?? string.Empty, font);
			if (includeBorders)
				size += new Size(4, 4);
			if (maxWidth > 0 && size.Width > maxWidth)
				size.Width = maxWidth;
			if (maxHeight > 0 && size.Height > maxHeight)
				size.Height = maxHeight;
			return size;
		}

		/// <summary>Starts editing the value the element shows.</summary>
		public virtual bool EnterEditMode(EmbeddableUIElementBase embeddableElement)
		{
			if (this.isInEditMode || embeddableElement == null)
				return false;
			CancelEventArgs args = new CancelEventArgs();
			CancelEventHandler before = this.BeforeEnterEditMode;
			if (before != null)
				before(this, args);
			if (args.Cancel)
				return false;
			if (embeddableElement.Owner != null && !embeddableElement.Owner.OnEditorBeforeEnterEditMode(this, embeddableElement))
				return false;
			this.elementBeingEdited = embeddableElement;
			this.editValue = embeddableElement.Owner != null ? embeddableElement.Owner.GetValue(embeddableElement.OwnerContext) : null;
			this.isInEditMode = true;
			if (embeddableElement.Owner != null)
				embeddableElement.Owner.OnEnterEditor(this);
			this.OnAfterEnterEditMode();
			return true;
		}

		/// <summary>Called once the editor is in edit mode; raises AfterEnterEditMode.</summary>
		protected virtual void OnAfterEnterEditMode()
		{
			EventHandler after = this.AfterEnterEditMode;
			if (after != null)
				after(this, EventArgs.Empty);
		}

		/// <summary>Called as the editor leaves edit mode, before it lets go of the element.</summary>
		protected virtual void OnBeforeExitEditMode(ref bool exitedEditorElement, bool saveChanges, bool undoChanges) { }

		/// <summary>Raises ValueChanged.</summary>
		protected void RaiseValueChangedEvent()
		{
			this.OnValueChanged();
		}

		/// <summary>Stops editing; False when a handler kept the editor in edit mode.</summary>
		public virtual bool ExitEditMode(bool forceExit, bool applyChanges)
		{
			if (!this.isInEditMode)
				return true;
			BeforeExitEditModeEventArgs args = new BeforeExitEditModeEventArgs(forceExit, applyChanges);
			BeforeExitEditModeEventHandler before = this.BeforeExitEditMode;
			if (before != null)
				before(this, args);
			if (args.Cancel && !forceExit)
				return false;
			this.CloseUp();
			bool exitedEditorElement = false;
			this.OnBeforeExitEditMode(ref exitedEditorElement, applyChanges, !applyChanges);
			EmbeddableUIElementBase element = this.elementBeingEdited;
			this.isInEditMode = false;
			this.elementBeingEdited = null;
			this.editValue = null;
			if (element != null && element.Owner != null)
				element.Owner.OnLeaveEditor(this);
			EventHandler after = this.AfterExitEditMode;
			if (after != null)
				after(this, EventArgs.Empty);
			return true;
		}

		public virtual bool Focus()
		{
			return this.isInEditMode;
		}

		public virtual void DropDown()
		{
			if (!this.SupportsDropDown || this.isDroppedDown || !this.isInEditMode)
				return;
			CancelEventArgs args = new CancelEventArgs();
			CancelEventHandler before = this.BeforeDropDown;
			if (before != null)
				before(this, args);
			if (args.Cancel)
				return;
			this.isDroppedDown = true;
			EventHandler after = this.AfterDropDown;
			if (after != null)
				after(this, EventArgs.Empty);
		}

		public virtual void CloseUp()
		{
			if (!this.isDroppedDown)
				return;
			this.isDroppedDown = false;
			EventHandler after = this.AfterCloseUp;
			if (after != null)
				after(this, EventArgs.Empty);
		}

		public virtual EmbeddableEditorBase Clone(EmbeddableEditorOwnerBase defaultOwner)
		{
			EmbeddableEditorBase copy = (EmbeddableEditorBase)this.MemberwiseClone();
			copy.defaultOwner = defaultOwner;
			copy.elementBeingEdited = null;
			copy.isInEditMode = false;
			copy.isDroppedDown = false;
			return copy;
		}

		public virtual void Dispose()
		{
			if (this.isInEditMode)
				this.ExitEditMode(true, false);
		}
	}

	/// <summary>Told when the text in an editor's text box changes.</summary>
	public partial interface IEmbeddableTextBoxListener
	{
		void OnTextChanged();
	}

	/// <summary>An editor that edits its value as text, in a text box laid over the element being edited.</summary>
	public partial class EditorWithText : EmbeddableEditorBase
	{
		private TextBox textBox;

		public EditorWithText() { }

		public EditorWithText(EmbeddableEditorOwnerBase defaultOwner) : base(defaultOwner) { }

		/// <summary>The text box edits happen in (made on first use).</summary>
		protected TextBox TextBox
		{
			get
			{
				if (this.textBox == null)
				{
					this.textBox = new TextBox();
					this.textBox.BorderStyle = BorderStyle.None;
					this.textBox.Visible = false;
					this.textBox.TextChanged += this.OnTextBoxTextChanged;
					this.textBox.KeyDown += delegate(object sender, KeyEventArgs e) { this.OnTextBoxKeyDown(e); };
					this.textBox.KeyUp += delegate(object sender, KeyEventArgs e) { this.RaiseKeyUp(e); };
					this.textBox.KeyPress += delegate(object sender, KeyPressEventArgs e) { this.RaiseKeyPress(e); };
				}
				return this.textBox;
			}
		}

		/// <summary>A key pressed in the text box; the editor's KeyDown tells the owner.</summary>
		protected virtual void OnTextBoxKeyDown(KeyEventArgs e)
		{
			this.RaiseKeyDown(e);
		}

		private void OnTextBoxTextChanged(object sender, EventArgs e)
		{
			if (!this.IsInEditMode)
				return;
			IEmbeddableTextBoxListener listener = this as IEmbeddableTextBoxListener;
			if (listener != null)
				listener.OnTextChanged();
			else
				this.RaiseValueChangedEvent();
		}

		/// <summary>The text in the text box while editing.</summary>
		protected object EditorValue
		{
			get { return this.IsInEditMode ? this.TextBox.Text : null; }
			set { this.TextBox.Text = value == null || value is DBNull ? string.Empty : value.ToString(); }
		}

		public override string CurrentEditText
		{
			get { return this.IsInEditMode ? this.TextBox.Text : null; }
		}

		/// <summary>The value the edited text stands for (through the owner's value list and data type).</summary>
		public override object Value
		{
			get
			{
				if (!this.IsInEditMode)
					return base.Value;
				EmbeddableUIElementBase element = this.ElementBeingEdited;
				return this.GetDataFilteredDestinationValue(this.TextBox.Text, ConversionDirection.EditorToOwner, element.Owner, element.OwnerContext);
			}
			set
			{
				base.Value = value;
				if (this.IsInEditMode)
				{
					EmbeddableUIElementBase element = this.ElementBeingEdited;
					this.EditorValue = this.DataValueToText(value, element.Owner, element.OwnerContext);
				}
			}
		}

		public override bool CanFocus { get { return this.IsInEditMode && this.TextBox.CanFocus; } }

		public override bool Focus()
		{
			return this.IsInEditMode && this.TextBox.Focus();
		}

		protected override void OnAfterEnterEditMode()
		{
			EmbeddableUIElementBase element = this.ElementBeingEdited;
			this.EditorValue = this.DataValueToText(base.Value, element.Owner, element.OwnerContext);
			this.DisplayTextBox();
			base.OnAfterEnterEditMode();
		}

		protected override void OnBeforeExitEditMode(ref bool exitedEditorElement, bool saveChanges, bool undoChanges)
		{
			if (this.textBox != null)
			{
				this.textBox.Visible = false;
				this.textBox.Parent = null;
			}
			exitedEditorElement = true;
		}

		/// <summary>Shows the text box over the element being edited, in the owner's control.</summary>
		protected virtual void DisplayTextBox()
		{
			EmbeddableUIElementBase element = this.ElementBeingEdited;
			Control control = element != null ? element.Control : null;
			if (control == null)
				return;
			TextBox box = this.TextBox;
			if (box.Parent != control)
				control.Controls.Add(box);
			int maxLength;
			box.MaxLength = element.Owner != null && element.Owner.GetMaxLength(element.OwnerContext, out maxLength) && maxLength > 0 ? maxLength : 32767;
			box.ReadOnly = element.Owner != null && element.Owner.IsReadOnly(element.OwnerContext);
			box.Font = control.Font;
			this.RepositionTextBox();
			box.Visible = true;
			box.BringToFront();
			box.Focus();
			box.SelectAll();
		}

		/// <summary>Lays the text box over the element's area inside its borders.</summary>
		protected virtual void RepositionTextBox()
		{
			EmbeddableUIElementBase element = this.ElementBeingEdited;
			if (element != null && this.textBox != null)
				this.textBox.Bounds = element.RectInsideBorders;
		}

		public virtual string SelectedText
		{
			get { return this.IsInEditMode ? this.TextBox.SelectedText : null; }
			set { if (this.IsInEditMode) this.TextBox.SelectedText = value; }
		}

		public virtual int SelectionStart
		{
			get { return this.IsInEditMode ? this.TextBox.SelectionStart : 0; }
			set { if (this.IsInEditMode) this.TextBox.SelectionStart = value; }
		}

		public virtual int SelectionLength
		{
			get { return this.IsInEditMode ? this.TextBox.SelectionLength : 0; }
			set { if (this.IsInEditMode) this.TextBox.SelectionLength = value; }
		}

		public void SelectAll()
		{
			if (this.IsInEditMode)
				this.TextBox.SelectAll();
		}

		public override EmbeddableEditorBase Clone(EmbeddableEditorOwnerBase defaultOwner)
		{
			EditorWithText copy = (EditorWithText)base.Clone(defaultOwner);
			copy.textBox = null;
			return copy;
		}

		public override void Dispose()
		{
			base.Dispose();
			if (this.textBox != null)
			{
				this.textBox.Dispose();
				this.textBox = null;
			}
		}
	}

	public enum ButtonDisplayStyle { Always = 0, OnMouseEnter, OnFocus, OnMouseEnterOrFocus, Never }

	/// <summary>A text editor with buttons at its sides; clicking one raises EditorButtonClick.</summary>
	public partial class EmbeddableEditorButtonBase : EditorWithText
	{
		private readonly ArrayList buttonsRight = new ArrayList();

		public EmbeddableEditorButtonBase() { }

		public EmbeddableEditorButtonBase(EmbeddableEditorOwnerBase defaultOwner) : base(defaultOwner) { }

		public event UltraWinEditors.EditorButtonEventHandler EditorButtonClick;

		public IList ButtonsRight { get { return this.buttonsRight; } }

		public ButtonDisplayStyle ButtonDisplayStyle { get; set; }

		protected void OnEditorButtonClick(UltraWinEditors.EditorButtonEventArgs e)
		{
			UltraWinEditors.EditorButtonEventHandler handler = this.EditorButtonClick;
			if (handler != null)
				handler(this, e);
		}
	}

	/// <summary>A text editor with a drop-down list (the owner's value list) and buttons. While edited it
	/// drops the list down under the element and owns it; the item chosen there becomes its value.</summary>
	public partial class EditorWithCombo : EmbeddableEditorButtonBase, IValueListOwner
	{
		private IValueList droppedDownList;

		public EditorWithCombo() { }

		public EditorWithCombo(EmbeddableEditorOwnerBase defaultOwner) : base(defaultOwner) { }

		public override bool SupportsDropDown { get { return true; } }

		public int SelectedIndex { get; set; }

		/// <summary>Drops the owner's value list down under the element being edited, showing the edited value's item.</summary>
		public override void DropDown()
		{
			EmbeddableUIElementBase element = this.ElementBeingEdited;
			IValueList list = element != null && element.Owner != null ? element.Owner.GetValueList(element.OwnerContext) : null;
			if (list == null || element.Control == null)
				return;
			base.DropDown();
			if (!this.IsDroppedDown)
				return;
			this.droppedDownList = list;
			list.Activate(this);
			int index = -1;
			list.GetText(this.Value, ref index);
			if (!list.DropDown(element.Control.RectangleToScreen(element.Rect), index, this.CurrentEditText))
			{
				this.droppedDownList = null;
				base.CloseUp();
			}
		}

		/// <summary>Closes the list up (the list tells the editor through OnCloseUp).</summary>
		public override void CloseUp()
		{
			IValueList list = this.droppedDownList;
			if (list != null && list.IsDroppedDown)
				list.CloseUp();
			else
				this.OnListClosedUp();
		}

		private void OnListClosedUp()
		{
			IValueList list = this.droppedDownList;
			this.droppedDownList = null;
			if (list != null && this.IsInEditMode && list.SelectedItemIndex >= 0)
			{
				this.SelectedIndex = list.SelectedItemIndex;
				this.Value = list.GetValue(list.SelectedItemIndex);
				this.OnSelectionChanged();
			}
			// After its list, the editing goes on in the editor's text box.
			if (list != null && this.IsInEditMode)
				this.Focus();
			base.CloseUp();
		}

		Control IValueListOwner.Control
		{
			get { return this.ElementBeingEdited != null ? this.ElementBeingEdited.Control : null; }
		}

		Control IValueListOwner.EditControl
		{
			get { return this.TextBox; }
		}

		void IValueListOwner.OnSelectedItemChanged() { }

		void IValueListOwner.OnCloseUp()
		{
			this.OnListClosedUp();
		}

		void IValueListOwner.OnSelectionChangeCommitted() { }

		/// <summary>Up and Down move the highlight in the open list and Enter takes it; other keys go on to the owner.</summary>
		protected override void OnTextBoxKeyDown(KeyEventArgs e)
		{
			IValueList list = this.droppedDownList;
			if (list != null && list.IsDroppedDown && (e.KeyData == Keys.Up || e.KeyData == Keys.Down || e.KeyData == Keys.Enter))
			{
				if (e.KeyData == Keys.Enter)
					this.CloseUp();
				else
					list.MoveNextItemPreviousItem(e.KeyData == Keys.Up);
				e.Handled = true;
			}
			else
				base.OnTextBoxKeyDown(e);
		}

		protected virtual void OnTextBoxMouseWheel(MouseEventArgs e) { }
	}

	/// <summary>A text editor that edits through an input mask.</summary>
	public partial class EditorWithMask : EditorWithText
	{
		private readonly UltraWinMaskedEdit.KeyActionMappings keyActionMappings = new UltraWinMaskedEdit.KeyActionMappings();

		public EditorWithMask() { }

		public EditorWithMask(EmbeddableEditorOwnerBase defaultOwner) : base(defaultOwner) { }

		public UltraWinMaskedEdit.KeyActionMappings KeyActionMappings { get { return this.keyActionMappings; } }

		/// <summary>The characters shown while editing (the text in the mask).</summary>
		public string DisplayChars
		{
			get { return this.IsInEditMode ? this.CurrentEditText : null; }
		}

		public event UltraWinMaskedEdit.InvalidCharEventHandler InvalidChar;
		public event UltraWinMaskedEdit.InvalidOperationEventHandler InvalidOperation;

		protected void OnInvalidChar(UltraWinMaskedEdit.InvalidCharEventArgs e) { UltraWinMaskedEdit.InvalidCharEventHandler h = this.InvalidChar; if (h != null) h(this, e); }
		protected void OnInvalidOperation(UltraWinMaskedEdit.InvalidOperationEventArgs e) { UltraWinMaskedEdit.InvalidOperationEventHandler h = this.InvalidOperation; if (h != null) h(this, e); }
	}

	/// <summary>An editor of dates with a drop-down calendar.</summary>
	public partial class DateTimeEditor : EditorWithMask
	{
		public DateTimeEditor() { }

		public DateTimeEditor(EmbeddableEditorOwnerBase defaultOwner) : base(defaultOwner) { }

		public override bool SupportsDropDown { get { return true; } }

		public override bool CanEditType(Type type)
		{
			Type t = Nullable.GetUnderlyingType(type) ?? type;
			return t == typeof(DateTime) || t == typeof(object) || t == typeof(string);
		}
	}

	/// <summary>A check box editor.</summary>
	public partial class CheckEditor : EmbeddableEditorBase
	{
		public CheckEditor() { }

		public CheckEditor(EmbeddableEditorOwnerBase defaultOwner) : base(defaultOwner) { }

		public ContentAlignment CheckAlign { get; set; }

		public bool ThreeState { get; set; }

		public override bool CanEditType(Type type)
		{
			Type t = Nullable.GetUnderlyingType(type) ?? type;
			return t == typeof(bool) || t == typeof(CheckState) || t == typeof(DefaultableBoolean) || t == typeof(object) || t == typeof(string);
		}
	}

	/// <summary>A colour editor with a drop-down picker.</summary>
	public partial class ColorPickerEditor : EditorWithCombo
	{
		public ColorPickerEditor() { }

		public ColorPickerEditor(EmbeddableEditorOwnerBase defaultOwner) : base(defaultOwner) { }

		public override bool CanEditType(Type type)
		{
			return type == typeof(Color) || type == typeof(object) || type == typeof(string);
		}
	}

	/// <summary>Shows an image value; it does not edit.</summary>
	public partial class EmbeddableImageRenderer : EmbeddableEditorBase
	{
		private bool drawBorderShadow = true;

		public bool DrawBorderShadow { get { return this.drawBorderShadow; } set { this.drawBorderShadow = value; } }

		public EmbeddableImageRenderer() { }

		public EmbeddableImageRenderer(EmbeddableEditorOwnerBase defaultOwner) : base(defaultOwner) { }

		public override bool CanEditType(Type type)
		{
			return typeof(Image).IsAssignableFrom(type) || type == typeof(byte[]) || type == typeof(object);
		}

		public override bool EnterEditMode(EmbeddableUIElementBase embeddableElement)
		{
			return false;
		}
	}

	/// <summary>A value list shown by a combo editor.</summary>
	public partial class ValueListEditor : EditorWithCombo
	{
		public ValueListEditor() { }
	}

	/// <summary>Something that hands out the editor it uses.</summary>
	public partial interface IProvidesEmbeddableEditor
	{
		EmbeddableEditorBase Editor { get; }
	}

	/// <summary>The element an editor shows a value in.</summary>
	public partial class EmbeddableUIElementBase : UIElement
	{
		private EmbeddableEditorOwnerBase owner;
		private EmbeddableEditorBase editor;
		private object ownerContext;
		private bool includeEditElements;
		private bool reserveSpaceForEditElements;
		private bool drawOuterBorders;
		private bool isToolTip;

		public EmbeddableUIElementBase(UIElement parent, EmbeddableEditorOwnerBase owner, EmbeddableEditorBase editor, object ownerContext) : base(parent)
		{
			this.owner = owner;
			this.editor = editor;
			this.ownerContext = ownerContext;
		}

		public EmbeddableUIElementBase(UIElement parent, EmbeddableEditorOwnerBase owner, EmbeddableEditorBase editor, object ownerContext, bool includeEditElements, bool reserveSpaceForEditElements, bool drawOuterBorders, bool isToolTip)
			: this(parent, owner, editor, ownerContext)
		{
			this.includeEditElements = includeEditElements;
			this.reserveSpaceForEditElements = reserveSpaceForEditElements;
			this.drawOuterBorders = drawOuterBorders;
			this.isToolTip = isToolTip;
		}

		/// <summary>Points a reused element at the value it shows now.</summary>
		public virtual void Initialize(EmbeddableEditorOwnerBase owner, EmbeddableEditorBase editor, object ownerContext, bool includeEditElements, bool reserveSpaceForEditElements, bool drawOuterBorders, bool isToolTip)
		{
			this.owner = owner;
			this.editor = editor;
			this.ownerContext = ownerContext;
			this.includeEditElements = includeEditElements;
			this.reserveSpaceForEditElements = reserveSpaceForEditElements;
			this.drawOuterBorders = drawOuterBorders;
			this.isToolTip = isToolTip;
			this.DirtyChildElements(false);
		}

		public bool ReserveSpaceForEditElements { get { return this.reserveSpaceForEditElements; } }
		public bool DrawOuterBorders { get { return this.drawOuterBorders; } }
		public bool IsToolTip { get { return this.isToolTip; } }

		public EmbeddableEditorOwnerBase Owner { get { return this.owner; } }
		public EmbeddableEditorBase Editor { get { return this.editor; } }
		public object OwnerContext { get { return this.ownerContext; } }
		public bool IncludeEditElements { get { return this.includeEditElements; } }
		public bool IsInEditMode { get { return this.editor != null && this.editor.IsInEditMode && this.editor.ElementBeingEdited == this; } }

		/// <summary>True when the value's text fits in the element.</summary>
		public virtual bool IsDataFullyVisible
		{
			get
			{
				if (this.editor == null)
					return true;
				Size size = this.editor.GetSize(this.owner, this.ownerContext, true, false, false, 0, 0);
				Rectangle r = this.RectInsideBorders;
				return size.Width <= r.Width && size.Height <= r.Height;
			}
		}

		public bool HasAncestor(UIElement ancestor)
		{
			for (UIElement e = this.Parent; e != null; e = e.Parent)
			{
				if (e == ancestor)
					return true;
			}
			return false;
		}
	}

	public partial class EmbeddableMouseDownEventArgs : EventArgs
	{
		private readonly EmbeddableUIElementBase element;
		private readonly bool isButton;
		private readonly MouseEventArgs mouseArgs;

		public EmbeddableMouseDownEventArgs(EmbeddableUIElementBase element, bool isButton, MouseEventArgs mouseArgs)
		{
			this.element = element;
			this.isButton = isButton;
			this.mouseArgs = mouseArgs;
		}

		public EmbeddableUIElementBase Element { get { return this.element; } }
		public bool IsButton { get { return this.isButton; } }
		public MouseEventArgs MouseArgs { get { return this.mouseArgs; } }
		public bool EatMessage { get; set; }
		public bool NotifyParentElement { get; set; }
		public bool StayInEditMode { get; set; }
	}

	public partial class EmbeddableMouseEventArgs : EventArgs
	{
		private readonly EmbeddableUIElementBase element;
		private readonly bool isButton;
		private readonly MouseEventArgs mouseArgs;

		public EmbeddableMouseEventArgs(EmbeddableUIElementBase element, bool isButton, MouseEventArgs mouseArgs)
		{
			this.element = element;
			this.isButton = isButton;
			this.mouseArgs = mouseArgs;
		}

		public EmbeddableUIElementBase Element { get { return this.element; } }
		public bool IsButton { get { return this.isButton; } }
		public MouseEventArgs MouseArgs { get { return this.mouseArgs; } }
	}

	public partial class EmbeddableClickEventArgs : EventArgs
	{
		private readonly bool isButton;

		public EmbeddableClickEventArgs(bool isButton) { this.isButton = isButton; }

		public bool IsButton { get { return this.isButton; } }
	}

	public delegate void BeforeExitEditModeEventHandler(object sender, BeforeExitEditModeEventArgs e);

	public partial class BeforeExitEditModeEventArgs : CancelEventArgs
	{
		private readonly bool forceExit;
		private readonly bool applyChanges;

		public BeforeExitEditModeEventArgs(bool forceExit, bool applyChanges)
		{
			this.forceExit = forceExit;
			this.applyChanges = applyChanges;
		}

		public bool ForceExit { get { return this.forceExit; } }
		public bool ApplyChanges { get { return this.applyChanges; } }
	}

	/// <summary>Cached graphics to measure with, text measuring and alignment.</summary>
	public static partial class DrawUtility
	{
		[ThreadStatic]
		private static int cachingCount;

		public static void BeginGraphicsCaching() { cachingCount++; }

		/// <summary>The widths of the borders a style draws on the given sides.</summary>
		public static Padding CalculateBorderWidths(UIElementBorderStyle borderStyle, Border3DSide sides, UIElement element)
		{
			int width;
			switch (borderStyle)
			{
				case UIElementBorderStyle.None:
				case UIElementBorderStyle.Default:
					width = 0;
					break;
				case UIElementBorderStyle.Inset:
				case UIElementBorderStyle.Raised:
				case UIElementBorderStyle.Etched:
					width = 2;
					break;
				default:
					width = 1;
					break;
			}
			return new Padding((sides & Border3DSide.Left) != 0 ? width : 0, (sides & Border3DSide.Top) != 0 ? width : 0,
				(sides & Border3DSide.Right) != 0 ? width : 0, (sides & Border3DSide.Bottom) != 0 ? width : 0);
		}

		public static void EndGraphicsCaching() { if (cachingCount > 0) cachingCount--; }

		public static SizeF MeasureString(Graphics graphics, string text, Font font)
		{
			return graphics.MeasureString(text ?? string.Empty, font);
		}

		public static SizeF MeasureString(Graphics graphics, string text, Font font, int width)
		{
			return graphics.MeasureString(text ?? string.Empty, font, width);
		}

		public static SizeF MeasureString(Graphics graphics, string text, Font font, int width, StringFormat format)
		{
			return graphics.MeasureString(text ?? string.Empty, font, width, format);
		}

		public static SizeF MeasureString(Graphics graphics, string text, Font font, PointF origin, StringFormat format)
		{
			return graphics.MeasureString(text ?? string.Empty, font, origin, format);
		}

		/// <summary>Places rect horizontally inside workRect as the alignment says.</summary>
		public static void AdjustHAlign(HAlign hAlign, ref Rectangle rect, Rectangle workRect)
		{
			switch (hAlign)
			{
				case HAlign.Center: rect.X = workRect.X + (workRect.Width - rect.Width) / 2; break;
				case HAlign.Right: rect.X = workRect.Right - rect.Width; break;
				default: rect.X = workRect.X; break;
			}
		}

		/// <summary>Places rect vertically inside workRect as the alignment says.</summary>
		public static void AdjustVAlign(VAlign vAlign, ref Rectangle rect, Rectangle workRect)
		{
			switch (vAlign)
			{
				case VAlign.Middle: rect.Y = workRect.Y + (workRect.Height - rect.Height) / 2; break;
				case VAlign.Bottom: rect.Y = workRect.Bottom - rect.Height; break;
				default: rect.Y = workRect.Y; break;
			}
		}

		public static Graphics GetCachedGraphics(Control control)
		{
			if (control != null && control.IsHandleCreated)
				return control.CreateGraphics();
			return Graphics.FromImage(new Bitmap(1, 1));
		}

		public static void ReleaseCachedGraphics(Graphics g)
		{
			if (g != null)
				g.Dispose();
		}
	}
}
