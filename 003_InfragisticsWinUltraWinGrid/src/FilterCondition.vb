#Region "Imports"

Imports System
Imports Microsoft.VisualBasic
Imports System.Globalization
Imports Infragistics.Shared
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports Infragistics.Shared.Serialization
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions

#End Region ' Imports

#Region "FilterCondition Class"

''' <summary>
''' Returns a filter condition object.
''' </summary>
<Serializable()> _
Public Class FilterCondition
	Inherits SubObjectBase
	Implements ISerializable, ICloneable

#Region "Constructor"

       ''' <summary>
       ''' Builds a condition owned by a collection. The operator must be a defined enum value, and
       ''' Like and Match patterns are test-parsed here, so an unparsable pattern fails at
       ''' construction rather than on every row.
       ''' </summary>
       Friend Sub New(ByVal parentCollection As FilterConditionsCollection, ByVal comparisionOperator As FilterComparisionOperator, ByVal compareValue As Object)
           If parentCollection Is Nothing Then
			Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_43"), SR.GetString("LE_ArgumentNullException_328"))
		End If

           If Not [Enum].IsDefined(GetType(FilterComparisionOperator), comparisionOperator) Then
               Throw New InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_129"), CType(comparisionOperator, Integer), GetType(FilterComparisionOperator))
           End If

           ' Verify that all conditionals that make use of a Search Pattern have a Search Pattern
           FilterCondition.ValidateSearchPattern(comparisionOperator, compareValue)

           Me.comparisionOperatorValue = comparisionOperator
           Me.compareValueField = compareValue

           ' Initialize stores the parent and takes the column from it, so Column resolves
           ' through the collection's column filter.
           Me.Initialize(parentCollection)
       End Sub

       ''' <summary>
       ''' Creates a new FilterCondition object.
       ''' </summary>
       ''' <param name="column">Column that should be evaluated for the filter condition</param>
       ''' <param name="comparisionOperator">Comparision operator to use to compare the values</param>
       ''' <param name="compareValue">Value to use for comparision</param>
       ''' <remarks><p class="body">Filter condition specifies a comparision operator and a value to compare with. When compare value is a reference to another column the value that's compared against the specified compare value is that of the other column.</p></remarks>
       Public Sub New(ByVal column As UltraGridColumn, ByVal comparisionOperator As FilterComparisionOperator, ByVal compareValue As Object)
		' Builds a standalone condition bound directly to a column with no parent collection.
		' Adding it later through Add(FilterCondition) replaces the column with the
		' collection's column.
		If Not [Enum].IsDefined(GetType(FilterComparisionOperator), comparisionOperator) Then
			Throw New InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_129"), CType(comparisionOperator, Integer), GetType(FilterComparisionOperator))
		End If

           If column Is Nothing Then
               Throw New ArgumentNullException("column")
           End If

		' Verify that all conditionals that make use of a Search Pattern have a Search Pattern
		FilterCondition.ValidateSearchPattern(comparisionOperator, compareValue)

		Me.comparisionOperatorValue = comparisionOperator
           Me.compareValueField = compareValue
           Me.columnValue = column
	End Sub

       ''' <summary>
	''' internal constructor used during deserialization
	''' </summary>
	''' <param name="info">SerializationInfo</param>
	''' <param name="context">StreamingContext</param>
	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		' Entries are matched by name, and unknown names are skipped. A missing
		' ComparisionOperator entry leaves the field at the enum's default value. The parent
		' collection and column are not restored here.
		Dim infoEnum As SerializationInfoEnumerator = info.GetEnumerator()
		While (infoEnum.MoveNext())
			Dim entry As SerializationEntry = infoEnum.Current

			Select Case entry.Name
				Case "CompareValue"
					Me.compareValueField = Utils.DeserializeObjectProperty(entry)

				Case "ComparisionOperator"
                       Me.comparisionOperatorValue = CType(Utils.DeserializeProperty(entry, GetType(FilterComparisionOperator), Me.comparisionOperatorValue), FilterComparisionOperator)

                   Case "Tag"
                       Me.DeserializeTag(entry)

			End Select
		End While
	End Sub

#End Region ' Constructor

