' A design-time dialog for editing one band's columns, plus a converter that limits which
' components a column's editor reference may point to. The dialog lists the collection's
' non-chaptered columns and shows the selected ones in a property grid. It adds columns, and
' removes unbound ones, directly on the ColumnsCollection. The constructor opens a designer
' transaction and turns off the grid's designer change notifications. OK commits the transaction,
' while Cancel or any other close cancels it. Both paths put the notification flag back to its
' earlier value, and Closing unhooks the property-change handler from every column.
Namespace Design


#Region "ColumnEditorControlReferenceConverter Class"

	''' <summary>
	''' Converts the column's editor reference or name property to the correct value.
	''' </summary> 
	Public Class ColumnEditorControlReferenceConverter
		Inherits System.ComponentModel.ComponentConverter

#Region "Code previously contained in Constructor"

		''' <summary>
		''' ComponentConverter, a reference converter, offers the sited components of this type as
		''' standard values and screens each one through IsValueAllowed.
		''' </summary>
		Public Sub New(ByVal type As System.Type)
			MyBase.New(type)
		End Sub
#End Region

#Region "Code previously contained in Methods Region"

		''' <summary>
		''' Nothing, the "none" entry, is allowed only when the context instance is a column. Any
		''' other candidate must implement IProvidesEmbeddableEditor with a non-null Editor that the
		''' column accepts through IsEditorAppropriate.
		''' </summary>
		Protected Overrides Function IsValueAllowed(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object) As Boolean
			Dim column As UltraGridColumn = Nothing

			If Not context Is Nothing Then
				column = TryCast(context.Instance, UltraGridColumn)
			End If

			If Not column Is Nothing Then
				If Nothing Is value Then
					Return True
				End If

				Dim provider As Infragistics.Win.IProvidesEmbeddableEditor = TryCast(value, Infragistics.Win.IProvidesEmbeddableEditor)

				If Not provider Is Nothing Then
					Dim editor As EmbeddableEditorBase = provider.Editor

					If Not editor Is Nothing Then
						Return column.IsEditorAppropriate(editor)
					End If
				End If
			End If

			' Rejects the value when there is no column context, the value provides no editor, or
			' its Editor is Nothing.
			Return False
		End Function

		''' <summary>
		''' False stops the property grid from expanding the referenced component's own properties
		''' under this entry.
		''' </summary>
		Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
			Return False
		End Function 'GetPropertiesSupported

#End Region

	End Class

#End Region

End Namespace

Partial Friend Class ColumnEditorDialog

#Region "Class Level Member Variables"

	'members
	Private columns As ColumnsCollection = Nothing
	''' <summary>
	''' Built once by SubObjectPropChangeEventHandler, so each AddHandler and RemoveHandler gets the
	''' same delegate instance.
	''' </summary>
	Private propChangeEventHandler As Infragistics.Shared.SubObjectPropChangeEventHandler = Nothing

	' Added transaction support so the cancel button will undo the changes.
	'
	Private transaction As System.ComponentModel.Design.DesignerTransaction = Nothing
	''' <summary>
	''' Taken from the grid's Site in BeginTransaction; it stays Nothing when the grid is not sited,
	''' and the matching steps are then skipped.
	''' </summary>
	Private componentService As System.ComponentModel.Design.IComponentChangeService = Nothing
	Private designerHostService As System.ComponentModel.Design.IDesignerHost = Nothing
	''' <summary>
	''' Holds the grid's notification flag from before the session, so only a grid whose
	''' notifications were on gets them switched back on.
	''' </summary>
	Private wasDesignerChangeNotificationsDisabled As Boolean = False

#End Region

