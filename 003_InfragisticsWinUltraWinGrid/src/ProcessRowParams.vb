#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports Infragistics.Win

#End Region

''' <summary>
''' A class used to pass information to the <see cref="UltraGrid.ProcessRow(UltraGridRow, ProcessRowParams)"/> method.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Class ProcessRowParams

    ''' <summary>
    ''' Creates a new instance of a <see cref="ProcessRowParams"/>.
    ''' </summary>
    Public Sub New()
        ' Calling Reset here means a new instance starts with all three flags False.
        Me.Reset()
    End Sub

    ''' <summary>
    ''' Returns or sets a value that determines if the children or descendants of a given row will be
    ''' processed in a call to the <see cref="UltraGrid.ProcessRow(UltraGridRow, ProcessRowParams)"/> method.
    ''' </summary>
    Public Property SkipDescendants() As Boolean

    ''' <summary>
    ''' Returns or sets a value that determines if the search should continue to the siblings of this row, or
    ''' its parent's siblings.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">
    ''' If the <see cref="ProcessRowParams.SkipSiblings"/> property is set to true, then the iteration will
    ''' stop.
    ''' </p>
    ''' </remarks>
    Public Property SkipSiblings() As Boolean

    ''' <summary>
    ''' Returns or sets if the export operation should be terminated.
    ''' </summary>
    Public Property TerminateExport() As Boolean

    ''' <summary>
    ''' Clears all three flags. An instance reused without Reset keeps whatever flags were set
    ''' last.
    ''' </summary>
    Friend Sub Reset()
        Me.SkipDescendants = False
        Me.SkipSiblings = False
        Me.TerminateExport = False
    End Sub
End Class