#Region "Public Methods"

	''' <summary>
       ''' If filter condition is defined on 'column' then this method returns if the specified row meets the filter condition. If filter condition is not defined on 'column' then this method always returns 'True'. In other words filter condtion only applies to cell that 'column' is in, not other cells in the row.
	''' </summary>
	''' <param name="row">The row to evaluate.</param>
	''' <returns>True if the row meets the condition.</returns>
	Public Overridable Function MeetsCriteria(ByVal row As UltraGridRow) As Boolean
           ' If this is a custom filter condition, then the expectation is that
           ' the consumer will do the row filtering in the RowFiltered event, so
           ' automatically include any rows at this step.
           If FilterComparisionOperator.Custom = Me.ComparisionOperator Then
               Return True
           End If

           Dim filterColumn As UltraGridColumn = Me.Column

           ' If the column is null, then what column is the filter referring to?
           If Nothing Is filterColumn Then
               Return True
           End If

           ' A condition filters only rows of its column's band; rows of any other band pass.
           If filterColumn.Band IsNot row.Band Then ' Row.Band checks for nulls.
               Return True
           Else
               Dim cellValue As Object = UltraGridBand.GetValueForFilterComparision(row, filterColumn)
               Dim operandValue As Object = Me.CompareValue

               ' If compare value is another column.. then get the value of that column
               ' and compare. Idea being the value is the same no matter what or which 
               ' comes first, comparision operator would result in the same answer.
               '
               If Not operandValue Is Nothing AndAlso TypeOf operandValue Is UltraGridColumn Then
                   operandValue = UltraGridBand.GetValueForFilterComparision(row, CType(operandValue, UltraGridColumn))
               End If

               ' Only the comparison operators convert the values to the column's data type;
               ' the pattern and text operators compare the values as they are.
               Dim shouldConvert As Boolean = False

               Select Case Me.ComparisionOperator
                   Case FilterComparisionOperator.Equals, FilterComparisionOperator.NotEquals, _
                       FilterComparisionOperator.LessThan, FilterComparisionOperator.LessThanOrEqualTo, _
                       FilterComparisionOperator.GreaterThan, FilterComparisionOperator.GreaterThanOrEqualTo, _
                       FilterComparisionOperator.Custom
                       shouldConvert = True
               End Select

               ' Blank and non-blank markers are matched by reference in Evaluate. They must
               ' therefore skip conversion and reach Evaluate unchanged.
               If shouldConvert AndAlso BlankCellValue IsNot operandValue AndAlso _
                   NonBlankCellValue IsNot operandValue Then

                   Dim goAhead As Boolean = True

                   Dim editor As EmbeddableEditorBase = filterColumn.GetEditor(row)
                   ' When the editor does not compare by value, both sides are compared as text;
                   ' for example 5 and "5" both become "5". Nothing and DBNull are left as they
                   ' are, so the blank checks still see them.
                   If Not editor Is Nothing AndAlso Not editor.ComparesByValue(filterColumn.EditorOwnerInfo, Nothing) Then
                       If Not operandValue Is Nothing AndAlso Not TypeOf operandValue Is DBNull Then
                           operandValue = operandValue.ToString()
                       End If

                       If Not cellValue Is Nothing AndAlso Not TypeOf cellValue Is DBNull Then
                           cellValue = cellValue.ToString()
                       End If

                       goAhead = False
                   End If

                   If goAhead Then
                       ' No conversion is needed when either value is missing or both
                       ' values are already of the same type.
                       If operandValue Is Nothing OrElse cellValue Is Nothing OrElse _
                           TypeOf operandValue Is DBNull OrElse TypeOf cellValue Is DBNull OrElse _
                           operandValue.GetType() Is cellValue.GetType() Then
                           goAhead = False
                       End If
                   End If

                   If goAhead Then
                       ' Get the data type of the column if specified. Also make an attempt  
                       ' to convert from the string to object for equality comparision.
                       If operandValue.GetType() IsNot filterColumn.DataType Then

                           ' Cached conversion, reused only for the same operand instance and the
                           ' same column data type. A failed conversion is cached too, so it is
                           ' not retried for every row, and the operand then stays unconverted.
                           If Me.lastConversionDataType Is filterColumn.DataType AndAlso Me.lastAttemptedValueForConversion Is operandValue Then
                               If Me.lastConversionSuccessfull AndAlso Not Me.lastConvertedValue Is Nothing Then
                                   operandValue = Me.lastConvertedValue
                               End If
                           Else
                               Dim temp As Object = filterColumn.ConvertValueToDataType(operandValue)
                               Me.lastAttemptedValueForConversion = operandValue
                               Me.lastConversionDataType = filterColumn.DataType
                               Me.lastConversionSuccessfull = Not Nothing Is temp

                               If Not temp Is Nothing Then
                                   operandValue = temp
                               End If
                               ' Holds the converted value, or the original operand when
                               ' conversion failed.
                               Me.lastConvertedValue = operandValue
                           End If

                       End If

                       ' Attempt to convert the cell value to the column's data type for 
                       ' equality comparison.
                       If cellValue.GetType() IsNot filterColumn.DataType Then
                           ' The cell value differs per row, so its conversion is not cached.
                           Dim temp As Object = filterColumn.ConvertValueToDataType(cellValue)
                           If Not temp Is Nothing Then
                               cellValue = temp
                           End If
                       End If

                       ' If the types still differ after conversion, both sides are compared as
                       ' strings. For example, an operand "abc" on an Integer column compares
                       ' "12" with "abc".
                       If operandValue.GetType() IsNot cellValue.GetType() Then

                           ' Finally if the compareValue is a string or its conversion to cell's
                           ' type wasn't successful, then try and convert both values to string and
                           ' then compare.
                           '
                           operandValue = operandValue.ToString()
                           cellValue = cellValue.ToString()

                       End If
                   End If

               End If

               ' The cell value goes first and the operand second; StartsWith, EndsWith,
               ' Contains, Like and Match depend on that order.
               Return Me.Evaluate(cellValue, operandValue)
           End If
	End Function

	''' <summary>
	''' creates a copy of the condition
	''' </summary>
	''' <returns>A copy of this condition.</returns>
	Public Overridable Function Clone() As Object Implements ICloneable.Clone
		' MemberwiseClone shares the compare value, parent collection and conversion cache
		' with the source by reference. Only the regex cache is reset, so the copy builds its
		' own.
		Dim newCondition As FilterCondition = CType(Me.MemberwiseClone(), FilterCondition)

		newCondition.cachedRegex = Nothing
		newCondition.cachedRegexPattern = Nothing

		Return newCondition
	End Function

#End Region ' Public Methods

#Region "Public Properties"


	''' <summary>
	''' Compare operator.
	''' </summary>
	Public Property ComparisionOperator() As FilterComparisionOperator
		Get
			Return Me.comparisionOperatorValue
		End Get
		Set(ByVal value As FilterComparisionOperator)
			' Assigning the current operator raises no notification, and validation runs only
			' on an actual change.
			If value <> Me.comparisionOperatorValue Then
                   If Not [Enum].IsDefined(GetType(FilterComparisionOperator), value) Then
                       Throw New InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_104"), CType(value, Integer), GetType(FilterComparisionOperator))
                   End If

                   Me.comparisionOperatorValue = value
                   Me.NotifyPropChange(PropertyIds.ComparisionOperator)
               End If
           End Set
       End Property


       ''' <summary>
       ''' The value to which the cell value is compared with. If it is a 'DBNullClass' item in ValueList of of type DBNullClass then it is the blank cell value. Please see <see cref="FilterCondition.BlankCellValue"/>. If a refence to a column is specified then the value in that column is compared against the cell's value.
       ''' </summary>
	Public Property CompareValue() As Object
		Get
			Return Me.compareValueField
		End Get
		Set(ByVal value As Object)
			' This is a reference comparison, so assigning an equal but separately boxed
			' value, such as another boxed 5, still raises the notification.
			If value IsNot Me.compareValueField Then
				Me.compareValueField = value
				Me.NotifyPropChange(PropertyIds.CompareValue)
			End If
		End Set
	End Property

       ''' <summary>
       ''' Returns the column that this filter condition is on.
       ''' </summary>
       ''' <remarks><p class="body">This property will return a reference to column if this FilterCondition object is owned by a column in the Column.ColumnFilter.FilterConditions collection.</p></remarks>
       Public ReadOnly Property Column() As UltraGridColumn
           Get
               ' A column set directly takes priority, then the owning collection's column. A
               ' condition with neither returns Nothing.
               If Me.columnValue Is Nothing Then
                   If Me.ParentCollection Is Nothing Then
                       Return Nothing
                   End If

                   Return Me.ParentCollection.Column
               End If

               Return Me.columnValue
           End Get
       End Property

       ''' <summary>
       ''' Represents Empty string value in GroupByRowsFilter
       ''' </summary>
       ''' <remarks>
       ''' <p class="body">The <b>BlankCellValue</b> can be used in <b>GroupByRowsFilter</b> via GroupByRowsFilter.Add(BlankCellValue) to let grid know that a group that has empty string (e.g. "") value will appear on the filtered out rows.</p>
       ''' </remarks>
	Public Shared ReadOnly Property BlankCellValue() As Object
		Get
			Return Infragistics.Win.UltraWinGrid.BlanksClass.Value
		End Get
	End Property

	''' <summary>
       ''' Represents non blank values in GroupByRowsFilter. The <b>NonBlankCellValue</b> can be used in <b>GroupByRowsFilter</b> via GroupByRowsFilter.Add(NonBlankCellValue) type calls to let grid know that a group that has non empty string (e.g. "") value will appear on the filtered out rows. You can combine the call with GroupByRowsFilter.Add(BlankCellValue) to make groups with all values appear on the filtered out rows.
	''' </summary>
	Public Shared ReadOnly Property NonBlankCellValue() As Object
		Get
			Return Infragistics.Win.UltraWinGrid.NonBlanksClass.Value
		End Get
	End Property