#Region "Code previously contained in Constructor"

       ''' <summary>
       ''' Needs columns.Band.Layout.Grid to be reachable, since the property grid is initialized
       ''' from it before any column is listed.
       ''' </summary>
       Friend Sub New(ByVal columns As ColumnsCollection)
           MyBase.New()

           'This call is required by the Windows Form Designer.
           InitializeComponent()

           'Add any initialization after the InitializeComponent() call
           Me.OkButton.Text = Infragistics.Shared.SR.GetString("LDR_ColumnEditorDialog_OK")
           Me.menuItemReset.Text = Infragistics.Shared.SR.GetString("LDR_ColumnEditorDialog_Reset")
           Me.menuItemShowToolBar.Text = Infragistics.Shared.SR.GetString("LDR_ColumnEditorDialog_ShowToolBar")
           Me.menuItemShowDescription.Text = Infragistics.Shared.SR.GetString("LDR_ColumnEditorDialog_ShowDescription")

           Me.RemoveButton.Text = Infragistics.Shared.SR.GetString("LDR_ColumnEditorDialog_Remove")
           Me.CloseButton.Text = Infragistics.Shared.SR.GetString("LDR_ColumnEditorDialog_Cancel")
           Me.AddButton.Text = Infragistics.Shared.SR.GetString("LDR_ColumnEditorDialog_Add")
           Me.PropertyLabel.Text = Infragistics.Shared.SR.GetString("LDR_ColumnEditorDialog_Properties")
           Me.ColumnLabel.Text = Infragistics.Shared.SR.GetString("LDR_ColumnEditorDialog_Members")
           Me.Text = Infragistics.Shared.SR.GetString("LDR_ColumnEditorDialog_Title")


           Dim i As Integer


           'copy members
           Me.columns = columns

           Me.ColumnPropertyGrid.Initialize(Me.columns.Band.Layout.Grid)

           ' Nothing entries and chaptered columns are skipped, so they can never be selected,
           ' edited or removed here. Each listed column is hooked so Key and Hidden changes
           ' refresh the list.
           For i = 0 To Me.columns.Count - 1
               Dim column As UltraGridColumn

               column = Me.columns(i)

               If Not column Is Nothing AndAlso Not column.IsChaptered Then
                   Me.ColumnListBox.Add(column)
                   AddHandler column.SubObjectPropChanged, Me.SubObjectPropChangeEventHandler
               End If

           Next i


           ' Removes the title-bar buttons, which leaves OK and Cancel as the visible ways to
           ' close.
           Me.ControlBox = False

           ' Preselects the first listed column; an empty list leaves nothing selected.
           If ColumnListBox.Items.Count > 0 Then
               Me.ColumnListBox.SelectedIndex = 0
           End If

		' Added transaction support so the cancel button will undo the changes.
		'
		Me.BeginTransaction()
	End Sub

#End Region

