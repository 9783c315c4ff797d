' Gives a cancelable handler the column whose filter drop-down is involved, the rows it applies
' to, and the value list holding the drop-down's contents. The constructor sets all three once and
' exposes them through read-only properties, and Cancel comes from CancelEventArgs.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

#Region "BeforeRowFilterDropDownEventArgs class"

Public Class BeforeRowFilterDropDownEventArgs
    Inherits CancelEventArgs

    Private _column As UltraGridColumn = Nothing
    Private _rows As RowsCollection = Nothing
    Private _valueList As ValueList = Nothing

    Public Sub New( _
        ByVal column As UltraGridColumn, _
        ByVal rows As RowsCollection, _
        ByVal filterDropDownContents As ValueList _
    )
        Me._column = column
        Me._rows = rows
        ' The filterDropDownContents argument is the object that the ValueList property returns.
        Me._valueList = filterDropDownContents
    End Sub

    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return _column
        End Get
    End Property

    Public ReadOnly Property ValueList() As ValueList
        Get
            Return _valueList
        End Get
    End Property

    Public ReadOnly Property Rows() As RowsCollection
        Get
            Return _rows
        End Get
    End Property
End Class 'BeforeRowFilterDropDownEventArgs

#End Region 'BeforeRowFilterDropDownEventArgs class