#End Region ' Public Properties

#Region "Private/Internal Methods and Properties"

	Friend Shared Function GetFilterComparisonOperator(ByVal operatorValue As Object) As FilterComparisionOperator
		Dim result As FilterComparisionOperator
		' Any value that is not a FilterComparisionOperator, including Nothing, maps to
		' Custom.
		result = If(TypeOf operatorValue Is FilterComparisionOperator, CType(operatorValue, FilterComparisionOperator), CType(FilterComparisionOperator.[Custom], FilterComparisionOperator))
		Return result
	End Function

       ''' <summary>
       ''' Returns a String that represents the Condition.
       ''' </summary>
       ''' <returns>A String that represents the FilterCondition object.</returns>
	Public Overrides Function ToString() As String
           Dim sb As New System.Text.StringBuilder()
           Me.ToString(sb, True)
           Return sb.ToString()
       End Function

       ' As part of ToString change, created this helper method
       '
       Friend Overloads Sub ToString(ByVal sb As System.Text.StringBuilder, ByVal includeColumnName As Boolean)
           FilterCondition.ToString(Me.Column, sb, includeColumnName, Me.ComparisionOperator, Me.CompareValue)
       End Sub

       ' As part of ToString change, created this helper method
       '
       Friend Overloads Shared Sub ToString(ByVal column As UltraGridColumn, _
                   ByVal sb As System.Text.StringBuilder, ByVal includeColumnName As Boolean, _
                   ByVal comparisonOperator As Object, ByVal compareValue As Object)
           ' The column name is written only when a column is known.
           includeColumnName = includeColumnName AndAlso (Nothing IsNot column)

           ' Get the compare pattern
           Dim operand As String
           ' Nothing, DBNull and DBNullClass all print as the DBNullClass text, and
           ' EmptyStringClass prints as ''. The result has the form: column name, operator name,
           ' then the quoted operand.
           If compareValue Is Nothing OrElse DBNull.Value Is compareValue OrElse _
               TypeOf compareValue Is DBNullClass Then
               operand = DBNullClass.Value.ToString()
           ElseIf TypeOf compareValue Is EmptyStringClass Then
               operand = String.Empty
           Else
               operand = compareValue.ToString()
           End If

           ' Get the operator name
           Dim pattern As String = FilterCondition.GetOperatorName(column, FilterCondition.GetFilterComparisonOperator(comparisonOperator))

           If includeColumnName Then
               ' Prefix the column name and a space before the pattern
               sb.Append(ColumnValueListDataValue.ToString(column)).Append(" "c)
           End If

           ' Add the pattern and a space
           sb.Append(pattern).Append(" "c)

           ' Add the operand in quotes
           sb.Append("'"c).Append(operand).Append("'"c)
       End Sub

	''' <summary>
	''' Returns the collection that owns this condition.
	''' </summary>
	Private ReadOnly Property ParentCollection() As FilterConditionsCollection
		Get
			Return Me.parentCollectionValue
		End Get
	End Property

#End Region ' Private/Internal Methods and Properties

#Region "ISerializable Interface"

	''' <summary>
	''' Serializes the condition.
	''' </summary>
	''' <param name="info"></param>
	''' <param name="context"></param>
	Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

		' These entry names must match the names read by the deserialization constructor.
		Me.SerializeTag(info)
		Utils.SerializeProperty(info, "ComparisionOperator", Me.ComparisionOperator)
		Utils.SerializeObjectProperty(info, "CompareValue", Me.CompareValue)

	End Sub
