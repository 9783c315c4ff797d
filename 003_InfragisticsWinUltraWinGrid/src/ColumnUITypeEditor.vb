' Two design-time editors for column properties. ColumnUITypeEditor asks the property grid's
' IWindowsFormsEditorService to show a modal ColumnEditorDialog over a ColumnsCollection. The
' dialog adds and removes columns on that same collection, so EditValue hands back the reference
' it was given. ColumnDataTypeUITypeEditor passes DataType editing to the base
' DataTypeUITypeEditor, but refuses bound columns.
#Region "ColumnUITypeEditor Class"

Public Class ColumnUITypeEditor
    Inherits System.Drawing.Design.UITypeEditor

#Region "Code previously contained in Methods Region"

Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        ' Modal style makes the property grid show an ellipsis button, and pressing it calls
        ' EditValue.
        Return System.Drawing.Design.UITypeEditorEditStyle.Modal
    End Function

#End Region

#Region "Code previously contained in Functions Region"

Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
' Without a context instance, a service provider or the editor service, nothing is shown and the
' value comes back unchanged.
If Not context Is Nothing AndAlso Not context.Instance Is Nothing Then
If Not provider Is Nothing Then
	Dim edSvc As System.Windows.Forms.Design.IWindowsFormsEditorService = Nothing
	edSvc = CType(provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)

	If Not edSvc Is Nothing Then
		If Not value Is Nothing AndAlso TypeOf value Is ColumnsCollection Then
			Try
				' Using disposes the dialog once ShowDialog returns; any exception from building
				' or showing it is caught, and the original value is still returned.
				Using dlg As New Infragistics.Win.UltraWinGrid.ColumnEditorDialog(TryCast(value, ColumnsCollection))
					edSvc.ShowDialog(dlg)
				End Using
			Catch

			End Try
		End If
	End If
End If
End If

' Returns the same collection reference on every path, so the property itself is never reassigned.
Return value
End Function

#End Region

End Class

#End Region

#Region "ColumnDataTypeUITypeEditor Class"

''' <summary>
''' UI type editor for the <see cref="UltraGridColumn.DataType"/> property.
''' </summary>
''' <seealso cref="UltraGridColumn.DataType"/>
Public Class ColumnDataTypeUITypeEditor
	Inherits Infragistics.Win.Design.DataTypeUITypeEditor

#Region "Code previously contained in Methods Region"

	Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
		' Instances that are not columns get their value back untouched.
		Dim column As Infragistics.Win.UltraWinGrid.UltraGridColumn = TryCast(context.Instance, Infragistics.Win.UltraWinGrid.UltraGridColumn)
		If Nothing Is column Then
			Return value
		End If

		If column.IsBound Then
			' A bound column throws NotSupportedException rather than opening the data type
			' picker.
			Throw New System.NotSupportedException(Infragistics.Shared.SR.GetString("LE_NotSupportedException_102"))
		End If

		Return MyBase.EditValue(context, provider, value)
	End Function

#End Region

End Class

#End Region