#Region "Private Methods"

	Private Sub ColumnEditorDialog_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
		' At a client width of 14 the line would run from x=7 to x=7, so widths of 14 or less, and
		' a minimized form, draw nothing.
		If Me.WindowState = FormWindowState.Minimized OrElse Me.ClientSize.Width <= 14 Then
			Return
		End If

           Dim yLine As Integer = Me.ColumnPropertyGrid.Bounds.Bottom + 7
           Dim line1StartPoint As New Point(7, yLine)
           Dim line1EndPoint As New Point(Me.ClientSize.Width - 7, yLine)

           e.Graphics.DrawLine(System.Drawing.SystemPens.ControlDark, line1StartPoint, line1EndPoint)

           line1StartPoint.Y = line1StartPoint.Y + 1
           line1EndPoint.Y = line1EndPoint.Y + 1

           e.Graphics.DrawLine(System.Drawing.SystemPens.ControlLightLight, line1StartPoint, line1EndPoint)
       End Sub

       Private Sub RemoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
           While Me.ColumnListBox.SelectedItems.Count > 0

               ' Each pass takes the first selected item, because removing it from the list box
               ' also drops it from SelectedItems.
               Dim column As UltraGridColumn = TryCast(Me.ColumnListBox.SelectedItems(0), UltraGridColumn)

               ' Disallow the removing of bound columns.
               ' 
               If Not column.IsBound Then
                   ' The column is unhooked before it leaves the collection, so the dialog stops
                   ' reacting to a column it no longer shows.
                   RemoveHandler column.SubObjectPropChanged, Me.SubObjectPropChangeEventHandler

                   ' Remove the column from the collection
                   Me.columns.Remove(column)

                   ' Remove the column from the listbox
                   Me.ColumnListBox.Remove(column)
               End If
           End While
       End Sub

       Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
           Dim column As UltraGridColumn
           column = Me.columns.Add()

           ' If a column is currently selected in the list and the new column is
           ' added and selected, then the property browser still shows the old
           ' column's properties. Deselecting the previously selected column
           ' makes the property browser refresh correctly.
           Me.ColumnListBox.ClearSelected()

           ' Add returns the new item's index, and that index becomes the selection. This shows
           ' the new column in the property grid.
           Me.ColumnListBox.SelectedIndex = Me.ColumnListBox.Add(column)
           AddHandler column.SubObjectPropChanged, Me.SubObjectPropChangeEventHandler
       End Sub

       Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

           ' Committing here pairs with Closing, which skips the cancel when DialogResult is OK.
           Me.CommitTransaction()
       End Sub

       ''' <summary>
       ''' Both selection events run the same two steps, so the Remove state and the property grid
       ''' follow whichever one fires.
       ''' </summary>
       Private Sub ColumnListBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

		Me.VerifyRemoveEnabledState()
		Me.UpdatePropertyGridCollection()
       End Sub

       Private Sub ColumnListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

           Me.VerifyRemoveEnabledState()

           Me.UpdatePropertyGridCollection()
       End Sub

       ''' <summary>
       ''' Clearing SelectedObject first leaves the grid empty when nothing is selected. With
       ''' several columns selected, the grid receives them all as SelectedObjects and edits their
       ''' shared properties together.
       ''' </summary>
       Private Sub UpdatePropertyGridCollection()

           ' Assign the collection of selected items to the property grid's
           ' SelectedObjects.

           ' Set the objects to nothing in case nothing is selected
           Me.ColumnPropertyGrid.SelectedObject = Nothing

           ' If nothing is selected then do nothing
           If Me.ColumnListBox.SelectedItems.Count = 0 Then Return

           Dim al As New ArrayList

           Dim o As Object
           For Each o In Me.ColumnListBox.SelectedItems
               al.Add(o)
           Next o

           Me.ColumnPropertyGrid.SelectedObjects = al.ToArray()

       End Sub

       ''' <summary>
       ''' Remove is enabled only when something is selected and no selected column is bound. For
       ''' example, one unbound and one bound column give False, while two unbound columns give
       ''' True. Selected items that are not columns are not checked.
       ''' </summary>
       Private Sub VerifyRemoveEnabledState()
           ' Disallow the removing of bound columns.
           ' 
           Dim removeEnabled As Boolean = True
           If Me.ColumnListBox.SelectedItems.Count = 0 Then
               ' When SelectedItems is empty, SelectedItem is checked as a fallback.
               If Me.ColumnListBox.SelectedItem Is Nothing Then
                   removeEnabled = False
               Else
                   Dim column As UltraGridColumn = TryCast(Me.ColumnListBox.SelectedItem, UltraGridColumn)
                   If Nothing Is column Then
                       removeEnabled = False
                   Else
                       removeEnabled = Not column.IsBound
                   End If
               End If
           Else
               Dim col As Object
               For Each col In Me.ColumnListBox.SelectedItems
                   Dim column As UltraGridColumn = TryCast(col, UltraGridColumn)
                   If Not column Is Nothing AndAlso column.IsBound Then
                       removeEnabled = False
                       Exit For
                   End If
               Next col
           End If

           Me.RemoveButton.Enabled = removeEnabled
       End Sub 'VerifyRemoveEnabledState

       Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

           ' The Closing handler may also cancel afterwards; CancelTransaction clears the
           ' transaction, so the second call has nothing left to cancel.
           Me.CancelTransaction()
       End Sub

       Private Sub ColumnEditorDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

           ' Closing without OK or Cancel still ends the transaction and restores notifications.
           ' OK is left to OkButton_Click, which may run after this handler.
           If Me.DialogResult <> DialogResult.OK Then
               ' Any close other than OK, such as Cancel or Escape, cancels the transaction and
               ' restores notifications.
               Me.CancelTransaction()
           End If

           Dim column As UltraGridColumn
           Dim enumerator As ColumnEnumerator
           ' Walks the whole collection, including chaptered columns that were never hooked;
           ' RemoveHandler for a delegate that was never added does nothing.
           enumerator = Me.columns.GetEnumerator
           Do While enumerator.MoveNext
               column = enumerator.Current
			RemoveHandler column.SubObjectPropChanged, Me.SubObjectPropChangeEventHandler
           Loop
       End Sub


	''' <summary>
	''' Created on first use and then reused, so RemoveHandler receives the same delegate that
	''' AddHandler registered.
	''' </summary>
	Private ReadOnly Property SubObjectPropChangeEventHandler() As Infragistics.Shared.SubObjectPropChangeEventHandler
		Get
			If Nothing Is Me.propChangeEventHandler Then
				Me.propChangeEventHandler = New Infragistics.Shared.SubObjectPropChangeEventHandler(AddressOf OnSubObjectPropChanged)
			End If

			Return Me.propChangeEventHandler
		End Get
	End Property

	Private Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)

		' Changes whose PropId is not a grid PropertyIds value are ignored.
		If Not TypeOf propChange.PropId Is PropertyIds Then
			Return
		End If

		Dim propertyId As PropertyIds = CType(propChange.PropId, PropertyIds)
		Select Case propertyId
			' Only Key and Hidden changes redraw the list box; other property changes leave it as
			' it is.
			Case PropertyIds.Key, PropertyIds.Hidden
				Me.ColumnListBox.Refresh()
		End Select

	End Sub

	Private Sub menuItemShowToolBar_Click(ByVal sender As Object, ByVal e As System.EventArgs)

		Me.menuItemShowToolBar.Checked = Not Me.menuItemShowToolBar.Checked
		Me.ColumnPropertyGrid.ToolbarVisible = Me.menuItemShowToolBar.Checked

	End Sub

	Private Sub menuItemShowDescription_Click(ByVal sender As Object, ByVal e As System.EventArgs)

		Me.menuItemShowDescription.Checked = Not Me.menuItemShowDescription.Checked
		Me.ColumnPropertyGrid.HelpVisible = Me.menuItemShowDescription.Checked
	End Sub

	Private Sub PropertyGridContextMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs)

		' Reset is enabled only when the selected property can be reset on every selected column.
		Me.menuItemReset.Enabled = Me.CanResetSelectedItems(Me.ColumnPropertyGrid)
	End Sub

	Private Function CanResetSelectedItems(ByVal propGrid As PropertyGrid) As Boolean

		If Nothing Is propGrid Then
			Return False
		End If

		' There is nothing to reset when the grid has no selected objects or no selected grid
		' item.
		If Nothing Is propGrid.SelectedObjects OrElse propGrid.SelectedObjects.Length = 0 OrElse Nothing Is propGrid.SelectedGridItem Then
			Return False
		End If

		For Each obj As Object In propGrid.SelectedObjects
			Try
				Dim gridItem As GridItem = propGrid.SelectedGridItem

				' One object that cannot reset the property disables Reset for the whole
				' selection.
				If Not gridItem.PropertyDescriptor.CanResetValue(obj) Then
					Return False
				End If
			Catch ex As System.InvalidCastException
				Return False
			Catch
			End Try
		Next

		Return True
	End Function

	Private Sub menuItemReset_Click(ByVal sender As Object, ByVal e As EventArgs)

		Me.ColumnPropertyGrid.ResetSelectedProperty()
	End Sub