#End Region ' ISerializable Interface

#Region "illegal"

#Region "Methods"
	''' <summary>
	''' Attaches the condition to its owning collection.
	''' </summary>
	''' <param name="parentCollection">The owning collection.</param>
	Friend Sub Initialize(ByVal parentCollection As FilterConditionsCollection)
		Me.parentCollectionValue = parentCollection

           ' Initializing with Nothing also clears a column that was set by the public
           ' constructor.
           Me.columnValue = If(Me.parentCollectionValue IsNot Nothing, Me.parentCollectionValue.Column, Nothing)
       End Sub

	''' <summary>
	''' Copies the settings of another condition.
	''' </summary>
	''' <param name="source">The condition to copy from.</param>
	Friend Sub InitializeFrom(ByVal source As FilterCondition)
		' The tag is copied only when the source has one to serialize; otherwise this
		' condition keeps its own tag.
		If source.ShouldSerializeTag() Then
			Me.tagValue = source.tagValue
		End If

		Me.comparisionOperatorValue = source.comparisionOperatorValue
		' The compare value is assigned by reference. The conversion cache keys on the operand
		' instance, so a new operand misses that cache.
		Me.compareValueField = source.compareValueField

		Me.cachedRegex = Nothing
		Me.cachedRegexPattern = Nothing
	End Sub

