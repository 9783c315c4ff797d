''' <summary>
''' An object that edits values of one type and says which.
''' </summary>
Public Interface IEditType

	ReadOnly Property EditType() As System.Type

End Interface
