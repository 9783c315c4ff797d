''' <summary>
''' The shape of the drop guide: two arrows that point at the drop line from both ends of the
''' item it is dropped beside.
''' </summary>
Partial Friend Class DropGuideWnd

	''' <summary>
	''' Sizes the guide for the item and cuts its region to the two arrows (pointing down and up
	''' for a vertical drop line, right and left for a horizontal one). Nothing changes when the
	''' same orientation and length were set up last.
	''' </summary>
	Private Sub Setup(ByVal itemBounds As Rectangle, ByVal orientationHorizontal As Boolean)
		Dim length As Integer = If(orientationHorizontal, itemBounds.Width, itemBounds.Height) + 2 * TOTAL_ARROW_HEIGHT
		Dim size As Size = If(orientationHorizontal, New Size(length, ARROW_WIDTH), New Size(ARROW_WIDTH, length))

		If Me.regionSet AndAlso Me.wasLastSetupHorizontalOrientation = orientationHorizontal AndAlso Me.Size = size Then
			Return
		End If

		Dim path As New System.Drawing.Drawing2D.GraphicsPath()
		' The arrow at the start: tail, then the head pointing along the guide.
		Me.AddArrow(path, 0, 1, orientationHorizontal)
		' The arrow at the end points back.
		Me.AddArrow(path, length, -1, orientationHorizontal)

		Me.Size = size
		Me.Region = New Region(path)
		Me.regionSet = True
		Me.wasLastSetupHorizontalOrientation = orientationHorizontal
	End Sub

	Private Sub AddArrow(ByVal path As System.Drawing.Drawing2D.GraphicsPath, ByVal start As Integer, ByVal direction As Integer, ByVal orientationHorizontal As Boolean)
		Dim tailEnd As Integer = start + direction * TAIL_HEIGHT
		Dim tip As Integer = start + direction * TOTAL_ARROW_HEIGHT
		Dim tail() As Point = {New Point(TAIL_OFFSET, start), New Point(ARROW_WIDTH - TAIL_OFFSET, start), _
			New Point(ARROW_WIDTH - TAIL_OFFSET, tailEnd), New Point(TAIL_OFFSET, tailEnd)}
		Dim head() As Point = {New Point(0, tailEnd), New Point(ARROW_WIDTH, tailEnd), New Point(ARROW_WIDTH \ 2, tip)}
		If orientationHorizontal Then
			tail = DropGuideWnd.Transpose(tail)
			head = DropGuideWnd.Transpose(head)
		End If
		path.AddPolygon(tail)
		path.AddPolygon(head)
	End Sub

	Private Shared Function Transpose(ByVal points() As Point) As Point()
		Dim result(points.Length - 1) As Point
		For i As Integer = 0 To points.Length - 1
			result(i) = New Point(points(i).Y, points(i).X)
		Next
		Return result
	End Function

End Class