#Region "Evaluate Helper Methods"

	' Added the ability to compare values case insensitively.
	'
	Private Function CompareValues(ByVal val1 As Object, ByVal val2 As Object) As Integer
           ' Uses the row sort comparer with the column's case setting, so Equals and the
           ' ordering operators follow the same rules as sorting.
           Return RowsCollection.RowsSortComparer.DefaultCompare(val1, val2, False, Me.IsCaseInsensitive)
	End Function

	Private ReadOnly Property IsCaseInsensitive() As Boolean
           Get
               Dim filterColumn As UltraGridColumn = Me.Column
               ' With no column, comparisons are case-insensitive.
               Return filterColumn Is Nothing OrElse FilterComparisonType.CaseInsensitive = filterColumn.FilterComparisonTypeResolved
           End Get
       End Property

       Private Function ConvertToString(ByVal val As Object) As String
           Return ConvertToString(val, False)
       End Function
       Private Function ConvertToString(ByVal val As Object, ByVal convertToLower As Boolean) As String
           Dim result As String = If(Nothing IsNot val, val.ToString(), Nothing)

           If convertToLower AndAlso Nothing IsNot result Then
               ' Lowering both sides with the current culture is how EndsWith and Contains become
               ' case-insensitive.
               result = result.ToLower(CultureInfo.CurrentCulture)
           End If

           Return result
       End Function


       Private Function Evaluate(ByVal val1 As Object, ByVal val2 As Object) As Boolean
           Return Me.Evaluate(Me.ComparisionOperator, val1, val2)
       End Function

       Private Function Evaluate(ByVal comparisonOperator As FilterComparisionOperator, ByVal val1 As Object, ByVal val2 As Object) As Boolean
           ' Operators without a case below, including Custom, evaluate to True.
           Dim result As Boolean = True
           Select Case comparisonOperator
               Case FilterComparisionOperator.Equals
                   If BlankCellValue Is val2 OrElse NonBlankCellValue Is val2 Then

                       ' Added support for non-blank and blank filter operators
                       ' ------------------------------------------------------
                       Dim isBlank As Boolean = val1 Is Nothing OrElse TypeOf val1 Is DBNull OrElse TypeOf val1 Is String AndAlso DirectCast(val1, String).Length = 0
                       result = If(BlankCellValue Is val2, isBlank, Not isBlank)
                   Else
                       ' Two Nothing values are equal without calling the comparer.
                       result = (val1 Is Nothing AndAlso val2 Is Nothing) OrElse 0 = Me.CompareValues(val1, val2)
                   End If
               Case FilterComparisionOperator.GreaterThan
                   result = Me.CompareValues(val1, val2) > 0
               Case FilterComparisionOperator.GreaterThanOrEqualTo
                   result = Me.CompareValues(val1, val2) >= 0
               Case FilterComparisionOperator.LessThan
                   result = Me.CompareValues(val1, val2) < 0
               Case FilterComparisionOperator.LessThanOrEqualTo
                   result = Me.CompareValues(val1, val2) <= 0
               Case FilterComparisionOperator.Like

                   Dim strVal1 As String = Me.ConvertToString(val1)
                   Dim strVal2 As String = Me.ConvertToString(val2)

                   Try
                       ' Nothing on either side never matches, and a malformed pattern yields
                       ' False instead of throwing.
                       result = Nothing IsNot strVal1 AndAlso Nothing IsNot strVal2 AndAlso _
                           Microsoft.VisualBasic.CompilerServices.StringType.StrLike(strVal1, strVal2, If(Me.IsCaseInsensitive, CompareMethod.Text, CompareMethod.Binary))
                   Catch
                       result = False
                   End Try
               Case FilterComparisionOperator.Match

                   result = False
                   If Nothing IsNot val1 AndAlso Nothing IsNot val2 Then
                       ' A Regex passed as the compare value is used as given, without the
                       ' column's case setting.
                       Dim searchPattern As Regex = TryCast(val2, Regex)

                       If Nothing Is searchPattern Then
                           Dim pattern As String = Me.ConvertToString(val2)

                           If Nothing IsNot pattern Then
                               ' ExplicitCapture makes only named groups capture, which is enough
                               ' because only IsMatch is used.
                               Dim options As RegexOptions = RegexOptions.ExplicitCapture

                               If Me.IsCaseInsensitive Then
                                   options = options Or RegexOptions.IgnoreCase
                               End If

                               ' The compiled Regex is reused only while the pattern and options
                               ' are unchanged, so changing the column's case setting rebuilds
                               ' it.
                               If (Not Me.cachedRegex Is Nothing) AndAlso Me.cachedRegexPattern = pattern AndAlso Me.cachedRegexOptions = options Then
                                   searchPattern = Me.cachedRegex
                               Else
                                   searchPattern = New Regex(pattern, options)
                                   Me.cachedRegex = searchPattern
                                   Me.cachedRegexPattern = pattern
                                   Me.cachedRegexOptions = options
                               End If
                           End If
                       End If

                       If Not searchPattern Is Nothing Then
                           Dim stringValue1 As String = Me.ConvertToString(val1)
                           result = Not stringValue1 Is Nothing AndAlso searchPattern.IsMatch(stringValue1)
                       End If
                   End If
               Case FilterComparisionOperator.NotEquals

                   result = Not Me.Evaluate(FilterComparisionOperator.Equals, val1, val2)
               Case FilterComparisionOperator.NotLike

                   ' Like fails on Nothing, so NotLike is True for a Nothing value. The same
                   ' holds for the other negated text tests.
                   result = Not Me.Evaluate(FilterComparisionOperator.Like, val1, val2)
               Case FilterComparisionOperator.DoesNotMatch

                   result = Not Me.Evaluate(FilterComparisionOperator.Match, val1, val2)
               Case FilterComparisionOperator.StartsWith
                   result = False
                   Dim strVal1 As String = Me.ConvertToString(val1)
                   Dim strVal2 As String = Me.ConvertToString(val2)

                   ' The length check keeps the comparison within strVal1; for example "ab" never
                   ' starts with "abc".
                   If Not strVal1 Is Nothing AndAlso Not strVal2 Is Nothing AndAlso _
                       strVal1.Length >= strVal2.Length Then

                       ' Compares only the first strVal2.Length characters. An empty operand has
                       ' length 0, so every non-Nothing value starts with it.
                       result = 0 = String.Compare(strVal1, 0, strVal2, 0, strVal2.Length, Me.IsCaseInsensitive, CultureInfo.CurrentCulture)
                   End If
               Case FilterComparisionOperator.DoesNotStartWith
                   result = Not Me.Evaluate(FilterComparisionOperator.StartsWith, val1, val2)
               Case FilterComparisionOperator.EndsWith

                   Dim convertToLower As Boolean = Me.IsCaseInsensitive
                   Dim strVal1 As String = Me.ConvertToString(val1, convertToLower)
                   Dim strVal2 As String = Me.ConvertToString(val2, convertToLower)

                   ' String.EndsWith(String) is culture-sensitive, and an empty suffix matches
                   ' every non-Nothing value.
                   result = Nothing IsNot strVal1 AndAlso Nothing IsNot strVal2 AndAlso _
                       strVal1.EndsWith(strVal2)

               Case FilterComparisionOperator.DoesNotEndWith
                   result = Not Me.Evaluate(FilterComparisionOperator.EndsWith, val1, val2)
               Case FilterComparisionOperator.Contains

                   Dim convertToLower As Boolean = Me.IsCaseInsensitive
                   Dim strVal1 As String = Me.ConvertToString(val1, convertToLower)
                   Dim strVal2 As String = Me.ConvertToString(val2, convertToLower)

                   ' IndexOf("") returns 0, so an empty search text matches every non-Nothing
                   ' value.
                   result = Nothing IsNot strVal1 AndAlso Nothing IsNot strVal2 AndAlso _
                       strVal1.IndexOf(strVal2) >= 0

               Case FilterComparisionOperator.DoesNotContain

                   result = Not Me.Evaluate(FilterComparisionOperator.Contains, val1, val2)
           End Select

           Return result
       End Function

