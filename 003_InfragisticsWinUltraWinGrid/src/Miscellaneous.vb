Imports System
Imports System.Collections
Imports System.ComponentModel
Imports Infragistics.Win.Text
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

' 11/20/07 BR28369
' Created DefaultableFlagsEnumUITypeEditor class that derives from the FlagsEnumEditor.
Public Class DefaultableFlagsEnumUITypeEditor
    Inherits Infragistics.Shared.FlagsEnumUITypeEditor

'/ <exclude />
<EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Overrides Sub UpdateCheckBoxes(ByVal enumType As System.Type, ByVal list As System.Windows.Forms.CheckedListBox, ByVal bitsToCheck As Long, ByVal add As Boolean)
        If add Then
            Try
                ' Parsing ignores case. An enum with no member named Default makes Parse
                ' throw, and the empty Catch lets it fall through to the plain base call
                ' below.
                Dim defVal As Object = [Enum].Parse(enumType, "Default", True)

                If Not defVal Is Nothing Then
                    Dim defValNum As Long = Convert.ToInt64(defVal)
                    ' A Default of zero has no bits to check or clear, so it needs no special
                    ' handling.
                    If defValNum <> 0 Then
                        ' Every bit of Default is among the requested bits. The base is first
                        ' called with no bits before the requested bits are added.
                        If defValNum = (defValNum And bitsToCheck) Then
                            MyBase.UpdateCheckBoxes(enumType, list, 0, True)
                        ElseIf bitsToCheck <> 0 Then
                            ' Other bits are being added, so Default's bits are first passed
                            ' with add False and then the requested bits are added.
                            MyBase.UpdateCheckBoxes(enumType, list, defValNum, False)
                        End If
                    End If
                End If
            Catch
            End Try
        End If
        ' Runs in every case, after any Default handling above.
        MyBase.UpdateCheckBoxes(enumType, list, bitsToCheck, add)
    End Sub

End Class

'/ <exclude />
<EditorBrowsable(EditorBrowsableState.Never)> _
Friend Class GridUtils
    Private Sub New()
        ' private constructor to prevent instantiation. 
    End Sub

    Private Shared Function IsEnumFlags(ByVal enumType As System.Type) As Boolean
        ' Passes True so that inherit is requested for the attribute lookup.
        Dim attributes As Object() = enumType.GetCustomAttributes(GetType(System.FlagsAttribute), True)
        Return Not attributes Is Nothing AndAlso attributes.Length > 0
    End Function

    ' 7/1/05 - NAS 5.2 COM Features 
    ' Added ValidateEnum methods.
    '
'/ <exclude /> 
<EditorBrowsable(EditorBrowsableState.Never)> _
    Friend Overloads Shared Sub ValidateEnum(ByVal enumType As System.Type, ByVal enumVal As Object)
        ' Flags enums skip the check, because their combined values are not defined members.
        If Not [Enum].IsDefined(enumType, enumVal) AndAlso Not GridUtils.IsEnumFlags(enumType) Then
            Throw New System.ComponentModel.InvalidEnumArgumentException(enumType.Name, CInt(enumVal), enumType)
        End If
    End Sub

'/ <exclude /> 
<EditorBrowsable(EditorBrowsableState.Never)> _
Friend Overloads Shared Sub ValidateEnum(ByVal argumentName As String, ByVal enumType As System.Type, ByVal enumVal As Object)
        If Not [Enum].IsDefined(enumType, enumVal) AndAlso Not GridUtils.IsEnumFlags(enumType) Then
            Throw New System.ComponentModel.InvalidEnumArgumentException(argumentName, CInt(enumVal), enumType)
        End If
    End Sub

'/ <exclude /> 
<EditorBrowsable(EditorBrowsableState.Never)> _
Friend Shared Sub ValidateNull(ByVal paramName As String, ByVal val As Object)
        If val Is Nothing Then Throw New ArgumentNullException(paramName)
    End Sub