#Region "TransactionSupport"
	' Added transaction support so the cancel button will undo the changes.
	'
	Private Sub BeginTransaction()
		' The transaction is created before the grid is reported as changing and changed. That way
		' the whole grid is recorded as modified inside the transaction, and cancelling can undo
		' the dialog's edits.
		Dim grid As UltraGridBase = Me.columns.Band.Layout.Grid

		If Not grid Is Nothing Then
			Dim site As System.IServiceProvider = grid.Site
			If Not site Is Nothing Then
				Me.componentService = TryCast(site.GetService(GetType(System.ComponentModel.Design.IComponentChangeService)), System.ComponentModel.Design.IComponentChangeService)
				Me.designerHostService = TryCast(site.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost)
			End If

			If Not Me.designerHostService Is Nothing Then
				' Begin an undoable transaction.
				'
				Me.transaction = Me.designerHostService.CreateTransaction(Infragistics.Shared.SR.GetString("DesignerTransactionName"))
			End If
			If Not Me.componentService Is Nothing Then
				' Passing Nothing as the member marks the grid as a whole, rather than one
				' property, as changed.
				Me.componentService.OnComponentChanging(grid, Nothing)
				Me.componentService.OnComponentChanged(grid, Nothing, Nothing, Nothing)
			End If

			' Disable the change notifications for the grid.
			'
			Me.wasDesignerChangeNotificationsDisabled = grid.DesignerChangeNotificationsDisabled
			' Notifications stay off until Commit or Cancel restores the saved flag.
			grid.DesignerChangeNotificationsDisabled = True
		End If
	End Sub

	Private Sub CommitTransaction()
		Dim grid As UltraGridBase = Me.columns.Band.Layout.Grid

		' Restore the change notifications. Do this before commiting/cancelling the 
		' transaction.
		'
		If Not Me.wasDesignerChangeNotificationsDisabled AndAlso Not grid Is Nothing Then
			' Restores notifications before the commit, and only if they were on before the
			' session began.
			grid.DesignerChangeNotificationsDisabled = False
		End If

		If Not Me.transaction Is Nothing Then
			Me.transaction.Commit()
		End If

		' Clearing the field makes any later commit or cancel a no-op.
		Me.transaction = Nothing
	End Sub

	''' <summary>
	''' Finally clears the transaction even if Cancel throws. This matters because Cancel runs from
	''' both the button and Closing, and a second call must not cancel again.
	''' </summary>
	Private Sub CancelTransaction()
		Try
			Dim grid As UltraGridBase = Me.columns.Band.Layout.Grid

			' Restore the change notifications. Do this before commiting/cancelling the 
			' transaction.
			'
			If Not Me.wasDesignerChangeNotificationsDisabled AndAlso Not grid Is Nothing Then
				' Notifications come back before the cancel, as in CommitTransaction, and only if
				' they were on before.
				grid.DesignerChangeNotificationsDisabled = False
			End If

			If Not Me.transaction Is Nothing Then
				Me.transaction.Cancel()
			End If
		Finally
			Me.transaction = Nothing
		End Try
	End Sub
#End Region

#End Region

   End Class