#End Region ' Evaluate Helper Method

#Region "Helper Methods"

	''' <summary>
	''' Only Like and Match are checked; other operators accept any compare value.
	''' </summary>
	Friend Shared Sub ValidateSearchPattern(ByVal comparisonOperator As FilterComparisionOperator, ByVal compareValue As Object)
		' Verify that all conditionals that make use of a Search Pattern have a Search Pattern
		Select Case comparisonOperator
			Case FilterComparisionOperator.Like
				' see if the compareValue is a valid VB 'like' pattern
				Try
					' The trial match against a fixed string only checks that the pattern
					' parses, and its result is discarded.
					Microsoft.VisualBasic.CompilerServices.StringType.StrLike("testString", compareValue.ToString(), CompareMethod.Text)
				Catch
					Throw New System.ArgumentException(SR.GetString("RowFilterPatternException", compareValue.ToString()))
				End Try
			Case FilterComparisionOperator.Match
				' see if the compareValue is a valid Regex pattern
				Try
					Dim r As New Regex(compareValue.ToString())
				Catch
					Throw New System.ArgumentException(SR.GetString("RowFilterRegexException", compareValue.ToString()))
				End Try
		End Select
	End Sub

	''' <summary>
	''' Returns whether the other condition has the same operator and compare value.
	''' </summary>
	''' <param name="fc">The condition to compare with.</param>
	''' <returns>True if both conditions are equal.</returns>
	Friend Function InternalEquals(ByVal fc As FilterCondition) As Boolean
		' Compare values are matched with the same comparer and case setting as Equals, so
		' "ABC" and "abc" are equal on a case-insensitive column.
		If Me.ComparisionOperator <> fc.ComparisionOperator Then
			Return False
		End If

		If Me.CompareValues(Me.CompareValue, fc.CompareValue) <> 0 Then
			Return False
		End If

		Return True
	End Function
