Imports Infragistics.Win
Imports Infragistics.Win.Layout

''' <summary>
''' Base for rows that hold no data. Cell values always read as Nothing, writes are ignored,
''' InitializeRow is never fired, and Update has nothing to save.
''' </summary>
Public Class UltraGridSpecialRowBase
       Inherits UltraGridRow

#Region "Constructor"

	Friend Sub New(ByVal parentCollection As RowsCollection)
		MyBase.New(parentCollection.Band, parentCollection)
	End Sub

#End Region 'Constructor

#Region "Overrides"

	''' <summary>
	''' Special rows have no backing data, so every column reads as Nothing unless a derived row
	''' overrides this.
	''' </summary>
	Public Overrides Function GetCellValue(ByVal column As UltraGridColumn) As Object
		Return Nothing
	End Function

	Friend Overrides Sub SetCellValue(ByVal column As UltraGridColumn, ByVal val As Object, ByVal suppressErrorMessagePrompt As Boolean)
		' NOOP
	End Sub

	Public Overrides ReadOnly Property AutoPreviewHeight() As Integer
		Get
			Return 0
		End Get
	End Property

       Public Overrides ReadOnly Property IsDataRow() As Boolean
           Get
               Return False
           End Get
       End Property

	Friend Overrides Sub FireInitializeRow()
		' NOOP - don't fire InitializeRow for special rows
	End Sub

	''' <summary>
	''' Overridden. Special rows have no data to update, so this always returns true.
	''' </summary>
	''' <returns>Always true.</returns>
       Public Overrides Function Update() As Boolean
           Return True
       End Function

       Friend Overrides ReadOnly Property IsSpecialRow() As Boolean
           Get
               Return True
           End Get
	End Property

       ''' <summary>
	''' Overridden - causes the parent row to be made active, rather than this row, which cannot be made active
	''' </summary>
       ''' <param name="oldPositions"></param>
	Friend Overrides Sub InternalPositionToRow(ByVal oldPositions As System.Collections.Stack)
           ' Positioning goes to the parent row instead. With no parent row, the call does
           ' nothing.
           Dim parentRow As UltraGridRow = Me.ParentRow
		If Not parentRow Is Nothing Then
               parentRow.InternalPositionToRow(oldPositions)
		End If
	End Sub

#End Region 'Overrides

#Region "Base class overrides"

	''' <summary>
	''' Special rows display no scroll tip text of their own; returns null (Nothing in
	''' Visual Basic) so that the control uses its default text for the tooltip.
	''' </summary>
	Friend Overrides ReadOnly Property RowScrollTip() As String
		Get
			Return Nothing
		End Get
       End Property

#End Region 'Base class overrides

End Class 'UltraGridSpecialRowBase