'/ <exclude /> 
<EditorBrowsable(EditorBrowsableState.Never)> _
Friend Shared Sub ValidateNull(ByVal val As Object)
        If val Is Nothing Then Throw New ArgumentNullException()
    End Sub

    ''' <summary>
    ''' Returns true if group by box is enabled and the specified point (must be in
    ''' control's coordinates) is in the group by box.
    ''' </summary>
    ''' <remarks>This method assumes that the point is in proper client coordinates of
    ''' the specified grid.</remarks>
    ''' <param name="grid">Grid</param>
    ''' <param name="pointInControlCoords">Point in control coordinates</param>
    ''' <returns>true if specified point is in the group by box of the specified grid, false otherwise.</returns>
'/ <exclude /> 
<EditorBrowsable(EditorBrowsableState.Never)> _
Friend Shared Function IsPointInGroupByBox(ByVal grid As UltraGridBase, ByVal pointInControlCoords As Point) As Boolean
        ' A hidden box can never contain the point, so the hit test is skipped.
        If grid.DisplayLayout.GroupByBox.HiddenResolved Then
            Return False
        End If

        Dim gridUIElem As UIElement = grid.DisplayLayout.UIElement
        ' The point must be in the grid control's client coordinates.
        Dim element As UIElement = gridUIElem.ElementFromPoint(pointInControlCoords)

        If element Is Nothing Then
            Return False
        End If

        ' The hit element is the deepest one under the point, so its ancestors are searched to
        ' count points over any child of the group by box.
        element = element.GetAncestor(GetType(GroupByBoxUIElement))

        Return Not element Is Nothing
    End Function

    ' 9/5/03 UWG2619
    ' Added IsControlKeyDown property to fix UWG2619. It's also used in places
    ' that were trying to figure out whether control key is pressed by checking
    ' Control.ModifierKeys as they were previously expecting to receive the 
    ' ModifierKeys when key down, key press, mouse down, mouse click, mouse
    ' enter and mouse move messages are processed, which is not the way Win apps
    ' work. Throughout the code, this property is used instead of Control.ModifierKeys.
    ' 
'/ <exclude /> 
<EditorBrowsable(EditorBrowsableState.Never)> _
Friend Shared ReadOnly Property IsControlKeyDown() As Boolean
        Get
            ' Reads the keyboard state at the moment of the call, not the state carried with
            ' the message being processed.
            Return (Control.ModifierKeys And Keys.Control) <> 0
        End Get
    End Property

    ' 7/1/05 - NAS 5.2 COM Features - Filter By Cell Value.
    ' Added utility function that converts Case enumeration members to
    ' CharacterCasing enumeration members.
    '
'/ <exclude /> 
<EditorBrowsable(EditorBrowsableState.Never)> _
Friend Shared Function CaseToCharacterCasing(ByVal textCase As [Case]) As CharacterCasing
        Select Case textCase
            Case [Case].Upper
                Return CharacterCasing.Upper
            Case [Case].Lower
                Return CharacterCasing.Lower
            Case Else
                Return CharacterCasing.Normal
        End Select
    End Function

    ' 7/1/05 - NAS 5.2 COM Features - Filter By Cell Value.
    ' Added utility function that converts CharacterCasing enumeration members to
    ' Case enumeration members.
    '
'/ <exclude /> 
<EditorBrowsable(EditorBrowsableState.Never)> _
Friend Shared Function CharacterCasingToCase(ByVal textCasing As CharacterCasing) As [Case]
        Select Case textCasing
            Case CharacterCasing.Upper
                Return [Case].Upper
            Case CharacterCasing.Lower
                Return [Case].Lower
            Case Else
                Return [Case].Unchanged
        End Select
    End Function

    ' 7/1/05 - NAS 5.2 COM Features - Filter By Cell Value.
    ' Added a utility Swap method that swaps the items at the specified indexes.
    '
    Friend Overloads Shared Sub Swap(ByVal arr() As Object, ByVal i As Int32, ByVal j As Int32)
        ' No bounds check. Equal indexes leave the array as it was.
        Dim obj As Object = arr(i)
        arr(i) = arr(j)
        arr(j) = obj
    End Sub

    ' 7/5/06 BR05502
    '
    Friend Overloads Shared Sub Swap(ByVal arr() As Int64, ByVal i As Int32, ByVal j As Int32)
        Dim obj As Int64 = arr(i)
        arr(i) = arr(j)
        arr(j) = obj
    End Sub

    ' 5/24/06 BR11592
    ' Added IsObjectOfType overloads.
    '
    Friend Shared Function IsObjectOfType(ByVal obj As Object, ByVal type As System.Type) As Boolean
        ' Nothing is never of any type.
        Return Not obj Is Nothing AndAlso _
            GridUtils.IsObjectOfType(obj.GetType(), type)
    End Function

    Friend Shared Function IsObjectOfType(ByVal objectType As Type, ByVal typeToCheck As Type) As Boolean
        ' IsAssignableFrom also accepts derived classes and implemented interfaces. The Is
        ' test only short-cuts the exact match.
        Return objectType Is typeToCheck OrElse typeToCheck.IsAssignableFrom(objectType)
    End Function

    ' 4/14/05 - NAS 5.2 Extended Properties
    ' 
'/ <exclude /> 
<EditorBrowsable(EditorBrowsableState.Never)> _
Friend Shared Function ExtractExistingElement( _
        ByVal list As System.Collections.ArrayList, _
        ByVal type As System.Type, _
        ByVal removeExtractedElement As Boolean) As Object

        ' 8/7/06 BR14600
        '
        Return DummyUIElement.ExtractExistingElementHelper(list, type, removeExtractedElement)
    End Function

    ' 5/7/02
    ' VBUG 673
    ' When print to control parameter or GridPrinter is provided
    ' and the colors of the grid are set to Color.Empty explicitly,
    ' then reset the backcolor and backcolor2 to white colors.
    '
    Friend Shared Sub ResolveBackColorsToTransparent(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
        Dim emptyColor As Color = color.Empty
        Dim transparentColor As Color = color.Transparent
        ' Only the four back colour flags are in the mask, so the Empty fore and border
        ' colours passed here are never applied.
        GridUtils.ResolveColors(appData, flags, CType(AppearancePropFlags.BackColor Or AppearancePropFlags.BackColor2 Or AppearancePropFlags.BackColorDisabled Or AppearancePropFlags.BackColorDisabled2, AppearancePropFlags), _
            transparentColor, transparentColor, transparentColor, transparentColor, _
            emptyColor, emptyColor, emptyColor, emptyColor)
    End Sub

    ' 12/10/07 - BR28465
    ' Made ResolveColors internal, so it can be used by grid editors.
    Friend Shared Sub ResolveColors(ByRef appData As AppearanceData, ByRef requestedPropFlags As AppearancePropFlags, ByVal onlyResolveTheseProps As AppearancePropFlags, ByVal backColor As Color, ByVal backColor2 As Color, ByVal backColorDisabled As Color, ByVal backColorDisabled2 As Color, ByVal foreColor As Color, ByVal foreColorDisabled As Color, ByVal borderColor As Color, ByVal borderColor3DBase As Color)
        ' 5/9/02
        ' Unassigned variable warning. resolvePropFlags is uninitialized.
        Dim resolvePropFlags As AppearancePropFlags = requestedPropFlags And onlyResolveTheseProps

        ' resolvePropFlags holds only flags that are both requested and allowed by
        ' onlyResolveTheseProps. The Xor clears a flag only because the test has just shown it
        ' is set.
        If CInt(AppearancePropFlags.BackColor) = (CInt(AppearancePropFlags.BackColor) And resolvePropFlags) Then
            resolvePropFlags = resolvePropFlags Xor AppearancePropFlags.BackColor
            appData.BackColor = backColor
        End If
        If CInt(AppearancePropFlags.BackColor2) = (CInt(AppearancePropFlags.BackColor2) And resolvePropFlags) Then
            resolvePropFlags = resolvePropFlags Xor AppearancePropFlags.BackColor2
            appData.BackColor2 = backColor2
        End If
        If CInt(AppearancePropFlags.ForeColor) = (CInt(AppearancePropFlags.ForeColor) And resolvePropFlags) Then
            resolvePropFlags = resolvePropFlags Xor AppearancePropFlags.ForeColor
            appData.ForeColor = foreColor
        End If
        If CInt(AppearancePropFlags.BorderColor) = (CInt(AppearancePropFlags.BorderColor) And resolvePropFlags) Then
            resolvePropFlags = resolvePropFlags Xor AppearancePropFlags.BorderColor
            appData.BorderColor = borderColor
        End If

        ' 7/16/02 UWG1342
        ' Added BorderColor3DBase
        '
        If CInt(AppearancePropFlags.BorderColor3DBase) = (CInt(AppearancePropFlags.BorderColor3DBase) And resolvePropFlags) Then
            resolvePropFlags = resolvePropFlags Xor AppearancePropFlags.BorderColor3DBase
            appData.BorderColor3DBase = borderColor3DBase
        End If

        ' 5/7/02
        ' Added backColorDisabled and backColorDisabled2 properties.
        '
        If CInt(AppearancePropFlags.BackColorDisabled) = (CInt(AppearancePropFlags.BackColorDisabled) And resolvePropFlags) Then
            resolvePropFlags = resolvePropFlags Xor AppearancePropFlags.BackColorDisabled
            appData.BackColorDisabled = backColorDisabled
        End If
        If CInt(AppearancePropFlags.BackColorDisabled2) = (CInt(AppearancePropFlags.BackColorDisabled2) And resolvePropFlags) Then
            resolvePropFlags = resolvePropFlags Xor AppearancePropFlags.BackColorDisabled2
            appData.BackColorDisabled2 = backColorDisabled2
        End If
        If CInt(AppearancePropFlags.ForeColorDisabled) = (CInt(AppearancePropFlags.ForeColorDisabled) And resolvePropFlags) Then
            resolvePropFlags = resolvePropFlags Xor AppearancePropFlags.ForeColorDisabled
            appData.ForeColorDisabled = foreColorDisabled
        End If

        ' 5/9/02
        ' Modify the RequestedProps to exclude the flags that were resolved.
        '
        requestedPropFlags = (requestedPropFlags And Not onlyResolveTheseProps) Or resolvePropFlags
    End Sub

    ' Moved the thing making code into the internal class UIElementToolTipItem
    '
    Friend Shared Function CreateToolTipItem(ByVal toolTipText As String, ByVal existingToolTipItem As IToolTipItem) As IToolTipItem
        Dim tooltipItem As UIElementToolTipItem = Nothing

        ' Null or empty text returns Nothing even when an existing item is passed, so the
        ' tooltip is dropped.
        If Not toolTipText Is Nothing AndAlso toolTipText.Length > 0 Then
            ' Reuses the existing item when it is of this type rather than allocating a new
            ' one.
            tooltipItem = TryCast(existingToolTipItem, UIElementToolTipItem)
            If tooltipItem Is Nothing Then
                tooltipItem = New UIElementToolTipItem(toolTipText)
            Else
                tooltipItem.Initialize(toolTipText)
            End If
        End If

        Return tooltipItem
    End Function


    ' 8/6/02
    ' Added a method to replace the source color to the target color.
    '
    Friend Shared Sub ReplaceColor(ByVal bmp As Bitmap, ByVal source As color, ByVal target As color)
        Dim i As Int32
        For i = 0 To bmp.Height - 1
            Dim j As Int32
            For j = 0 To bmp.Width - 1
                ' Matches by ARGB value on every pixel. The cost grows with width times
                ' height because GetPixel and SetPixel are called per pixel.
                If bmp.GetPixel(j, i).ToArgb() = source.ToArgb() Then
                    bmp.SetPixel(j, i, target)
                End If
            Next
        Next

    End Sub

    ' 10/25/02 UWG1605
    ' Added ResolveAlignments method.
    '
    Friend Shared Sub ResolveAlignments(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags, _
        ByVal textHAlign As HAlign, ByVal textVAlign As VAlign, _
        ByVal imageHAlign As HAlign, ByVal imageVAlign As VAlign)
        ' flags is ByRef. Each alignment applied here is removed from the caller's flags, so
        ' the caller sees only the alignments still unresolved.
        If CType(AppearancePropFlags.TextHAlign, Long) = (CType(AppearancePropFlags.TextHAlign, Long) And flags) Then
            flags = flags Xor AppearancePropFlags.TextHAlign
            appData.TextHAlign = textHAlign
        End If
        If CType(AppearancePropFlags.TextVAlign, Long) = (CType(AppearancePropFlags.TextVAlign, Long) And flags) Then
            flags = flags Xor AppearancePropFlags.TextVAlign
            appData.TextVAlign = textVAlign
        End If
        If CType(AppearancePropFlags.ImageHAlign, Long) = (CType(AppearancePropFlags.ImageHAlign, Long) And flags) Then
            flags = flags Xor AppearancePropFlags.ImageHAlign
            appData.ImageHAlign = imageHAlign
        End If
        If CType(AppearancePropFlags.ImageVAlign, Long) = (CType(AppearancePropFlags.ImageVAlign, Long) And flags) Then
            flags = flags Xor AppearancePropFlags.ImageVAlign
            appData.ImageVAlign = imageVAlign
        End If
    End Sub


    ' 11/11/02
    ' Added ToSingleLine method.
    '
    Friend Shared Function ToSingleLine(ByVal text As String) As String
        Dim newLineChars As String = Environment.NewLine
        ' Only the full Environment.NewLine sequence is replaced, so a lone CR or LF stays in
        ' the text. Nothing as text throws.
        Return text.Replace(newLineChars, " ")
    End Function

    ' 6/5/03 - Optimizations
    ' We cannot cache images whose size is larger than 176 pixels wide. To
    ' workaround that, I have added a way to pad cached image at the time
    ' of retrieving it from the cache.
    '
    Friend Shared Function AddPadding(ByVal image As Bitmap, ByVal padding As Layout.Insets, ByVal paddingColor As Color) As Bitmap
        ' This constructor draws the image scaled to the padded size, so the loop below
        ' overwrites every pixel. Example: a 16x16 image with Left 2 and Right 3 gives width
        ' 21. Columns 2 to 17 copy image columns 0 to 15, and the rest take paddingColor.
        Dim bmp As New Bitmap(image, image.Width + padding.Left + padding.Right, image.Height + padding.Top + padding.Bottom)

        Dim width As Integer = bmp.Width
        Dim height As Integer = bmp.Height

        Dim i As Integer
        For i = 0 To height - 1
            Dim j As Integer
            For j = 0 To width - 1
                If j < padding.Left OrElse i < padding.Top OrElse _
                    j >= (padding.Left + image.Width) OrElse i >= (padding.Top + image.Height) Then
                    bmp.SetPixel(j, i, paddingColor)
                Else
                    ' Shifts back by the insets to read the unscaled source pixel.
                    bmp.SetPixel(j, i, image.GetPixel(j - padding.Left, i - padding.Top))
                End If
            Next
        Next

        Return bmp
    End Function

    ' 4/28/05 - NAS 5.2 Cell Level Tabbing
    ' 
    ' ----------------------------------------------------------------------------
    Friend Shared Function GetChild(ByVal parent As UIElement, ByVal type As System.Type) As UIElement
        ' Looks only at direct children, not deeper descendants. It returns the first child of
        ' the type or of a type derived from it.
        If parent.HasChildElements Then
            Dim children As UIElementsCollection = parent.ChildElements

            Dim i As Integer
            For i = 0 To children.Count - 1
                Dim child As UIElement = children(i)
                If GridUtils.IsObjectOfType(child, type) Then
                    Return child
                End If
            Next
        End If

        Return Nothing
    End Function

    ' 4/28/05 - NAS 5.2 Cell Level Tabbing
    ' 
    '/ <exclude /> 
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Friend Shared Function MaxActivation(ByVal a1 As Activation, ByVal a2 As Activation) As Activation
        ' Check the enmumeration values to find out the order.
        '
        Return If(activationLogicalOrder(CInt(a1)) > activationLogicalOrder(CInt(a2)), a1, a2)
    End Function
    ''' <summary>
    ''' Ranks for Activation values by their numeric value. Values 2 and 3 rank in the opposite
    ''' order to their numbers, so only 0 to 3 may be passed to MaxActivation; any other value
    ''' falls outside this table.
    ''' </summary>
    Private Shared ReadOnly activationLogicalOrder As Integer() = New Integer() {0, 1, 3, 2}

    ' 4/28/05 - NAS 5.2 Cell Level Tabbing
    ' 
    '/ <exclude /> 
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Friend Shared Function GetBandAssociatedWithChapteredColumn(ByVal chapteredColumn As UltraGridColumn) As UltraGridBand
        ' A column with no band, or a band with no layout, gives Nothing.
        Dim layout As UltraGridLayout = If(chapteredColumn.Band Is Nothing, Nothing, chapteredColumn.Band.Layout)
        Dim bands As BandsCollection = If(layout Is Nothing, Nothing, layout.Bands)

        If Not bands Is Nothing Then
            Dim i As Integer
            For i = 0 To bands.Count - 1
                Dim band As UltraGridBand = bands(i)

                ' Returns the first band whose parent column is this same column instance.
                If band.ParentColumn Is chapteredColumn Then
                    Return band
                End If
            Next
        End If

        Return Nothing
    End Function

    Friend Shared Sub RemoveAll(ByVal list As ArrayList, ByVal itemToRemove As Object)
        Dim removeIndex As Integer = 0
        Dim len As Integer = list.Count
        ' Compacts the list in place in one pass. removeIndex counts the matches seen so far,
        ' and every kept item moves down by that count. Example: [A,X,B,X,C] with X gives
        ' [A,B,C,C,C], then RemoveRange(3, 2) leaves [A,B,C].
        For i As Integer = 0 To len - 1
            ' Matches by reference identity (Is), not by Equals.
            If itemToRemove Is list(i) Then
                removeIndex += 1
            ElseIf 0 <> removeIndex Then
                list(i - removeIndex) = list(i)
            End If
        Next
        ' With no matches this removes zero items at the end, so the list is unchanged.
        list.RemoveRange(len - removeIndex, removeIndex)
    End Sub

    Private Class DummyUIElement
        Inherits UIElement

        ' 8/7/06 BR14600
        ' Obsoleted the static UltraGridUIElement class and moved the functionality into
        ' UIElement.
        '
        Friend Shared Function ExtractExistingElementHelper( _
                    ByVal list As System.Collections.ArrayList, _
                    ByVal type As System.Type, _
                    ByVal removeExtractedElement As Boolean) As Object

            Return UIElement.ExtractExistingElement(list, type, removeExtractedElement)
        End Function

    End Class

    Private Class UIElementToolTipItem
        Implements IToolTipItem

        Friend Sub New(ByVal toolTipText As String)
            ' The text is kept as given. Initialize replaces it so one instance can be reused
            ' across calls.
            Me.toolTipText = toolTipText
        End Sub

        Friend Sub Initialize(ByVal toolTipText As String)
            Me.toolTipText = toolTipText
        End Sub

        Private toolTipText As String = Nothing

        Private Function GetToolTipInfo(ByVal mousePosition As Point, ByVal element As UIElement, ByVal previousToolTipElement As UIElement, ByVal toolTipInfoDefault As ToolTipInfo) As ToolTipInfo Implements IToolTipItem.GetToolTipInfo
            ' Sets the text on the default info passed in and returns it, so every other
            ' default setting is kept.
            toolTipInfoDefault.ToolTipText = Me.toolTipText
            Return toolTipInfoDefault
        End Function
    End Class

End Class

'/ <exclude/>
Friend Class LocalizedResourceGetter

    Friend resourceName As String = Nothing

    Friend Sub New(ByVal resourceName As String)
        Me.resourceName = resourceName
    End Sub

'/ <exclude/>
    Public Overrides Function ToString() As String
        ' The lookup runs on each ToString call, so the text comes from the resources current
        ' at that time, not at construction.
        Return Infragistics.Shared.SR.GetString(Me.resourceName)
    End Function

End Class


'/ <exclude/>
Friend Class GroupCloneData
    Public posChanged As PosChanged
    Public clonedFromGroup As UltraGridGroup
    Public width As Integer
    Public minWidth As Integer
    Public maxWidth As Integer
    Public visiblePosition As Integer
End Class

'/ <exclude/>
Friend Class PositionInfo
    ''' <summary>
    ''' Stored as Short, so VisiblePos and Level are limited to -32768 to 32767.
    ''' </summary>
    Private _visiblePos As Short
    Private _level As Short
    Private _group As UltraGridGroup

    Public Sub New()
        _visiblePos = 0
        _level = 0
        _group = Nothing
    End Sub

    Public Property Group() As UltraGridGroup
        Get
            Return _group
        End Get
        Set(ByVal Value As UltraGridGroup)
            _group = Value
        End Set
    End Property

    Public Property VisiblePos() As Short
        Get
            Return _visiblePos
        End Get
        Set(ByVal Value As Short)
            _visiblePos = Value
        End Set
    End Property

    Public Property Level() As Short
        Get
            Return _level
        End Get
        Set(ByVal Value As Short)
            _level = Value
        End Set
    End Property


End Class