#End Region ' Helper Methods
#End Region ' Methods

#End Region ' illegal

       Private Shared Function GetOperatorName(ByVal column As UltraGridColumn, ByVal filterOperator As FilterComparisionOperator) As String
           Select Case filterOperator
               Case FilterComparisionOperator.Equals
                   Return SR.GetString("RowFilterDropDown_Operator_Equals")
               Case FilterComparisionOperator.GreaterThan
                   Return SR.GetString("RowFilterDropDown_Operator_GreaterThan")
               Case FilterComparisionOperator.GreaterThanOrEqualTo
                   Return SR.GetString("RowFilterDropDown_Operator_GreaterThanOrEqualTo")
               Case FilterComparisionOperator.LessThan
                   Return SR.GetString("RowFilterDropDown_Operator_LessThan")
               Case FilterComparisionOperator.LessThanOrEqualTo
                   Return SR.GetString("RowFilterDropDown_Operator_LessThanOrEqualTo")
               Case FilterComparisionOperator.Like
                   Return SR.GetString("RowFilterDropDown_Operator_Like")
               Case FilterComparisionOperator.Match
                   Return SR.GetString("RowFilterDropDown_Operator_Match")
               Case FilterComparisionOperator.NotEquals
                   Return SR.GetString("RowFilterDropDown_Operator_NotEquals")

               Case Else
                   ' Other operators take their name from the layout, or the enum member name
                   ' when no layout can be reached.
                   Return If(column IsNot Nothing AndAlso column.Layout IsNot Nothing, column.Layout.GetFilterComparisonOperatorName(filterOperator), filterOperator.ToString())
           End Select
       End Function


#Region "Private Vars"

       Private comparisionOperatorValue As FilterComparisionOperator
       Private parentCollectionValue As FilterConditionsCollection = Nothing
       ' Object, since this is what the grid represents
       ' a null value as in our value array (as opposed to DBNull.Value).
       Private compareValueField As Object = Nothing

       Private cachedRegex As Regex = Nothing
       Private cachedRegexPattern As String = Nothing
       Private cachedRegexOptions As RegexOptions = RegexOptions.None

       Private lastConversionSuccessfull As Boolean = False
       Private lastAttemptedValueForConversion As Object = Nothing
       Private lastConvertedValue As Object = Nothing
       Private lastConversionDataType As Type = Nothing

       Private columnValue As UltraGridColumn = Nothing

#End Region ' Private Vars

End Class 'FilterCondition

#End Region ' FilterCondition Class

#Region "FilterConditionsCollection Class"

''' <summary>
''' A collection of <see cref="FilterCondition"/> objects.
''' </summary>
<Serializable()> _
Public Class FilterConditionsCollection
	Inherits SubObjectsCollectionBase
	Implements ISerializable


#Region "Constructor"

	''' <summary>
	''' Every collection belongs to one ColumnFilter, and Column reads through it.
	''' </summary>
	Friend Sub New(ByVal columnFilter As ColumnFilter)
		' if there's no columnFilter, throw an exception to trace the bug
		If columnFilter Is Nothing Then
			Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_130"), SR.GetString("LE_ArgumentNullException_329"))
		End If

           Me.columnFilterValue = columnFilter
       End Sub

       ''' <summary>
	''' Deserialization constructor.
	''' </summary>
	''' <param name="info">The SerializationInfo object</param>
	''' <param name="context">The StreamingContext object</param>
	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		Dim infoEnum As SerializationInfoEnumerator = info.GetEnumerator()

		While (infoEnum.MoveNext())
			Dim entry As SerializationEntry = infoEnum.Current

			' Entries are recognized as conditions by type, not by name. InternalAdd skips the
			' Initialize call and handler hookup that Add performs.
			If entry.ObjectType Is GetType(FilterCondition) OrElse entry.ObjectType.IsSubclassOf(GetType(FilterCondition)) Then
				Dim condition As FilterCondition = CType(Utils.DeserializeProperty(entry, GetType(FilterCondition), Nothing), FilterCondition)
				If Not condition Is Nothing Then
					Me.InternalAdd(condition)
				End If
               Else
                   Select Case entry.Name
                       Case "Tag"
                           Me.DeserializeTag(entry)

                   End Select
			End If
		End While
       End Sub

#End Region ' Constructor

#Region "Non-Public Methods, Properties, & Events"

#Region "Private Vars and Properties"
       Friend ReadOnly Property ColumnFilter() As ColumnFilter
           Get
               Return Me.columnFilterValue
           End Get
       End Property

       Private columnFilterValue As ColumnFilter = Nothing

       Friend ReadOnly Property Column() As UltraGridColumn
           Get
               Return Me.ColumnFilter.Column
           End Get
       End Property

       Protected Overrides ReadOnly Property InitialCapacity() As Integer
           Get
               Return 2
           End Get
       End Property


       ''' <summary>
       ''' Reports read-only to generic list consumers. Changes go through Add, Remove and Clear,
       ''' which keep the change handlers in step.
       ''' </summary>
       Public Overrides ReadOnly Property IsReadOnly() As Boolean
           Get
               Return True
           End Get
       End Property

#End Region ' Private Vars and Properties

#Region "Private Methods"

       ''' <summary>
       ''' Any change inside a condition is reported as a change to the FilterConditions set.
       ''' </summary>
       Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
           Me.NotifyPropChange(PropertyIds.FilterConditions)
       End Sub
