''' <summary>
''' Where a column's cell and label go when the band lays its cells out as a row layout: origin,
''' span and sizes in the band's grid-bag layout.
''' </summary>
<Serializable()> _
Public Class RowLayoutColumnInfo
	Inherits SubObjectBase
	Implements System.Runtime.Serialization.ISerializable

	<NonSerialized()> Private columnValue As UltraGridColumn
	Private originXValue As Integer = -1
	Private originYValue As Integer = -1
	Private spanXValue As Integer = 2
	Private spanYValue As Integer = 2

	Friend Sub New(ByVal column As UltraGridColumn)
		Me.columnValue = column
	End Sub

	Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		For Each entry As System.Runtime.Serialization.SerializationEntry In info
			Select Case entry.Name
				Case "OriginX"
					Me.originXValue = CInt(entry.Value)
				Case "OriginY"
					Me.originYValue = CInt(entry.Value)
				Case "SpanX"
					Me.spanXValue = CInt(entry.Value)
				Case "SpanY"
					Me.spanYValue = CInt(entry.Value)
			End Select
		Next
	End Sub

	Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
		info.AddValue("OriginX", Me.originXValue)
		info.AddValue("OriginY", Me.originYValue)
		info.AddValue("SpanX", Me.spanXValue)
		info.AddValue("SpanY", Me.spanYValue)
	End Sub

	Friend Sub InitColumn(ByVal column As UltraGridColumn)
		Me.columnValue = column
	End Sub

	Public ReadOnly Property Column() As UltraGridColumn
		Get
			Return Me.columnValue
		End Get
	End Property

	Public Property OriginX() As Integer
		Get
			Return Me.originXValue
		End Get
		Set(ByVal value As Integer)
			Me.originXValue = value
		End Set
	End Property

	Public Property OriginY() As Integer
		Get
			Return Me.originYValue
		End Get
		Set(ByVal value As Integer)
			Me.originYValue = value
		End Set
	End Property

	Public Property SpanX() As Integer
		Get
			Return Me.spanXValue
		End Get
		Set(ByVal value As Integer)
			Me.spanXValue = value
		End Set
	End Property

	Public Property SpanY() As Integer
		Get
			Return Me.spanYValue
		End Get
		Set(ByVal value As Integer)
			Me.spanYValue = value
		End Set
	End Property

	Friend Sub Initialize(ByVal originX As Integer, ByVal originY As Integer, ByVal spanX As Integer, ByVal spanY As Integer)
		Me.originXValue = originX
		Me.originYValue = originY
		Me.spanXValue = spanX
		Me.spanYValue = spanY
	End Sub

	Friend Sub InitializeFrom(ByVal source As RowLayoutColumnInfo)
		Me.Initialize(source.originXValue, source.originYValue, source.spanXValue, source.spanYValue)
	End Sub

	Friend ReadOnly Property AllowCellSizingResolved() As Object

	Friend ReadOnly Property LabelPositionResolved() As LabelPosition

	Friend Property LabelSpan() As Integer

	Friend ReadOnly Property LabelSpanResolved() As Object

	Friend ReadOnly Property OriginXResolved() As Integer

	Friend ReadOnly Property OriginYResolved() As Integer

	Friend Property PreferredCellSize() As Size

	Friend Property PreferredLabelSize() As Size

	Friend Sub Reset()
	End Sub

	Friend Function ShouldSerialize() As Boolean
		Return Nothing
	End Function

	Friend ReadOnly Property SpanXResolved() As Integer

	Friend ReadOnly Property SpanYResolved() As Integer

	Friend ReadOnly Property CachedItemRectCell() As UltraGridCell

	Friend ReadOnly Property CellInsets() As Global.Infragistics.Win.Layout.Insets

	Friend ReadOnly Property MinimumCellSize() As Size

	Friend ReadOnly Property SpansEntireLayoutHeight() As Integer

	Friend ReadOnly Property WeightX() As Single

	Friend ReadOnly Property WeightY() As Single

End Class
