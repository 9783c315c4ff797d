Imports System.ComponentModel

Partial Public Class UltraGridColumn


#Region "UltraGridColumnTypeConverter Class"

    ''' <summary>
    ''' Type converter for this class
    ''' </summary>
    Partial Public NotInheritable Class UltraGridColumnTypeConverter


#Region "Private Methods"

        ''' <summary>
        ''' Returns the properties of the column. When the column belongs to a drop-down, the properties
        ''' that do not apply there are filtered out of the list.
        ''' </summary>
        Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection

            ' Set the variable to the base return value
            Dim base As PropertyDescriptorCollection = MyBase.GetProperties(context, value, attributes)

            Dim column As UltraWinGrid.UltraGridColumn

            ' Set column to the value as the value represents the column object shown in the property grid
            column = TryCast(value, UltraWinGrid.UltraGridColumn)

            ' If the return value exists
            If Not base Is Nothing Then
                ' The drop-down that owns the column, if any
                '
                Dim dropDown As UltraDropDownBase = Nothing

                ' Validate value
                If Not column Is Nothing AndAlso Not column._band Is Nothing AndAlso Not column._band.Layout Is Nothing Then
                    ' Check if the layout of the column's band belongs to a drop-down
                    dropDown = TryCast(column._band.Layout.Grid, UltraDropDownBase)
                End If

                ' Only columns owned by a drop-down get a filtered list. Other columns, values
                ' that are not columns, and a Nothing base result fall through to return base
                ' as is.
                If Not dropDown Is Nothing Then
                    ' Instantiate counters to iterate through the properties
                    Dim propCount As Integer = 0
                    ' There are two passes: the first counts the kept properties so the array
                    ' is sized exactly, and the second fills it. FilterOutProperty must give
                    ' the same answer for each descriptor in both passes, or index would not
                    ' end at propCount.
                    Dim i As Integer

                    ' Count the properties that are not filtered out
                    ' so the filtered down property list can be sized exactly
                    For i = 0 To base.Count - 1
                        ' If the current property is not filtered out
                        If Not Me.FilterOutProperty(base.Item(i)) Then
                            ' Increment the allowed property count
                            propCount += 1
                        End If
                    Next

                    ' Instantiate a new property array to the size of the allowed property list
                    Dim propDescriptors(propCount - 1) As PropertyDescriptor
                    ' If every property is filtered out, propCount is 0 and the array is
                    ' declared with upper bound -1. That gives an empty array and an empty
                    ' collection.
                    Dim index As Integer = 0

                    ' Iterate through the properties returned by the default type converter and assign to the
                    ' filtered down list only the allowed properties
                    For i = 0 To base.Count - 1

                        ' If the current property is not filtered out
                        If Not Me.FilterOutProperty(base.Item(i)) Then
                            ' Add the current property to the filtered list
                            propDescriptors(index) = base.Item(i)
                            ' Move to the next slot of the array
                            index += 1
                        End If

                    Next

                    Return New PropertyDescriptorCollection(propDescriptors)
                End If
            End If

            ' Here base may be Nothing, which happens when the base converter returned
            ' Nothing.
            Return base

        End Function

        ''' <summary>
        ''' Returns True for the properties hidden on drop-down columns. Matching uses
        ''' DisplayName, so a property whose display name differs from these keys is kept.
        ''' </summary>
        Private Function FilterOutProperty(ByVal pd As PropertyDescriptor) As Boolean
            ' This is a Static local in an instance method, so each converter instance builds
            ' its own table on its first call and reuses it afterwards.
            Static propInclusionTable As Hashtable

            ' The ids only need to be distinct and to match both the table entries and the
            ' Case list below. To hide one more property, add a constant, a table entry and a
            ' Case label.
            Const AllowGroupBy As Integer = 0
            Const AutoEdit As Integer = 1
            Const AutoSizeEdit As Integer = 2
            Const ButtonDisplayStyle As Integer = 3
            Const CellActivation As Integer = 4
            Const CellButtonAppearance As Integer = 5
            Const HiddenWhenGroupBy As Integer = 6
            Const MaskClipMode As Integer = 7
            Const MaskDataMode As Integer = 8
            Const MaskDisplayMode As Integer = 9
            Const MaskInput As Integer = 10
            Const MaskLiteralsAppearance As Integer = 11
            Const MaxDate As Integer = 12
            Const MinDate As Integer = 13
            Const MaxValue As Integer = 14
            Const MinValue As Integer = 15
            Const Nullable As Integer = 16
            Const PromptChar As Integer = 17
            Const TabStop As Integer = 18
            Const ValueList As Integer = 19
            Const VertScrollBar As Integer = 20
            Const FieldLenMin As Integer = 21
            Const MaxValueExclusive As Integer = 22
            Const MinValueExclusive As Integer = 23
            Const RegexPattern As Integer = 24
            Const FilterCellAppearance As Integer = 25
            Const FilterCellAppearanceActive As Integer = 26
            Const FilterClearButtonAppearance As Integer = 27
            Const FilterClearButtonLocation As Integer = 28
            Const FilterEvaluationTrigger As Integer = 29
            Const FilterOperandStyle As Integer = 30
            Const FilterOperatorAppearance As Integer = 31
            Const FilterOperatorDefaultValue As Integer = 32
            Const FilterOperatorDropDownItems As Integer = 33
            Const FilterOperatorLocation As Integer = 34
            Const AllowRowSummaries As Integer = 35

            If propInclusionTable Is Nothing Then
                ' Sized for 72 entries, twice the 36 added below, so the table does not grow.
                ' Add throws on a duplicate key, so each name may appear only once.
                propInclusionTable = New Hashtable(72, 0.5F)

                propInclusionTable.Add("AllowGroupBy", AllowGroupBy)
                propInclusionTable.Add("AutoEdit", AutoEdit)
                propInclusionTable.Add("AutoSizeEdit", AutoSizeEdit)
                propInclusionTable.Add("ButtonDisplayStyle", ButtonDisplayStyle)
                propInclusionTable.Add("CellActivation", CellActivation)
                propInclusionTable.Add("CellButtonAppearance", CellButtonAppearance)
                propInclusionTable.Add("HiddenWhenGroupBy", HiddenWhenGroupBy)
                propInclusionTable.Add("MaskClipMode", MaskClipMode)
                propInclusionTable.Add("MaskDataMode", MaskDataMode)
                propInclusionTable.Add("MaskDisplayMode", MaskDisplayMode)
                propInclusionTable.Add("MaskInput", MaskInput)
                propInclusionTable.Add("MaskLiteralsAppearance", MaskLiteralsAppearance)
                propInclusionTable.Add("MaxDate", MaxDate)
                propInclusionTable.Add("MinDate", MinDate)
                propInclusionTable.Add("MaxValue", MaxValue)
                propInclusionTable.Add("MinValue", MinValue)
                propInclusionTable.Add("Nullable", Nullable)
                propInclusionTable.Add("PromptChar", PromptChar)
                propInclusionTable.Add("TabStop", TabStop)
                propInclusionTable.Add("ValueList", ValueList)
                propInclusionTable.Add("VertScrollBar", VertScrollBar)
                propInclusionTable.Add("FieldLenMin", FieldLenMin)
                propInclusionTable.Add("MaxValueExclusive", MaxValueExclusive)
                propInclusionTable.Add("MinValueExclusive", MinValueExclusive)
                propInclusionTable.Add("RegexPattern", RegexPattern)
                propInclusionTable.Add("FilterCellAppearance", FilterCellAppearance)
                propInclusionTable.Add("FilterCellAppearanceActive", FilterCellAppearanceActive)
                propInclusionTable.Add("FilterClearButtonAppearance", FilterClearButtonAppearance)
                propInclusionTable.Add("FilterClearButtonLocation", FilterClearButtonLocation)
                propInclusionTable.Add("FilterEvaluationTrigger", FilterEvaluationTrigger)
                propInclusionTable.Add("FilterOperandStyle", FilterOperandStyle)
                propInclusionTable.Add("FilterOperatorAppearance", FilterOperatorAppearance)
                propInclusionTable.Add("FilterOperatorDefaultValue", FilterOperatorDefaultValue)
                propInclusionTable.Add("FilterOperatorDropDownItems", FilterOperatorDropDownItems)
                propInclusionTable.Add("FilterOperatorLocation", FilterOperatorLocation)
                propInclusionTable.Add("AllowRowSummaries", AllowRowSummaries)
            End If

            ' A descriptor with no display name is always kept.
            Dim displayName As String = pd.DisplayName
            If Not displayName Is Nothing Then
                ' The Hashtable indexer returns Nothing for a missing key, so names not in the
                ' table fall through to False.
                Dim propertyIndex As Object = propInclusionTable(displayName)
                If Not propertyIndex Is Nothing Then
                    ' Every id in the table is listed here, so any name found in the table is
                    ' filtered out. An id added to the table but not to this list would be
                    ' kept.
                    Select Case CInt(propertyIndex)
                        Case AllowGroupBy, AutoEdit, AutoSizeEdit, ButtonDisplayStyle, CellActivation, _
                         CellButtonAppearance, HiddenWhenGroupBy, MaskClipMode, MaskDataMode, _
                         MaskDisplayMode, MaskInput, MaskLiteralsAppearance, MaxDate, _
                         MinDate, MaxValue, MinValue, Nullable, PromptChar, TabStop, _
                         ValueList, VertScrollBar, FieldLenMin, MaxValueExclusive, MinValueExclusive, _
                         RegexPattern, FilterCellAppearance, FilterCellAppearanceActive, _
                         FilterClearButtonAppearance, FilterClearButtonLocation, FilterEvaluationTrigger, _
                         FilterOperandStyle, FilterOperatorAppearance, FilterOperatorDefaultValue, _
                         FilterOperatorDropDownItems, FilterOperatorLocation, AllowRowSummaries
                            Return True
                    End Select
                End If
            End If

            Return False
        End Function

#End Region ' Private Methods

    End Class

#End Region ' UltraGridColumnTypeConverter Class

End Class
