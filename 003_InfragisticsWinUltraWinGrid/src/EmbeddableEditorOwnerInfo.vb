' Answers an embeddable editor's questions about a grid cell on behalf of one column. Almost every
' override first turns the opaque ownerContext into a row with
' GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext. It then answers from the column's
' settings for that row, and falls back to the base class when the column has nothing specific.
' The class declares no fields beyond the column handed to the base constructor, so its overrides
' can be called in any order. A context that maps to no row reads as disabled, read-only, not
' drawn active, and, for columns without an active formula, as having a Nothing value.
Option Strict On
Option Explicit On

Imports Infragistics.Shared

Friend Class EmbeddableEditorOwnerInfo
    Inherits GridCellEmbeddableEditorOwnerInfoBase


#Region "Constructor"

Friend Sub New(ByVal column As UltraGridColumn)
        MyBase.New(column)
    End Sub

#End Region   ' Constructor

#Region "Overrides"

#Region "GetEditor"

Public Overrides Function [GetEditor](ByVal ownerContext As Object) As EmbeddableEditorBase
' A context that is a cell element and has already used an editor gets that same editor back. Any
' other context, including one that is not a cell element at all, gets the editor the column
' resolves for the context's row.
Dim cell As CellUIElementBase = TryCast(ownerContext, CellUIElementBase)

If Not Nothing Is cell AndAlso Not Nothing Is cell.embeddableEditorLastUsed Then

Return cell.embeddableEditorLastUsed

End If

Return Me.column.GetEditor(GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext))
End Function

#End Region    ' GetEditor

#Region "GetDataType"

Public Overrides Function [GetDataType](ByVal ownerContext As Object) As System.Type
' Trusts the column's declared type unless it is Nothing or Object; in those cases the base is
' asked for something more specific. Example: a column typed Object whose base answer is String
' yields String. If the base answers Nothing, the column's Object is returned after all.
Dim resultType As System.Type = Me.column.DataType

If Nothing Is resultType OrElse GetType(Object) Is resultType Then
resultType = MyBase.GetDataType(ownerContext)

If Nothing Is resultType Then
	resultType = Me.Column.DataType
End If

End If

Return resultType
End Function

#End Region  ' GetDataType

#Region "GetValue"

Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
Dim row As UltraGridRow = GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)

' Formula columns take their text from the column. This check comes before the row test, so
' GetCellText receives the row even when it is Nothing.
If column.HasActiveFormula Then
Return column.GetCellText(row)
End If

' A context that does not resolve to a row has no value.
If row Is Nothing Then
Return Nothing
End If
Return row.GetCellValue(column)

End Function

#End Region  ' GetValue

#Region "IsEnabled"