#End Region

#End Region ' Non-Public Methods, Properties, & Events

#Region "Public Methods"

#Region "Collection Specific Methods"

	''' <summary>
	''' ISerialization Interface
	''' </summary>
	''' <param name="info"></param>
	''' <param name="context"></param>
	Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

		Me.SerializeTag(info)

		For i As Integer = 0 To MyBase.Count - 1
			' Each condition is stored under its index as the name; the deserializer ignores
			' these names.
			Utils.SerializeProperty(info, i.ToString(), Me(i))
		Next i
	End Sub

	Friend Sub InitializeFrom(ByVal source As FilterConditionsCollection)
		If source.ShouldSerializeTag() Then
			Me.tagValue = source.tagValue
		End If

		' Clear detaches the handlers from the old conditions before the clones are added.
		Me.Clear()

		For i As Integer = 0 To source.Count - 1
			' Clones, so this collection never shares condition objects with the source. Add
			' then attaches each clone to this collection.
			Me.Add(CType(source(i).Clone(), FilterCondition))
		Next i
	End Sub

#Region "Add"

	Public Sub Add(ByVal filterCondition As FilterCondition)

		' Initialize attaches the condition to this collection and replaces its column with
		' this collection's column.
		filterCondition.Initialize(Me)
		Me.InternalAdd(filterCondition)

		Me.FilterConditionAdded(filterCondition)

       End Sub

       Public Function Add(ByVal comparisionOperator As FilterComparisionOperator, ByVal compareValue As Object) As FilterCondition

           ' The constructor already calls Initialize, so it is not repeated here.
           Dim newCondition As FilterCondition = New FilterCondition(Me, comparisionOperator, compareValue)

           Me.InternalAdd(newCondition)

           Me.FilterConditionAdded(newCondition)

           Return newCondition
       End Function

       Private Sub FilterConditionAdded(ByVal condition As FilterCondition)
           ' Condition changes reach this collection through this handler, so Clear and Remove
           ' must detach it.
           AddHandler condition.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
           Me.NotifyPropChange(PropertyIds.Add)
       End Sub
#End Region ' Add

#Region "Clear"

	Public Sub Clear()
           If Me.Count > 0 Then
               Dim i As Integer = 0
               ' Handlers are detached while the items are still reachable by index, before
               ' InternalClear empties the list.
               While i < Me.Count
                   Dim condition As FilterCondition = Me(i)
                   RemoveHandler condition.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                   i += 1
               End While
               Me.InternalClear()
               ' An already empty collection raises no notification.
               Me.NotifyPropChange(PropertyIds.Clear)
           End If
       End Sub

#End Region ' Clear

#Region "Remove"


       Public Sub RemoveAt(ByVal index As Integer)
           Me.Remove(Me(index))
       End Sub

       Public Sub Remove(ByVal filterCondition As FilterCondition)
           ' The handler is detached only for a member, but the Remove notification is raised
           ' whether or not the condition was in the collection.
           If Me.Contains(filterCondition) Then
               RemoveHandler filterCondition.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
           End If

           Me.InternalRemove(filterCondition)
           Me.NotifyPropChange(PropertyIds.Remove)
       End Sub

#End Region ' Remove

#Region "Indexer"

       Default Public ReadOnly Property Item(ByVal index As Integer) As FilterCondition
           Get
               Return CType(Me.GetItem(index), FilterCondition)
           End Get
       End Property

#End Region ' Indexer

#Region "CopyTo"


	Public Overloads Sub CopyTo(ByVal array As FilterCondition(), ByVal index As Integer)
		MyBase.CopyTo(CType(array, System.Array), index)
       End Sub

#End Region ' CopyTo

#End Region ' Collection Specific Methods

#End Region ' Public Methods

End Class 'FilterConditionsCollection

#End Region ' FilterConditionsCollection Class
