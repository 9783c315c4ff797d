/*
 * Wraps another Infragistics editor owner and answers every override but one by calling the same
 * member on that owner with the same arguments, so an editor hosted through the wrapper behaves as
 * if the wrapped owner hosted it. The exception is the before-enter-edit-mode hook, which is
 * reached by reflection on the wrapped owner's runtime type and invoked. Key events flow the other
 * way: the constructor subscribes to the wrapped owner's KeyDown, KeyPress and KeyUp, and the
 * handlers re-raise each one from the wrapper. The only state is the wrapped owner, fixed at
 * construction, plus the cached reflection result.
 */
using Infragistics.Win;
using System;
using System.Windows.Forms;

public class EditorOwnerForwarder : EmbeddableEditorOwnerBase {
    /// <summary>
    /// Target of all delegation; set once in the constructor and not null-checked, so a null owner
    /// throws a NullReferenceException already at the first event subscription.
    /// </summary>
    private Infragistics.Win.EmbeddableEditorOwnerBase owner;
    /// <summary>
    /// Cache for the reflected hook method; it stays null until a lookup succeeds, so while the
    /// lookup keeps failing it is repeated on every call.
    /// </summary>
    private System.Reflection.MethodInfo beforeEnterEditModeMethod = null;

    /// <summary>
    /// Subscribing here puts delegates to this instance into the wrapped owner's event lists, which
    /// keeps the wrapper reachable as long as the owner is.
    /// </summary>
    public EditorOwnerForwarder(Infragistics.Win.EmbeddableEditorOwnerBase owner) {
        this.owner = owner;
        this.owner.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnOwnerKeyDown);
        this.owner.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnOwnerKeyPress);
        this.owner.KeyUp += new System.Windows.Forms.KeyEventHandler(this.OnOwnerKeyUp);
    }

    /// <summary>
    /// Reports the wrapped owner's design mode, so the wrapper never answers from its own state.
    /// </summary>
    public override bool DesignMode {
        get {
            return this.owner.DesignMode;
        }
    }

    public override bool EnterEditModeOnClick(object ownerContext) {
        return this.owner.EnterEditModeOnClick(ownerContext);
    }

    public override Control GetControl(object ownerContext) {
        return this.owner.GetControl(ownerContext);
    }

    public override Type GetDataType(object ownerContext) {
        return this.owner.GetDataType(ownerContext);
    }

    public override object GetValue(object ownerContext) {
        return this.owner.GetValue(ownerContext);
    }

    public override bool IsEnabled(object ownerContext) {
        return this.owner.IsEnabled(ownerContext);
    }

    public override bool IsNullable(object ownerContext) {
        return this.owner.IsNullable(ownerContext);
    }

    /// <summary>
    /// Both ref arguments are the caller's own variables, so whatever the wrapped owner writes into
    /// appearance and requestedProps lands directly with the caller; the wrapper adds nothing in
    /// between.
    /// </summary>
    public override bool ResolveAppearance(object ownerContext, ref AppearanceData appearance, ref AppearancePropFlags requestedProps, EmbeddableEditorArea area, bool hotTracking, string customArea) {
        return this.owner.ResolveAppearance(ownerContext, ref appearance, ref requestedProps, area, hotTracking, customArea);
    }

    public override bool ShouldDrawFocus(object ownerContext) {
        return this.owner.ShouldDrawFocus(ownerContext);
    }

    public override EmbeddableEditorBase GetEditor(object ownerContext) {
        return this.owner.GetEditor(ownerContext);
    }

    public override CharacterCasing GetCharacterCasing(object ownerContext) {
        return this.owner.GetCharacterCasing(ownerContext);
    }

    /// <summary>
    /// The out values and the bool result come straight from the wrapped owner; the other Get
    /// methods with out parameters pass through the same way.
    /// </summary>
    public override bool GetMaskInfo(object ownerContext, out string mask, out Infragistics.Win.UltraWinMaskedEdit.MaskMode dataMode, out Infragistics.Win.UltraWinMaskedEdit.MaskMode displayMode, out Infragistics.Win.UltraWinMaskedEdit.MaskMode clipMode) {
        return this.owner.GetMaskInfo(ownerContext, out mask, out dataMode, out displayMode, out clipMode);
    }

    public override bool GetMaxLength(object ownerContext, out int maxLength) {
        return this.owner.GetMaxLength(ownerContext, out maxLength);
    }

    public override object GetMaxValue(object ownerContext) {
        return this.owner.GetMaxValue(ownerContext);
    }

    public override object GetMinValue(object ownerContext) {
        return this.owner.GetMinValue(ownerContext);
    }

    public override bool GetNullText(object ownerContext, out string nullText) {
        return this.owner.GetNullText(ownerContext, out nullText);
    }

    public override bool GetPadChar(object ownerContext, out char padChar) {
        return this.owner.GetPadChar(ownerContext, out padChar);
    }

    public override bool GetPromptChar(object ownerContext, out char promptChar) {
        return this.owner.GetPromptChar(ownerContext, out promptChar);
    }

    public override bool GetPasswordChar(object ownerContext, out char passwordChar) {
        return this.owner.GetPasswordChar(ownerContext, out passwordChar);
    }

    public override IValueList GetValueList(object ownerContext) {
        return this.owner.GetValueList(ownerContext);
    }

    /// <summary>
    /// Unlike most members this receives a UI element instead of an owner context, and hands it on
    /// unchanged.
    /// </summary>
    public override bool IsKeyMapped(System.Windows.Forms.Keys keyData, EmbeddableUIElementBase element) {
        return this.owner.IsKeyMapped(keyData, element);
    }

    public override bool IsMultiLine(object ownerContext) {
        return this.owner.IsMultiLine(ownerContext);
    }

    public override bool IsVertical(object ownerContext) {
        return this.owner.IsVertical(ownerContext);
    }

    public override bool IsReadOnly(object ownerContext) {
        return this.owner.IsReadOnly(ownerContext);
    }

    public override bool MustSelectFromList(object ownerContext) {
        return this.owner.MustSelectFromList(ownerContext);
    }

    public override bool MustDisplayFromList(object ownerContext) {
        return this.owner.MustDisplayFromList(ownerContext);
    }

    public override bool EnsureValueIsInList(object ownerContext) {
        return this.owner.EnsureValueIsInList(ownerContext);
    }

    public override bool WrapText(object ownerContext) {
        return this.owner.WrapText(ownerContext);
    }

    public override System.Drawing.Size GetDropDownListOffset(object ownerContext) {
        return this.owner.GetDropDownListOffset(ownerContext);
    }

    public override int GetDropDownListAdditionalWidth(object ownerContext) {
        return this.owner.GetDropDownListAdditionalWidth(ownerContext);
    }

    public override object GetExternalContext(object ownerContext) {
        return this.owner.GetExternalContext(ownerContext);
    }

    public override System.Windows.Forms.ImageList GetImageList(object ownerContext) {
        return this.owner.GetImageList(ownerContext);
    }

    public override ValueListsCollection GetValueListsCollection(object ownerContext) {
        return this.owner.GetValueListsCollection(ownerContext);
    }

    public override bool GetSizeOfImages(object ownerContext, out System.Drawing.Size size) {
        return this.owner.GetSizeOfImages(ownerContext, out size);
    }

    public override bool GetBorderStyle(object ownerContext, out UIElementBorderStyle borderStyle) {
        return this.owner.GetBorderStyle(ownerContext, out borderStyle);
    }

    public override bool GetButtonStyle(object ownerContext, out UIElementButtonStyle buttonStyle) {
        return this.owner.GetButtonStyle(ownerContext, out buttonStyle);
    }

    public override EmbeddableElementDisplayStyle GetDisplayStyle(object ownerContext) {
        return this.owner.GetDisplayStyle(ownerContext);
    }

    public override bool IsHotTrackingEnabled(object ownerContext) {
        return this.owner.IsHotTrackingEnabled(ownerContext);
    }

    public override DefaultableBoolean DrawAsActive(object ownerContext) {
        return this.owner.DrawAsActive(ownerContext);
    }

    public override bool GetAutoEdit(object ownerContext) {
        return this.owner.GetAutoEdit(ownerContext);
    }

    public override bool GetPadding(object ownerContext, out System.Drawing.Size padding) {
        return this.owner.GetPadding(ownerContext, out padding);
    }

    /// <summary>
    /// These editor notifications are passed on with no action of the wrapper's own, so any
    /// reaction to entering, leaving, focus or mouse input happens only in the wrapped owner.
    /// </summary>
    public override void OnEnterEditor(EmbeddableEditorBase editor) {
        this.owner.OnEnterEditor(editor);
    }

    public override void OnLeaveEditor(EmbeddableEditorBase editor) {
        this.owner.OnLeaveEditor(editor);
    }

    public override void OnEditorGotFocus(EmbeddableEditorBase editor) {
        this.owner.OnEditorGotFocus(editor);
    }

    public override void OnEditorLostFocus(EmbeddableEditorBase editor) {
        this.owner.OnEditorLostFocus(editor);
    }

    public override void OnEditorMouseDown(EmbeddableUIElementBase element, EmbeddableMouseDownEventArgs e) {
        this.owner.OnEditorMouseDown(element, e);
    }

    public override void OnEditorMouseUp(EmbeddableUIElementBase element, Infragistics.Win.EmbeddableMouseEventArgs e) {
        this.owner.OnEditorMouseUp(element, e);
    }

    public override void OnEditorDoubleClick(EmbeddableUIElementBase element, EmbeddableClickEventArgs e) {
        this.owner.OnEditorDoubleClick(element, e);
    }

    /// <summary>
    /// Decides whether an editor may enter edit mode. A method named by a string-table entry is
    /// looked up on the wrapped owner's runtime type and called with the same editor and element.
    /// </summary>
    protected override bool OnEditorBeforeEnterEditMode(EmbeddableEditorBase editor, EmbeddableUIElementBase element) {
        // The lookup runs once per forwarder when it succeeds; a failed lookup leaves the cache
        // null and is tried again on the next call.
        if ((object) this.beforeEnterEditModeMethod == null) {
            // Instance, Public and NonPublic together let it find a non-public instance method on
            // the runtime type; GetMethod throws AmbiguousMatchException if several methods share
            // the name.
            this.beforeEnterEditModeMethod = ((object) this.owner).GetType().GetMethod(StringTable.Get("\u00154\u001F>3.5(\u0018?<5(?\u001F4.?(\u001F>3.\u00175>?"), System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic);
        }
        if ((object) this.beforeEnterEditModeMethod != null) {
            System.Reflection.MethodInfo method = this.beforeEnterEditModeMethod;
            Infragistics.Win.EmbeddableEditorOwnerBase target = this.owner;
            // The argument order, editor then element, must match the found method's parameters,
            // or Invoke throws.
            object[] arguments = new object[2];
            arguments[0] = editor;
            arguments[1] = element;
            // The returned object is unboxed to bool, so a method with another return type makes
            // the cast throw; exceptions raised inside the method arrive wrapped in
            // TargetInvocationException.
            return (bool) method.Invoke(target, arguments);
        }
        // When no method was found, edit mode is allowed by returning true.
        return true;
    }

    public override System.Drawing.Color GetImageTransparentColor(object ownerContext) {
        return this.owner.GetImageTransparentColor(ownerContext);
    }

    public override System.Windows.Forms.ContextMenu GetContextMenu(object ownerContext) {
        return this.owner.GetContextMenu(ownerContext);
    }

    public override bool GetAutoSizeEditInfo(object ownerContext, out bool autoSizeEdit, out System.Drawing.Size startSize, out System.Drawing.Size maximumSize) {
        return this.owner.GetAutoSizeEditInfo(ownerContext, out autoSizeEdit, out startSize, out maximumSize);
    }

    public override bool GetExtendedInfo(object ownerContext, ref object extendedInfo) {
        return this.owner.GetExtendedInfo(ownerContext, ref extendedInfo);
    }

    public override bool UseDefaultEditorCursor(object ownerContext) {
        return this.owner.UseDefaultEditorCursor(ownerContext);
    }

    public override System.Windows.Forms.ScrollBars GetTextBoxScrollBars(object ownerContext) {
        return this.owner.GetTextBoxScrollBars(ownerContext);
    }

    public override object GetEditorContext(object ownerContext) {
        return this.owner.GetEditorContext(ownerContext);
    }

    /// <summary>
    /// Stores the editor context on the wrapped owner, so a later GetEditorContext through the
    /// wrapper returns it from there.
    /// </summary>
    public override void SetEditorContext(object ownerContext, object editorContext) {
        this.owner.SetEditorContext(ownerContext, editorContext);
    }

    public override bool ShowHotkeyPrefix(object ownerContext) {
        return this.owner.ShowHotkeyPrefix(ownerContext);
    }

    public override EmbeddableUIElementBase GetEditorElement(object ownerContext) {
        return this.owner.GetEditorElement(ownerContext);
    }

    public override Infragistics.Win.ShowInkButton GetShowInkButton(object ownerContext) {
        return this.owner.GetShowInkButton(ownerContext);
    }

    public override void AccessibilityNotifyClients(object ownerContext, System.Windows.Forms.AccessibleEvents accEvent) {
        this.owner.AccessibilityNotifyClients(ownerContext, accEvent);
    }

    /// <summary>
    /// Re-raises the wrapped owner's key event from the wrapper with the same KeyEventArgs
    /// instance, so Handled or SuppressKeyPress set by the wrapper's listeners is visible on that
    /// shared object.
    /// </summary>
    private void OnOwnerKeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {
        base.RaiseKeyDown(e);
    }

    /// <summary>
    /// Same pass-through for character input; KeyChar and Handled live on the shared
    /// KeyPressEventArgs.
    /// </summary>
    private void OnOwnerKeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e) {
        base.RaiseKeyPress(e);
    }

    /// <summary>
    /// Same pass-through for key release, completing the down, press and up sequence seen on the
    /// wrapper.
    /// </summary>
    private void OnOwnerKeyUp(object sender, System.Windows.Forms.KeyEventArgs e) {
        base.RaiseKeyUp(e);
    }
}