''' <summary>
''' The base must allow editing first. After that, a context without a row is disabled, and
''' otherwise only a resolved activation of Disabled disables the cell; every other activation value
''' counts as enabled.
''' </summary>
Public Overrides Function [IsEnabled](ByVal ownerContext As Object) As Boolean
' When allocating embeddable editors only allow the edit control be created
' if the cell is enabled.
'
If Not MyBase.IsEnabled(ownerContext) Then
Return False
End If

Dim gridRow As UltraGridRow = GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)

If Nothing Is gridRow Then
Return False
End If

Return Activation.Disabled <> gridRow.GetCellActivationResolved(Me.Column)

End Function

#End Region  ' IsEnabled

#Region "IsNullable"

    Public Overrides Function IsNullable(ByVal ownerContext As Object) As Boolean
        ' Ignores the context, so nullability is the same for every row of the column.
        Return Me.Column.IsNullable
    End Function

#End Region  'IsNullable

#Region "IsReadOnly"

Public Overrides Function IsReadOnly(ByVal ownerContext As Object) As Boolean
Dim row As UltraGridRow = GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)

' A context with no row is read-only; otherwise the column decides for that particular row.
Return (Nothing Is row) OrElse (Not Me.Column.CanBeModified(row))

End Function

#End Region  ' IsReadOnly

#Region "GetCharacterCasing"

Public Overrides Function GetCharacterCasing(ByVal ownerContext As Object) As System.Windows.Forms.CharacterCasing
Return Me.Column.CharacterCasing
End Function

#End Region  ' GetCharacterCasing

#Region "GetMaxLength"

Public Overrides Function GetMaxLength(ByVal ownerContext As Object, ByRef maxLength As Integer) As Boolean
' A positive column MaxLength wins: for example, 40 sets maxLength to 40 and returns True. Zero or
' a negative value leaves both the decision and the ByRef output to the base.
Dim maxValue As Integer = Me.column.MaxLength

If maxValue > 0 Then
maxLength = maxValue
Return True
End If

Return MyBase.GetMaxLength(ownerContext, maxLength)
End Function

#End Region  ' GetMaxLength

#Region "GetMaxValue"

    Public Overrides Function GetMaxValue(ByVal ownerContext As Object) As Object
        ' The column's MaxValue is used only when ShouldSerializeMaxValue reports True; otherwise
        ' the base supplies the limit.
        If Me.Column.ShouldSerializeMaxValue() Then
            Return Me.Column.MaxValue
        End If

        Return MyBase.GetMaxValue(ownerContext)
    End Function

#End Region  ' GetMaxValue

#Region "GetMinValue"

    Public Overrides Function GetMinValue(ByVal ownerContext As Object) As Object
        ' Same rule as GetMaxValue, applied to MinValue through ShouldSerializeMinValue.
        If Me.Column.ShouldSerializeMinValue() Then
            Return Me.Column.MinValue
        End If

        Return MyBase.GetMinValue(ownerContext)
    End Function

#End Region  ' GetMinValue

#Region "GetValueList"

Public Overrides Function [GetValueList](ByVal ownerContext As Object) As IValueList
Dim row As UltraGridRow = GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)
' The column's list for this row takes priority, and the row passed may be Nothing. The base list
' is used only when the column returns Nothing.
Dim vl As IValueList = Me.column.GetValueList(row)

Return If(Nothing Is vl, MyBase.GetValueList(ownerContext), vl)
End Function

#End Region  ' GetValueList

#Region "MustSelectFromList"

Public Overrides Function [MustSelectFromList](ByVal ownerContext As Object) As Boolean
' True exactly when the column's resolved style for the context's row is DropDownList; any other
' style returns False.
Return ColumnStyle.DropDownList = Me.column.GetStyleResolved(GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext))
End Function

#End Region  ' MustSelectFromList

#Region "MustDisplayFromList"

Public Overrides Function [MustDisplayFromList](ByVal ownerContext As Object) As Boolean
' Always False, whatever the context.
Return False
End Function

#End Region  ' MustDisplayFromList

#Region "EnsureValueIsInList"

Public Overrides Function [EnsureValueIsInList](ByVal ownerContext As Object) As Boolean
If ColumnStyle.DropDownValidate = Me.column.GetStyleResolved(GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)) Then
Return True
End If

Return MyBase.EnsureValueIsInList(ownerContext)
End Function

#End Region  ' EnsureValueIsInList

#Region "DrawAsActive"

    Public Overrides Function DrawAsActive(ByVal ownerContext As Object) As DefaultableBoolean
        Dim row As UltraGridRow = GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)
        Dim gridColumn As UltraGridColumn = Me.Column

        ' Without a row there is no cell to compare, so the answer is Default.
        If row Is Nothing Then
            Return DefaultableBoolean.Default
        End If

        ' IsCellInEditMode of a cell belonging to a column whose HasActiveFormula is true throws an
        ' exception. To avoid the exception, use GetCellIfAllocated and perform appropriate checks.
        ' 
        Dim cell As UltraGridCell = row.GetCellIfAllocated(gridColumn)
        Dim activeCell As UltraGridCell = Layout.ActiveCellInternal

        ' if this column isn't the active cell's ColScrollRegion, 
        ' then don't draw as active
        '
        If cell Is activeCell AndAlso Not cell Is Nothing AndAlso cell.IsInEditMode AndAlso gridColumn.Layout.ActiveColScrollRegion Is GetColScrollRegion(ownerContext) AndAlso gridColumn.Layout.ActiveRowScrollRegion Is GetRowScrollRegion(ownerContext) Then
            Return DefaultableBoolean.True
        End If

' If another cell, or this cell in a different scroll region, is being edited, this one draws as
' inactive. With no cell in edit mode the answer stays Default.
If Not activeCell Is Nothing AndAlso activeCell.IsInEditMode Then
Return DefaultableBoolean.False
End If

        Return DefaultableBoolean.Default

    End Function

#End Region  ' DrawAsActive

#Region "GetTextBoxScrollBars"

Public Overrides Function GetTextBoxScrollBars(ByVal ownerContext As Object) As System.Windows.Forms.ScrollBars
' A vertical scroll bar comes from the column flag; otherwise the base choice is used.
If Not Nothing Is Me.Column AndAlso Me.Column.VertScrollBar() Then
Return System.Windows.Forms.ScrollBars.Vertical
End If

Return MyBase.GetTextBoxScrollBars(ownerContext)
End Function

#End Region  ' GetTextBoxScrollBars

#Region "GetConstraints"

Public Overrides Function GetConstraints(ByVal ownerContext As Object) As Infragistics.Shared.ValueConstraint
' Results are merged into an object created on each call, so the method never returns Nothing,
' even when neither the column nor the base has a constraint.
Dim constraint As New ValueConstraint()
Dim mergedColumnConstraint As Boolean = False

' Return the column constraints
If Not Nothing Is Me.Column AndAlso Not Nothing Is Me.Column.Constraint Then
' Int32.MaxValue has every bit set except the sign bit. Cast to the flags type, it lets every flag
' below the sign bit through Merge unless one is cleared below.
Dim flags As ValueConstraintFlags = CType(Int32.MaxValue, ValueConstraintFlags)

' Clear the enumeration flag if the column is not configured to respect xml
' provided constraints.
'
If 0 = (Me.Column.XsdSuppliedConstraints And XsdConstraintFlags.Enumeration) Then
	flags = flags And (Not ValueConstraintFlags.Enumeration)
End If

constraint.Merge(Me.Column.Constraint, flags)
' The column's ValidateAsType is taken here, and the base's value never replaces it further down.
constraint.ValidateAsType = Me.Column.Constraint.ValidateAsType

mergedColumnConstraint = True
End If

' Now get the constraint object from the base
Dim constraintFromBase As ValueConstraint = MyBase.GetConstraints(ownerContext)

' And merge it in with the column constraints.
If Not Nothing Is constraintFromBase Then
constraint.Merge(constraintFromBase)

' Also this will not merge the ValidateAsType of the constraints so set it here
' if we haven't merged the column constraint which would've set the ValidateAsType.
'
If Not mergedColumnConstraint Then
	constraint.ValidateAsType = constraintFromBase.ValidateAsType
End If
End If

Return constraint
End Function

#End Region  ' GetConstraints

#Region "GetExternalContext"

Public Overrides Function GetExternalContext(ByVal ownerContext As Object) As Object
Dim row As UltraGridRow = GridEmbeddableEditorOwnerInfoBase.GetRowFromOwnerContext(ownerContext)

' The external context is the row's cell object for this column; a context without a row yields
' Nothing.
If Not Nothing Is row Then
Return row.Cells(Me.Column)
End If

Return Nothing
End Function

#End Region ' GetExternalContext

#End Region     ' Overrides

End Class
