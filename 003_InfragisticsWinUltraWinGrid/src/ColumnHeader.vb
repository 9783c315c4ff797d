''' <summary>
''' The header of a column; it shows the column's key unless given a caption, and carries the
''' column's sort indicator.
''' </summary>
<Serializable()> _
Public Class ColumnHeader
	Inherits HeaderBase
	Implements System.Runtime.Serialization.ISerializable

	<NonSerialized()> Private columnValue As UltraGridColumn

	Friend Sub New(ByVal column As UltraGridColumn)
		Me.columnValue = column
	End Sub

	Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		For Each entry As System.Runtime.Serialization.SerializationEntry In info
			Select Case entry.Name
				Case "Caption"
					Me.Caption = CStr(entry.Value)
				Case "VisiblePosition"
					Me.VisiblePosition = CInt(entry.Value)
			End Select
		Next
	End Sub

	Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
		If Me.HasCaption Then
			info.AddValue("Caption", Me.Caption)
		End If
		If Me.VisiblePosition >= 0 Then
			info.AddValue("VisiblePosition", Me.VisiblePosition)
		End If
	End Sub

	Friend Sub InitColumn(ByVal column As UltraGridColumn)
		Me.columnValue = column
	End Sub

	Public ReadOnly Property Column() As UltraGridColumn
		Get
			Return Me.columnValue
		End Get
	End Property

	Public Overrides ReadOnly Property Band() As UltraGridBand
		Get
			Return If(Me.columnValue Is Nothing, Nothing, Me.columnValue.Band)
		End Get
	End Property

	Protected Overrides ReadOnly Property DefaultCaption() As String
		Get
			Return If(Me.columnValue Is Nothing, String.Empty, Me.columnValue.Key)
		End Get
	End Property

	Public ReadOnly Property SortIndicator() As SortIndicator
		Get
			Return If(Me.columnValue Is Nothing, SortIndicator.None, Me.columnValue.SortIndicator)
		End Get
	End Property

	Friend Function Clone() As ColumnHeader
		Dim header As New ColumnHeader(Me.columnValue)
		header.CopyHeaderSettings(Me)
		Return header
	End Function

	Friend Sub InitializeFrom(ByVal source As ColumnHeader)
		Me.CopyHeaderSettings(source)
	End Sub

	''' <summary>
	''' The accessibility object of the column header.
	''' </summary>
	Public Class ColumnHeaderAccessibleObject
		Inherits HeaderBase.HeaderAccessibleObject

		Public Sub New(ByVal item As ColumnHeader, ByVal parent As HeadersCollection.HeadersAccessibleObject)
			MyBase.New(item, parent)
		End Sub
	End Class

	''' <summary>
	''' What shows the column's filter drop-down and custom filter dialog: the header itself.
	''' </summary>
	Friend ReadOnly Property RowFilterDropDownOwner() As ColumnHeader
		Get
			Return Me
		End Get
	End Property

	''' <summary>
	''' Shows the custom filter dialog for the column; the dialog edits the given filter. Returns
	''' whether it was closed with OK.
	''' </summary>
	Friend Function ShowCustomFilterDialogHelper(ByVal filter As ColumnFilter, ByVal rows As RowsCollection) As Boolean
		Using dialog As New CustomRowFiltersDialog(Me.Band.Layout.Grid)
			If Not dialog.InitializeDialog(Me.columnValue, filter, rows) Then
				Return False
			End If
			Return DialogResult.OK = dialog.InternalShowDialog()
		End Using
	End Function

	Friend Sub InitializeFrom(ByVal source As ColumnHeader, ByVal categories As PropertyCategories)
		Me.CopyHeaderSettings(source)
	End Sub

	''' <summary>
	''' Whether a saved layout needs the header: it has a caption or position of its own.
	''' </summary>
	Friend Function ShouldSerialize() As Boolean
		Return Me.HasCaption OrElse Me.VisiblePosition >= 0
	End Function

	''' <summary>
	''' Back to the column's own caption and position.
	''' </summary>
	Friend Sub Reset()
		Me.Caption = Nothing
		Me.VisiblePosition = -1
	End Sub

	Friend ReadOnly Property Appearance() As AppearanceBase

	Friend Function GetColumn() As UltraGridColumn
		Return Me.columnValue
	End Function

	Friend ReadOnly Property Group() As UltraGridGroup

	Friend ReadOnly Property Origin() As Integer

	Friend ReadOnly Property proportionalResizeOverride() As DefaultableBoolean

	Friend Sub SetOrigin(ByVal originAdjustmentDuringColSynch As Object)
	End Sub

	Friend ReadOnly Property AllowRowSummaries() As AllowRowSummaries

	Friend ReadOnly Property AllowSizing() As Boolean

	Friend ReadOnly Property AllowSwapping() As Boolean

	Friend ReadOnly Property ExclusiveColScrollRegion() As Object

	Friend ReadOnly Property Extent() As Integer

	Friend Property FirstItem() As Boolean

	Friend ReadOnly Property FixedHeaderIndicatorResolved() As Object

	Friend ReadOnly Property FixedResolved() As Boolean

	Friend Sub GetResizeRange(ByVal deltaLeft As Integer, ByVal deltaRight As Integer)
	End Sub

	Friend ReadOnly Property HasFilterIcons() As Boolean

	Friend ReadOnly Property Height() As Integer

	Friend ReadOnly Property HiddenResolved() As Boolean

	Friend Sub InternalSetFixed(ByVal swapFixed As Boolean)
	End Sub

	Friend Sub InternalSetVisiblePosValue(ByVal swapVisiblePos As Integer)
	End Sub

	Friend Property LastItem() As Boolean

	Friend Sub NotifyFixedChanged()
	End Sub

	Friend ReadOnly Property OverallExtent() As Integer

	Friend ReadOnly Property OverallOrigin() As Integer

	Friend Sub ResolveAppearance(ByVal cardAppData As Global.Infragistics.Win.AppearanceData, Optional ByVal value2 As Global.Infragistics.Win.AppearancePropFlags = Nothing)
	End Sub

	Friend ReadOnly Property RowSelectorExtent() As Integer

End Class
