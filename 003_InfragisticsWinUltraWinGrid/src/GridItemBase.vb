''' <summary>
''' What can be selected and navigated to in the grid: rows, cells and headers.
''' </summary>
Public MustInherit Class GridItemBase
	Inherits SubObjectBase
	Implements ISelectableItem

	''' <summary>
	''' Items are not dragged; they can be selected and navigated to.
	''' </summary>
	Friend Overridable ReadOnly Property IsDraggable() As Boolean Implements ISelectableItem.IsDraggable
		Get
			Return False
		End Get
	End Property

	Friend Overridable ReadOnly Property IsSelectable() As Boolean Implements ISelectableItem.IsSelectable
		Get
			Return True
		End Get
	End Property

	Friend Overridable ReadOnly Property IsTabStop() As Boolean Implements ISelectableItem.IsTabStop
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' Whether the item is selected now.
	''' </summary>
	Friend MustOverride ReadOnly Property IsItemSelected() As Boolean Implements ISelectableItem.IsSelected

	Friend ReadOnly Property SelectChangeType() As Object

End Class
