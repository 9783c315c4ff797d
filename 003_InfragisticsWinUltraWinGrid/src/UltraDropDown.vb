#Region "Using directives"

Imports Infragistics.Shared
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports Infragistics.Win

#End Region

''' <summary>
''' Control for dropping a down
''' </summary>
<ToolboxBitmap(GetType(UltraDropDown)), LicenseProvider(GetType(UltraLicenseProvider)), _
 System.ComponentModel.DesignerAttribute("Infragistics.Win.UltraWinGrid.Design.UltraGridDesigner, Infragistics.Win.UltraWinGrid.v5.2.Design, Version=5.2.20052.1039, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb"), _
 System.ComponentModel.DefaultEvent("InitializeLayout"), UltraLicenseAttribute("UltraDropDown"), DefaultProperty("DisplayLayout")> Public Class UltraDropDown
    Inherits UltraDropDownBase
    Implements Infragistics.Shared.IUltraLicensedComponent

#Region "Initialize Layout Event"
    ''' <summary>
    ''' Event allowing customization of the UltraDropDown prior to
    ''' making it available to the user.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">
    ''' The attached any object may be used to initialize and customize the UltraDropDown.
    ''' The InitializeLayout event is fired on the first time the drop down is opened, 
    ''' setting the DisplayMember to a member of the DataSource (or CollectionSource), 
    ''' or when the DataSource is changed (and the DisplayMember and CollectionSource properties
    '''  are set to reference the new DataSource), but is not fired on subsequent drop downs or
    '''  on changed to the other properties.
    ''' </p>
    ''' </remarks>
    <LocalizedDescription("LD_UltraDropDown_E_InitializeLayout")> _
    Public Custom Event InitializeLayout As InitializeLayoutEventHandler
        AddHandler(ByVal value As InitializeLayoutEventHandler)
            ' Handlers are stored in the Events list. The RaiseEvent block is empty, so
            ' subscribers run only through the Fire and On methods.
            Me.Events.AddHandler(EVENT_INTIALIZELAYOUT, value)
        End AddHandler
        RemoveHandler(ByVal value As InitializeLayoutEventHandler)
            Me.Events.RemoveHandler(EVENT_INTIALIZELAYOUT, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
        End RaiseEvent
    End Event
#End Region

#Region "InitializeRow Event"
    ''' <summary>
    '''  Event allowing customization of the items being dropped down as 
    '''  they are being populated by the Combo, prior to
    '''  making it available to the user.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">The InitializeRow event is 
    ''' used to execute custom code required to customize an Combo based on each data row
    ''' in the data source. For example if you wanted the Combo to set its balance
    ''' data cell to Red when a record is locked lower than 0 (zero) you would use the
    ''' InitializeRow event to test the current transactions balance figure and then set
    ''' the cells appearance's BackColor to red if it is below zero. This event is called
    ''' immediately before the Combo is drawn on screen, therefore alterations made
    ''' to a Row desired to be placed in a new position are usually too late because
    ''' the Rows are already sorted.
    ''' </p>
    ''' </remarks>
    <LocalizedDescription("LD_UltraDropDown_E_InitializeRow")> _
    Public Custom Event InitializeRow As InitializeRowEventHandler
        AddHandler(ByVal value As InitializeRowEventHandler)
            ' Handlers are stored in the Events list under their own key. A RaiseEvent
            ' statement does nothing, and FireInitializeRow invokes them instead.
            Me.Events.AddHandler(EVENT_INTIALIZEROW, value)
        End AddHandler
        RemoveHandler(ByVal value As InitializeRowEventHandler)
            Me.Events.RemoveHandler(EVENT_INTIALIZEROW, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
        End RaiseEvent
    End Event
#End Region

#Region "AfterDropDown Event"

    ''' <summary>
    ''' Event is fired immediately after the DropDown is displayed.
    ''' </summary>
    <LocalizedDescription("LD_UltraDropDown_E_AfterDropDown")> _
    Public Custom Event AfterDropDown As DropDownEventHandler
        AddHandler(ByVal value As DropDownEventHandler)
            Me.Events.AddHandler(EVENT_AFTERDROPDOWN, value)
        End AddHandler
        RemoveHandler(ByVal value As DropDownEventHandler)
            Me.Events.RemoveHandler(EVENT_AFTERDROPDOWN, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As DropDownEventArgs)
        End RaiseEvent
    End Event
#End Region

#Region "AfterCloseUp Event"
    ''' <summary>
    ''' Event is fired immediately after the DropDown is closed.
    ''' </summary>
    <LocalizedDescription("LD_UltraDropDown_E_AfterCloseUp")> _
    Public Custom Event AfterCloseUp As DropDownEventHandler
        AddHandler(ByVal value As DropDownEventHandler)
            Me.Events.AddHandler(EVENT_AFTERCLOSEUP, value)
        End AddHandler
        RemoveHandler(ByVal value As DropDownEventHandler)
            Me.Events.RemoveHandler(EVENT_AFTERCLOSEUP, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As DropDownEventArgs)
        End RaiseEvent
    End Event
#End Region

#Region "BeforeDropDown Event"
    ''' <summary>
    ''' Event is fired immediately before the DropDown is displayed. 
    ''' Setting the Cancel property causes the control not to display 
    ''' the DropDown.
    ''' </summary>
    <LocalizedDescription("LD_UltraDropDown_E_BeforeDropDown")> _
    Public Custom Event BeforeDropDown As System.ComponentModel.CancelEventHandler
        AddHandler(ByVal value As System.ComponentModel.CancelEventHandler)
            Me.Events.AddHandler(EVENT_BEFOREDROPDOWN, value)
        End AddHandler
        RemoveHandler(ByVal value As System.ComponentModel.CancelEventHandler)
            Me.Events.RemoveHandler(EVENT_BEFOREDROPDOWN, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        End RaiseEvent
    End Event
#End Region

#Region "RowSelected Event"
    ''' <summary>
    ''' Event is fired when a row is selected in the DropDown.
    ''' </summary>
    <LocalizedDescription("LD_UltraDropDown_E_RowSelected")> _
    Public Custom Event RowSelected As RowSelectedEventHandler
        AddHandler(ByVal value As RowSelectedEventHandler)
            Me.Events.AddHandler(EVENT_ROWSELECTED, value)
        End AddHandler
        RemoveHandler(ByVal value As RowSelectedEventHandler)
            Me.Events.RemoveHandler(EVENT_ROWSELECTED, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RowSelectedEventArgs)
        End RaiseEvent
    End Event
#End Region

#Region "Private Members"
    'private license
    Private licenseValue As UltraLicense = Nothing

    ' JDN 11/13/04 Added EventManager
    Private eventManagerValue As DropDownEventManager = Nothing

    'JM 03-31-06 BR08185
    Private bindingContextValue As System.Windows.Forms.BindingContext = Nothing
#End Region ' Private Members

    ' JDN 11/13/04 Added EventManager
#Region "Constructor"
    ''' <summary>
    ''' Creates an instance.
    ''' </summary>
Public Sub New()

        'validate the license
        Try

            ' TryCast leaves the license as Nothing when validation returns some other type.
            ' Only FileNotFoundException is caught; any other exception from validation leaves
            ' the constructor.
            Me.licenseValue = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraDropDown), Me), UltraLicense)
        Catch ex As System.IO.FileNotFoundException
            'for timebeing eat any licensing exceptions
        End Try


        If Not Me.DesignMode Then

            ' JJD 2/11/03 - UWG1956
            ' Turn off visibility until the window is both parented
            ' and we know the window's requested size. This will keep
            ' ValueList elements created at that time from messing
            ' with the parent window's size
            '
            Me.Visible = False

            ' Make the dropdown not selectable.
            '
            Me.SetStyle(ControlStyles.Selectable, False)
        End If

    End Sub
#End Region

#Region "Dispose"

''' <summary>
''' Releases the unmanaged resources used by the Component 
''' and optionally releases the managed resources.
''' </summary>
''' <param name="disposing">if true releases both managed and unmanaged resources; otherwise releases only unmanaged resource.</param>
Protected Overrides Sub Dispose(ByVal disposing As Boolean)

If disposing Then

If Not Me.licenseValue Is Nothing Then
	' The field is set to Nothing after disposing, so a second Dispose does not
	' dispose the license again.
	Me.licenseValue.Dispose()
	Me.licenseValue = Nothing
End If

End If
' The base is called whether or not disposing is True.
MyBase.Dispose(disposing)

End Sub
#End Region

#Region "About"
    ''' <summary>
    ''' Opens up a dialog displaying infragistics control information
    ''' </summary>
    <Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), EditorBrowsable(EditorBrowsableState.Never), _
     DesignOnly(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     ParenthesizePropertyName(True), LocalizedDescription("LD_UltraDropDown_P_About"), LocalizedCategory("LC_Design")> _
    Public ReadOnly Property About() As Object
        Get
            ' The property holds no value. It is hidden from serialization and is used only at
            ' design time through its editor.
            Return Nothing
        End Get
    End Property
#End Region

#Region "IUltraLicensedComponent Members"

    ''' <summary>
    ''' This is a private interface implementation, so it can be reached only through
    ''' IUltraLicensedComponent. It returns Nothing if validation failed or after Dispose.
    ''' </summary>
    Private ReadOnly Property License() As UltraLicense Implements IUltraLicensedComponent.License
        Get
            Return Me.licenseValue
        End Get
    End Property

#End Region

#Region "BindingContext"
    ''' <summary>
    ''' Property: BindingContext
    ''' </summary>
    Public Overrides Property BindingContext() As System.Windows.Forms.BindingContext
        Get
            'JM 03-31-06 BR08185 The UserControlBase object now has a BindingContext property of it's own, as does Control
            'so I am overriding it to behave properly for the drop down but continue to call the appropriate internal 
            'behavior when the binding context is required in the context of the default container control handling.
            Dim bc As System.Windows.Forms.BindingContext = Me.bindingContextValue
            ' A context cached by this control takes precedence over the base value.
            If bc Is Nothing Then

                bc = MyBase.BindingContext
                ' A private context is created only while inSet_ListManager is set and the
                ' base has none. It is then cached, so later reads return that same context.
                If bc Is Nothing AndAlso inSet_ListManager Then
                    Me.bindingContextValue = New System.Windows.Forms.BindingContext()
                    bc = Me.bindingContextValue
                End If

            End If
            Return bc
        End Get
        Set(ByVal Value As System.Windows.Forms.BindingContext)
            'JM 03-31-06 BR08185
            Me.bindingContextValue = Nothing
            MyBase.BindingContext = Value
        End Set
    End Property
#End Region

    ' JJD 5/13/02
    ' Override OnResize and set a grid dirty flag so that
    ' the primary branch elements will get sized correctly
    '
#Region "OnResize"
    ''' <summary>
    ''' Overridden. Raises the <b>Resize</b> event
    ''' </summary>
    ''' <param name="eventArgs"></param>
    Protected Overrides Sub OnResize(ByVal eventArgs As System.EventArgs)
        MyBase.OnResize(eventArgs)

        ' Before the control is created, the layout is not dirtied here. The first paint
        ' dirties the metrics instead.
        If MyBase.Created Then
            Me.DisplayLayout.DirtyGridElement()
            Me.DisplayLayout.ColScrollRegions.DirtyMetrics()
            Me.DisplayLayout.RowScrollRegions.DirtyAllVisibleRows()
        End If
    End Sub
#End Region

#Region "OnPaint"
''' <summary>
''' Paint event
''' </summary>
''' <param name="pe">Paint event args</param>
Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
' JJD 1/18/02 - UWG1010
' If this is the first time we are painted then what we really
' want is a resize. We just can't call OnResize in the
' constructor with the DrawFilter flag set because controls that are
' docked or anchored will assume the default height (eg. 24) on
' the initial window layout (as opposed to the runtime resize).
'
' To fix this problem we will reset the firstDraw flag to false
' and dirty the grid element at this point. This will cause the
' primary branch elements to get sized correctly.
'
If Me.FirstDraw Then

' The flag is reset before dirtying, so this block runs only on the first paint.
Me.ResetFirstDrawFlag()

' JJD 4/19/02 - 1.05 GRID design mode changes
Me.DisplayLayout.GetColScrollRegions(True).DirtyMetrics()
End If
MyBase.OnPaint(pe)

End Sub
#End Region

#Region "ControlUIElement"
''' <summary>
''' Returns ControlUIElement
''' </summary>
Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
Get
' With no display layout there is no element to return, and callers receive
' Nothing.
If Not Me.DisplayLayout Is Nothing Then
	Return Me.DisplayLayout.UIElement
End If
Return Nothing
End Get

End Property
#End Region

#Region "GetCurrentState"
    ''' <summary>
    ''' Returns the state to be used with the key mapping.
    ''' </summary>
    ''' <returns>The state to be used.</returns>
    ''' <remarks>
    ''' <p class="body">The state object is passed to the key mapping, 
    ''' which uses a combination of the state and the key to calculate the action to be performed.</p>
    ''' </remarks>
    Protected Friend Overrides Function GetCurrentState() As Long
        ' A single state of 0 is reported, so key mappings cannot tell different states apart.
        Return 0
    End Function
#End Region

#Region "GetKeyActionMappings"
    ''' <summary>
    ''' Returns the Grid display layout's key to action mapping collection
    ''' </summary>
    ''' <returns>A KeyActionMappingsBase.</returns>
    ''' <remarks>
    ''' <p class="body">When a key is pressed, the action associated with a combination of the key and the current state 
    ''' is performed. The action mappings for the current state are retrieved using the GetKeyActionMappings method.</p>
    ''' </remarks>        
    Protected Friend Overrides Function GetKeyActionMappings() As KeyActionMappingsBase
        ' No key mappings are supplied. Together with PerformKeyAction returning False, the
        ' dropdown handles no key actions itself.
        Return Nothing
    End Function
#End Region

#Region "InInitializeLayout"
    ''' <summary>
    ''' Indicates whether the <see cref="InitializeLayout"/> event is currently being processed
    ''' </summary>
    ''' <seealso cref="InitializeLayout"/>
    ''' <seealso cref="IsEventInProgress"/>
    Protected Friend Overrides ReadOnly Property InInitializeLayout() As Boolean
        Get
            ' This is True only while InitializeLayout subscribers are being invoked in
            ' FireInitializeLayout, not during the base call that comes before them.
            Return Me.EventManager.InProgress(DropDownEventIds.InitializeLayout)
        End Get
    End Property
#End Region

#Region "IsEventInProgress"
    ''' <summary>
    ''' Returns true if the specified event is currently being fired
    ''' </summary>
    ''' <param name="eventId">Event enumeration</param>
    ''' <returns>Returns true if the event is currently being fired</returns>
    Protected Friend Overrides Function IsEventInProgress(ByVal eventId As System.Enum) As Boolean

        Dim id As DropDownEventIds = CType(eventId, DropDownEventIds)

        Return Me.EventManager.InProgress(id)
    End Function
#End Region

#Region "OnBasePropChanged"
    ''' <summary>
    ''' This method is called when some property changed that requires some special code to be run
    ''' </summary>
    ''' <param name="propChange">PropChangeInfo reflecting the change</param>
    ''' <remarks>
    ''' <p class="body">Each layout contains a number of properties, but some properties requires special processing when changed. For instance,
    ''' we want to clear the size of each Appearance obj if that obj's FontName property has changed.</p>
    ''' </remarks>
    Protected Overrides Sub OnBasePropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)

        ' The Finally block passes every change to the base, including the early Exit Sub
        ' after a font change and any exception thrown by the layout calls.
        Try

            If propChange.Source Is Me.DisplayLayout Then

                ' A font change is handled first and ends the method, so the PropId switch
                ' below is never reached for it.
                If Not propChange.FindPropId(AppearancePropIds.FontData) Is Nothing Then
                    ' JJD 12/03/01 - UWG621
                    ' Call new ClearCachedCaptionHeight method
                    Me.DisplayLayout.ClearCachedCaptionHeight()
                    Me.DisplayLayout.OnBaseFontChanged()
                    Me.DisplayLayout.DirtyGridElement()
                    Exit Sub
                End If

                ' Prop ids not listed in this Select do nothing here and go only to the base
                ' handler.
                Select Case CType(propChange.PropId, PropertyIds)

                    Case PropertyIds.ColScrollRegions, PropertyIds.RowScrollRegions

                        ' Hiding a region, changing its scrollbar or removing it alters the
                        ' layout, so the grid element is regenerated. Any other region change
                        ' only needs a repaint.
                        If Not propChange.FindPropId(PropertyIds.Hidden) Is Nothing OrElse _
                            Not propChange.FindPropId(PropertyIds.Scrollbar) Is Nothing OrElse _
                            Not propChange.FindPropId(PropertyIds.Remove) Is Nothing Then
                            Me.DisplayLayout.DirtyGridElement()
                        Else
                            Me.Invalidate()
                        End If

                    Case PropertyIds.RowConnectorStyle, PropertyIds.AlphaBlendEnabled, PropertyIds.RowConnectorColor

                        ' Metrics are dirtied by default. Only a change that includes
                        ' ForeColor falls back to a plain repaint.
                        Dim dirtyMetrics As Boolean = True

                        ' JJD 2/07/02 - UWG950
                        ' A forecolor change doesn't require dirtying the metrics
                        If Not propChange.FindPropId(AppearancePropIds.ForeColor) Is Nothing Then
                            dirtyMetrics = False
                        End If

                        ' JJD 1/02/01
                        ' Redraw the entire control via dirtying it's clip
                        ' region instead of the client area. This will guarantee
                        ' that the entire control gets completely repainted.
                        If dirtyMetrics Then
                            Me.DisplayLayout.DirtyGridElement(False)
                        Else
                            Me.Invalidate()
                        End If

                    Case PropertyIds.Appearance, PropertyIds.CaptionAppearance

                        Dim dirtyMetrics As Boolean = True

                        ' JJD 10/01/01
                        ' No need to set the cached captionHeights dirty if a Trigger is set
                        ' in other words if the prop change is coming from a linked appearance
                        If propChange.Trigger Is Nothing Then
                            Me.DisplayLayout.ClearCachedCaptionHeight()
                            Me.DisplayLayout.OnBaseFontChanged()
                        End If

                        ' JJD 2/07/02 - UWG950
                        ' A forecolor change doesn't require dirtying the metrics
                        If Not propChange.FindPropId(AppearancePropIds.ForeColor) Is Nothing Then
                            dirtyMetrics = False
                        End If

                        If dirtyMetrics Then
                            ' JJD 1/02/01
                            ' Redraw the entire control via dirtying it's clip
                            ' region instead of the client area. This will guarantee
                            ' that the entire control gets completely repainted.
                            Me.DisplayLayout.DirtyGridElement(False)
                        Else
                            Me.Invalidate()
                        End If

                    ' Neither of these changes needs work here. The base handler in Finally
                    ' still receives it.
                    Case PropertyIds.RowScrollRegion, PropertyIds.RowPreviewAppearance


                    Case PropertyIds.Scrollbars


                        ' A scrollbar setting change dirties only the child elements of the
                        ' layout element, not the whole grid element.
                        Me.DisplayLayout.UIElement.DirtyChildElements()


                    Case PropertyIds.BorderStyle

                        Me.DisplayLayout.DirtyGridElement()

                    Case PropertyIds.Caption

                        Me.DisplayLayout.DirtyGridElement()

                End Select

            End If

        Finally
            MyBase.OnBasePropChanged(propChange)
        End Try

    End Sub
#End Region

#Region "PerformKeyAction"
''' <summary>
''' Overridable keyboard handling method.
''' </summary>
''' <param name="actionCode">Typically an action enum constant that identifies the keyboard action to be performed.</param>
''' <param name="shiftKeyDown">Indicates whether the Shift key was down when the key was pressed.</param>
''' <param name="ctlKeyDown">Indicates whether the Ctrl key was down when the key was pressed.</param>
Protected Friend Overrides Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
        ' Every key action is reported as unhandled.
        Return False
End Function
#End Region

#Region "EventManager"
    ''' <summary>
    ''' Manager object used to track all the events associated with the control.
    ''' </summary>
    ''' <seealso cref="EventsManagerBase"/>
<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
Public ReadOnly Property EventManager() As DropDownEventManager
Get
' The manager is created on first use. Every guard in this class then shares the
' same in-progress counts.
If Me.eventManagerValue Is Nothing Then
	Me.eventManagerValue = New DropDownEventManager(Me)
End If

Return Me.eventManagerValue
End Get
End Property
#End Region

#Region "FireEvent"
''' <summary>
''' Fires the common event on this control.
''' </summary>
''' <param name="id">Event enumeration</param>
''' <param name="e">EventArgs instance</param>
Friend Sub FireEvent(ByVal id As DropDownEventIds, ByVal e As System.EventArgs)

'Check for re-entrancy on events fired
If Not Me.EventManager.CanFireEvent(id) Then
Return
End If

' An undefined id returns before the count is raised, so it can never leave the count
' unbalanced.
If Not System.Enum.IsDefined(GetType(DropDownEventIds), id) Then
Return
End If

' The increment is paired with the decrement in Finally, so the count stays balanced
' even if a handler throws.
Me.EventManager.IncrementInProgress(id)
Try

' Ids that are defined but not listed here still go through the increment and
' decrement, but no handler runs. InitializeLayout, InitializeRow and the mouse
' element ids are handled by their own methods.
Select Case id
	Case DropDownEventIds.BeforeDropDown
		' TryCast gives Nothing when the args are of another type, and the On
		' method then receives Nothing.
		Me.OnBeforeDropDown(TryCast(e, CancelableDropDownEventArgs))

	Case DropDownEventIds.AfterDropDown
		Me.OnAfterDropDown(TryCast(e, DropDownEventArgs))

	Case DropDownEventIds.AfterCloseUp
		Me.OnAfterCloseUp(TryCast(e, DropDownEventArgs))

	Case DropDownEventIds.RowSelected
		Me.OnRowSelected(TryCast(e, RowSelectedEventArgs))

	Case DropDownEventIds.FilterRow
		Me.OnFilterRow(TryCast(e, FilterRowEventArgs))

	Case DropDownEventIds.AfterSortChange
		Me.OnAfterSortChange(TryCast(e, BandEventArgs))

	Case DropDownEventIds.BeforeSortChange
		Me.OnBeforeSortChange(TryCast(e, BeforeSortChangeEventArgs))

	Case DropDownEventIds.AfterColPosChanged
		Me.OnAfterColPosChanged(TryCast(e, AfterColPosChangedEventArgs))

	Case DropDownEventIds.BeforeColPosChanged
		Me.OnBeforeColPosChanged(TryCast(e, BeforeColPosChangedEventArgs))

	Case DropDownEventIds.BeforeRowFilterDropDown
		Me.OnBeforeRowFilterDropDown(TryCast(e, BeforeRowFilterDropDownEventArgs))

	Case DropDownEventIds.BeforeRowFilterChanged
		Me.OnBeforeRowFilterChanged(TryCast(e, BeforeRowFilterChangedEventArgs))

	Case DropDownEventIds.AfterRowFilterChanged
		Me.OnAfterRowFilterChanged(TryCast(e, AfterRowFilterChangedEventArgs))


	Case DropDownEventIds.BeforeCustomRowFilterDialog
		Me.OnBeforeCustomRowFilterDialog(TryCast(e, BeforeCustomRowFilterDialogEventArgs))

	Case DropDownEventIds.BeforeRowFilterDropDownPopulate
		Me.OnBeforeRowFilterDropDownPopulate(TryCast(e, BeforeRowFilterDropDownPopulateEventArgs))

	Case DropDownEventIds.FilterCellValueChanged
		Me.OnFilterCellValueChanged(TryCast(e, FilterCellValueChangedEventArgs))

	Case DropDownEventIds.InitializeRowsCollection
		Me.OnInitializeRowsCollection(TryCast(e, InitializeRowsCollectionEventArgs))

End Select

Finally
Me.EventManager.DecrementInProgress(id)
End Try

End Sub

''' <summary>
''' Fires the common event on this control.
''' </summary>
''' <param name="id">Common event enumeration</param>
''' <param name="e">EventArgs instance</param>
''' <param name="checkInProgress">If true and if the event is already in the progress then the event will not be re-fired.</param>
''' <returns>True if the event was fired.</returns>
Friend Overrides Function FireCommonEvent(ByVal id As CommonEventIds, ByVal e As System.EventArgs, ByVal checkInProgress As Boolean) As Boolean

Dim eventId As DropDownEventIds

' Each common id is mapped to its dropdown counterpart. Common events without a
' counterpart here are not raised by this control.
Select Case id

Case CommonEventIds.AfterSortChange
	eventId = DropDownEventIds.AfterSortChange

Case CommonEventIds.BeforeSortChange
	eventId = DropDownEventIds.BeforeSortChange

Case CommonEventIds.FilterRow
	eventId = DropDownEventIds.FilterRow

Case CommonEventIds.BeforeColPosChanged
	eventId = DropDownEventIds.BeforeColPosChanged

Case CommonEventIds.AfterColPosChanged
	eventId = DropDownEventIds.AfterColPosChanged

Case CommonEventIds.BeforeRowFilterDropDown
	eventId = DropDownEventIds.BeforeRowFilterDropDown

Case CommonEventIds.AfterRowFilterChanged
	eventId = DropDownEventIds.AfterRowFilterChanged

Case CommonEventIds.BeforeRowFilterChanged
	eventId = DropDownEventIds.BeforeRowFilterChanged

Case CommonEventIds.BeforeCustomRowFilterDialog
	eventId = DropDownEventIds.BeforeCustomRowFilterDialog

Case CommonEventIds.BeforeRowFilterDropDownPopulate
	eventId = DropDownEventIds.BeforeRowFilterDropDownPopulate

Case CommonEventIds.FilterCellValueChanged
	eventId = DropDownEventIds.FilterCellValueChanged

Case CommonEventIds.InitializeRowsCollection
	eventId = DropDownEventIds.InitializeRowsCollection

Case Else
	' An unmapped id is reported as not fired.
	Return False
End Select

' With checkInProgress False, the in-progress check is skipped here, but FireEvent
' still applies its own re-entrancy guard.
If checkInProgress Then
If Me.EventManager.InProgress(eventId) Then
	Return False
End If
End If

Me.FireEvent(eventId, e)

' True means the event was passed to FireEvent. It does not mean a handler ran,
' because FireEvent may still decline it.
Return True

End Function
#End Region

#Region "Firing Events"

#Region "FireInitializeLayout"
''' <summary>
''' Fires the <see cref="InitializeLayout"/> event.
''' </summary>
''' <param name="e">A <see cref="InitializeLayoutEventArgs"/> containing the event data.</param>
''' <seealso cref="InitializeLayout"/>
''' <seealso cref="EventManager"/>
    ''' <seealso cref="EventsManagerBase.InProgress"/>
Protected Friend Overrides Sub FireInitializeLayout(ByVal e As InitializeLayoutEventArgs)

' The base is fired first, every time, whether or not anyone subscribes and whether or
' not the guard would allow it. InInitializeLayout is not yet True during that call.
MyBase.FireInitializeLayout(e)

' Without subscribers, the guard and the in-progress count are not touched.
If Not Me.Events(EVENT_INTIALIZELAYOUT) Is Nothing Then

If Not Me.EventManager.CanFireEvent(DropDownEventIds.InitializeLayout) Then
	Return
End If

Me.EventManager.IncrementInProgress(DropDownEventIds.InitializeLayout)
Try
	' Invoke runs every subscriber in turn. If one throws, the rest are skipped,
	' but the decrement in Finally still runs.
	CType(Me.Events(EVENT_INTIALIZELAYOUT), InitializeLayoutEventHandler).Invoke(Me, e)
Finally
	Me.EventManager.DecrementInProgress(DropDownEventIds.InitializeLayout)
End Try

End If

    End Sub
#End Region


#Region "FireAfterCloseUp"
    ''' <summary>
    ''' Fires the AfterCloseUp Event.
    ''' </summary>
    ''' <seealso cref="AfterCloseUp"/>
    ''' <seealso cref="EventManager"/>
    ''' <seealso cref="EventsManagerBase.InProgress"/>
    Protected Overrides Sub FireAfterCloseUp()

        ' SSP 3/28/02 UWG659
        ' Added events so we can get notified when the dropdown is open.
        '
        If Not Me.Events(EVENT_AFTERCLOSEUP) Is Nothing Then
            ' The args are created only when there is a subscriber. Owner may be Nothing, in
            ' which case the args carry Nothing as the control.
            Me.FireEvent(DropDownEventIds.AfterCloseUp, New DropDownEventArgs(If(Me.Owner IsNot Nothing, Me.Owner.Control, Nothing)))

        End If
    End Sub
#End Region

#Region "FireAfterDropDown"
    ''' <summary>
    ''' Fires the AfterDropDown Event.
    ''' </summary>
    ''' <seealso cref="AfterDropDown"/>
    ''' <seealso cref="EventManager"/>
    ''' <seealso cref="EventsManagerBase.InProgress"/>
    Protected Overrides Sub FireAfterDropDown()

        ' SSP 3/28/02 UWG659
        ' Added events so we can get notified when the dropdown is open.
        '
        If Not Me.Events(EVENT_AFTERDROPDOWN) Is Nothing Then
            ' As with AfterCloseUp, Owner may be Nothing, and the args are created only when
            ' there is a subscriber.
            Me.FireEvent(DropDownEventIds.AfterDropDown, New DropDownEventArgs(If(Me.Owner IsNot Nothing, Me.Owner.Control, Nothing)))

        End If
    End Sub
#End Region

#Region "FireBeforeDropDown"
    ''' <summary>
    ''' Fires the BeforeDropDown Event.
    ''' </summary>
    ''' <returns>True if the event was fired and the cancel flag was set to true.</returns>
    ''' <seealso cref="BeforeDropDown"/>
    ''' <seealso cref="EventManager"/>
    ''' <seealso cref="EventsManagerBase.InProgress"/>
    Protected Overrides Function FireBeforeDropDown() As Boolean

        ' SSP 3/28/02 UWG659
        ' Added events so we can get notified when the dropdown is open.
        '
        If Not Me.Events(EVENT_BEFOREDROPDOWN) Is Nothing Then
            ' Owner may be Nothing, in which case the args carry Nothing as the control.
            Dim e As New CancelableDropDownEventArgs(If(Me.Owner IsNot Nothing, Me.Owner.Control, Nothing))
            Me.FireEvent(DropDownEventIds.BeforeDropDown, e)
            ' If the re-entrancy guard blocks the event, Cancel keeps the value the args were
            ' created with.
            Return e.Cancel
        End If

        ' With no subscribers, the dropdown is never cancelled.
        Return False
    End Function
#End Region

#Region "FireRowSelected"
    ''' <summary>
    ''' Fires the RowSelected Event.
    ''' </summary>
    ''' <seealso cref="RowSelected"/>
    ''' <seealso cref="EventManager"/>
    ''' <seealso cref="EventsManagerBase.InProgress"/>
    Protected Overrides Sub FireRowSelected(ByVal e As RowSelectedEventArgs)
        ' SSP 3/28/02 UWG659
        ' Modified the RowSelected event to fire when the row is selected in the
        ' dropdown list instead of waiting for the dropdown to close.
        '
        If Not Me.Events(EVENT_ROWSELECTED) Is Nothing Then

            ' The event is raised through FireEvent, so it is subject to the same re-entrancy
            ' guard as the other events.
            Me.FireEvent(DropDownEventIds.RowSelected, e)

        End If
    End Sub
#End Region

#End Region ' Firing Events

#Region "OnXXX Methods"

#Region "OnAfterDropDown"

''' <summary>
''' Fires the AfterDropDown Event.
    ''' <seealso cref="AfterDropDown"/>
    ''' <seealso cref="EventManager"/>
''' <seealso cref="EventsManagerBase.InProgress"/>
''' </summary>
Protected Overridable Sub OnAfterDropDown(ByVal e As DropDownEventArgs)
        ' The handler list is read when the event is raised, so it is Nothing once every
        ' subscriber has been removed.
        Dim handler As DropDownEventHandler = CType(Me.Events(EVENT_AFTERDROPDOWN), DropDownEventHandler)
        If handler IsNot Nothing Then
            handler(Me, e)
        End If
    End Sub

#End Region

#Region "OnAfterCloseUp"
''' <summary>
''' Fires the AfterCloseUp Event.
    ''' <seealso cref="AfterCloseUp"/>
    ''' <seealso cref="EventManager"/>
''' <seealso cref="EventsManagerBase.InProgress"/>
''' </summary>
Protected Overridable Sub OnAfterCloseUp(ByVal e As DropDownEventArgs)
        Dim handler As DropDownEventHandler = CType(Me.Events(EVENT_AFTERCLOSEUP), DropDownEventHandler)
        If handler IsNot Nothing Then
            handler(Me, e)
        End If
    End Sub

#End Region

#Region "OnBeforeDropDown"
''' <summary>
''' Fires the BeforeDropDown Event.
    ''' <seealso cref="BeforeDropDown"/>
    ''' <seealso cref="EventManager"/>
''' <seealso cref="EventsManagerBase.InProgress"/>
''' </summary>
Protected Overridable Sub OnBeforeDropDown(ByVal e As CancelableDropDownEventArgs)
        ' BeforeDropDown is declared with CancelEventHandler, so the cancelable args are
        ' passed to it as a CancelEventArgs.
        Dim handler As CancelEventHandler = CType(Me.Events(EVENT_BEFOREDROPDOWN), CancelEventHandler)
        If handler IsNot Nothing Then
            handler(Me, e)
        End If
    End Sub
#End Region

#Region "OnRowSelected"
''' <summary>
''' Fires the RowSelected Event.
    ''' <seealso cref="RowSelected"/>
    ''' <seealso cref="EventManager"/>
''' <seealso cref="EventsManagerBase.InProgress"/>
''' </summary>
Protected Overridable Sub OnRowSelected(ByVal e As RowSelectedEventArgs)
        Dim handler As RowSelectedEventHandler = CType(Me.Events(EVENT_ROWSELECTED), RowSelectedEventHandler)
        If handler IsNot Nothing Then
            handler(Me, e)
        End If
    End Sub
#End Region

#Region "OnMouseEnterElement & OnMouseLeaveElement"

#Region "OnMouseEnterElement"
    ''' <summary>
    ''' Raises the <b>MouseEnterElement</b> event.
    ''' </summary>
    ''' <seealso cref="MouseEnterElement"/>
    ''' <seealso cref="OnMouseLeaveElement"/>
    ''' <seealso cref="EventManager"/>
    ''' <seealso cref="EventsManagerBase.InProgress"/>
    Protected Overrides Sub OnMouseEnterElement(ByVal e As Infragistics.Win.UIElementEventArgs)

        If Not Me.EventManager.CanFireEvent(DropDownEventIds.MouseEnterElement) Then
            Return
        End If

        ' The count is lowered once on each path: in the Catch before the rethrow, or after
        ' the base call returns normally.
        Me.EventManager.IncrementInProgress(DropDownEventIds.MouseEnterElement)
        Try
            MyBase.OnMouseEnterElement(e)

        Catch
            Me.EventManager.DecrementInProgress(DropDownEventIds.MouseEnterElement)
            ' A bare Throw rethrows the same exception with its stack trace kept.
            Throw
        End Try

        ' JDN 11/06/01 - we want other events that may be nexted fired

        Me.EventManager.DecrementInProgress(DropDownEventIds.MouseEnterElement)

    End Sub
#End Region ' OnMouseEnterElement

#Region "OnMouseLeaveElement"
    ''' <summary>
    ''' Raises the <b>MouseLeaveElement</b> event.
    ''' </summary>
    ''' <seealso cref="MouseLeaveElement"/>
    ''' <seealso cref="OnMouseEnterElement"/>
    ''' <seealso cref="EventManager"/>
    ''' <seealso cref="EventsManagerBase.InProgress"/>
    Protected Overrides Sub OnMouseLeaveElement(ByVal e As Infragistics.Win.UIElementEventArgs)

        If Not Me.EventManager.CanFireEvent(DropDownEventIds.MouseLeaveElement) Then
            Return
        End If

        ' The count is lowered once on each path: in the Catch before the rethrow, or after
        ' the base call returns normally.
        Me.EventManager.IncrementInProgress(DropDownEventIds.MouseLeaveElement)
        Try
            MyBase.OnMouseLeaveElement(e)

        Catch
            Me.EventManager.DecrementInProgress(DropDownEventIds.MouseLeaveElement)
            Throw
        End Try

        ' JDN 11/06/01 - we want other events that may be nexted fired

        Me.EventManager.DecrementInProgress(DropDownEventIds.MouseLeaveElement)

    End Sub
#End Region ' OnMouseLeaveElement

#End Region ' OnMouseEnterElement & OnMouseLeaveElement

#Region "InitializeRow"

#Region "FireInitializeRow"
    ''' <summary>
    ''' Fires the InitializeRow event.
    ''' </summary>
    ''' <seealso cref="InitializeRow"/>
    ''' <seealso cref="EventManager"/>
    ''' <seealso cref="EventsManagerBase.InProgress"/>
    Protected Friend Overrides Sub FireInitializeRow(ByVal e As InitializeRowEventArgs)

        ' The subscriber check comes before the guard, so without subscribers the in-progress
        ' count is never touched.
        If Not Me.Events(EVENT_INTIALIZEROW) Is Nothing Then


            If Not Me.EventManager.CanFireEvent(DropDownEventIds.InitializeRow) Then
                Return
            End If

            Me.EventManager.IncrementInProgress(DropDownEventIds.InitializeRow)
            Try
                CType(Me.Events(EVENT_INTIALIZEROW), InitializeRowEventHandler).Invoke(Me, e)
            Catch
                ' The decrement on the exception path matches the one after the Try, so the
                ' count is lowered exactly once either way.
                Me.EventManager.DecrementInProgress(DropDownEventIds.InitializeRow)
                Throw

            End Try
            Me.EventManager.DecrementInProgress(DropDownEventIds.InitializeRow)
        End If
    End Sub
#End Region ' FireInitializeRow

#End Region ' InitializeRow

#Region "OnActiveRowChange"
    ''' <summary>
    ''' This method is called when active row is about to change
    ''' </summary>
    ''' <param name="newActiveRow">New active row</param>
    ''' <param name="scrollIntoView"></param>
    ''' <returns></returns>
    Protected Friend Overrides Function OnActiveRowChange(ByVal newActiveRow As UltraGridRow, ByVal scrollIntoView As Boolean) As Boolean

        ' SSP 3/20/03
        ' Added InvalidateItemAllRegions to the rows so dirty metrics applies to the rows.
        ' In the previous versions, the display layout's DirtyGridElement used to dirty the
        ' metrics of the row scroll region and that behavior has been moved to the rows'
        ' InvalidateItemAllRegions.
        ' The prop change notifications that may require the layout elements to be 
        ' regenerated start at the rows. So we don't need to directly call the layout
        ' element to dirty the metrics from here. We can let the prop change
        ' notifications take care of that.
        '
        Dim rowToBeDirtied As UltraGridRow = Me.currentActiveRow
        ' The previous active row is invalidated before the field changes, so both the old row
        ' and the new row get redrawn.
        If Not rowToBeDirtied Is Nothing Then
            rowToBeDirtied.InvalidateItemAllRegions()
        End If
        ' The change is always accepted. This method never returns False.
        currentActiveRow = newActiveRow
        newActiveRow = Me.currentActiveRow
        If Not newActiveRow Is Nothing Then
            newActiveRow.InvalidateItemAllRegions()
        End If
        Return True
    End Function
#End Region

#Region "OnActiveRowCleared"

    ''' <summary>
    '''  this method is called when active row is about to cleared
    ''' </summary>
    ''' <param name="update"></param>
    ''' <returns></returns>
Protected Friend Overrides Function OnActiveRowCleared(ByVal update As Boolean) As Boolean
        ' The old active row is invalidated before the field is cleared, so its active look is
        ' redrawn away.
        If Not currentActiveRow Is Nothing Then

            ' SSP 3/20/03 2003 Vol 1
            ' Added InvalidateItemAllRegions to the rows so dirty metrics applies to the rows.
            ' In the previous versions, the display layout's DirtyGridElement used to dirty the
            ' metrics of the row scroll region and that behavior has been moved to the rows'
            ' InvalidateItemAllRegions.
            ' The prop change notifications that may require the layout elements to be 
            ' regenerated start at the rows. So we don't need to directly call the layout
            ' element to dirty the metrics from here. We can let the prop change
            ' notifications take care of that.
            '
            Me.currentActiveRow.InvalidateItemAllRegions()
        End If
        currentActiveRow = Nothing
        ' Clearing is always accepted, whatever the value of update.
        Return True
    End Function
#End Region

#End Region ' OnXXX Methods

#Region "EVENTS / EVENT HANDLERS"

#Region "Constant Event object that are used as Event Keys"
    ''' <summary>
    ''' These are Shared keys, one object per event for all instances. The Events list matches
    ''' keys by identity, so each event needs its own object.
    ''' </summary>
    Private Shared ReadOnly EVENT_INTIALIZELAYOUT As New Object()
    Private Shared ReadOnly EVENT_INTIALIZEROW As New Object()

    Private Shared ReadOnly EVENT_AFTERDROPDOWN As New Object()
    Private Shared ReadOnly EVENT_AFTERCLOSEUP As New Object()
    Private Shared ReadOnly EVENT_BEFOREDROPDOWN As New Object()
    Private Shared ReadOnly EVENT_ROWSELECTED As New Object()

#End Region


#End Region

End Class
