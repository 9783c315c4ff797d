' Gives a handler the column, the rows and the value list involved before a filter drop-down is
' populated, along with a Handled flag. This class derives from plain EventArgs rather than
' CancelEventArgs, so it has no Cancel flag, and Handled is its only writable member.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

#Region "BeforeRowFilterDropDownPopulateEventArgs class"

Public Class BeforeRowFilterDropDownPopulateEventArgs
    Inherits EventArgs

    Private _column As UltraGridColumn = Nothing
    Private _rows As RowsCollection = Nothing
    Private _valueList As ValueList = Nothing
    ''' <summary>
    ''' Starts as False through its initializer and the constructor leaves it untouched. It stays
    ''' False unless a handler sets it through the Handled property.
    ''' </summary>
    Private _handled As Boolean = False

    Public Sub New( _
        ByVal column As UltraGridColumn, _
        ByVal rows As RowsCollection, _
        ByVal filterDropDown As ValueList _
    )
        Me._column = column
        Me._rows = rows
        ' The filterDropDown argument is the object exposed as ValueList.
        Me._valueList = filterDropDown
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

    Public Property Handled() As Boolean
        Get
            Return _handled
        End Get
        Set(ByVal value As Boolean)
            _handled = value
        End Set
    End Property
End Class 'BeforeRowFilterDropDownPopulateEventArgs

#End Region 'BeforeRowFilterDropDownPopulateEventArgs class
