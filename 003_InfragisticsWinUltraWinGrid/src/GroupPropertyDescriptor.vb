' Exposes one fixed UltraGridGroup through the PropertyDescriptor API. GetValue returns the group
' given at construction whatever component is passed in, ResetValue calls that group's Reset, and
' SetValue does nothing. Category and both type properties report UltraGridGroup. ResourceName
' starts as the descriptor's name but is kept in its own field.
#Region "Imports"

Imports System

Imports Infragistics.Win
Imports System.ComponentModel

#End Region


Public Class GroupPropertyDescriptor
    Inherits PropertyDescriptor

#Region "Private Vars"

    Private group As UltraGridGroup = Nothing
    Private nameValue As String = Nothing

#End Region 'Private Vars

#Region "Construction"

    Public Sub New(ByVal group As UltraGridGroup, ByVal name As String)
        MyBase.New(name, Nothing)
        Me.group = group
        Me.nameValue = name
    End Sub

#End Region 'Construction

#Region "Properties"


#Region "PropertyDescriptor Overrides"


    ''' <summary>
    ''' Every descriptor of this class reports the same category: the type name of UltraGridGroup.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Category() As String


        Get
            Return GetType(UltraGridGroup).Name
        End Get
    End Property
    ''' <summary>
    ''' ResourceName starts equal to the name passed to the constructor. Setting it changes only
    ''' nameValue, not the Name kept by the base class.
    ''' </summary>
    Public Property ResourceName() As String
        Get
            Return nameValue
        End Get
        Set(ByVal Value As String)
            Me.nameValue = Value
        End Set
    End Property
    Public ReadOnly Property ResourceValue() As Object
        Get
            Return Me.group
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentType() As Type
        Get
            Return GetType(UltraGridGroup)
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return False
        End Get
    End Property


    Public Overrides ReadOnly Property PropertyType() As Type
        Get
            Return GetType(UltraGridGroup)
        End Get
    End Property


#End Region 'PropertyDescriptor Overrides

#End Region 'Properties

#Region "Methods"
#Region "PropertyDescriptor Overrides"

    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' The component argument is ignored; the result is the group held since construction.
    ''' </summary>
    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return Me.group

    End Function

    ''' <summary>
    ''' Resets the stored group itself, whatever component is passed.
    ''' </summary>
    Public Overrides Sub ResetValue(ByVal component As Object)
        Me.group.Reset()
    End Sub

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
    End Sub

    ''' <summary>
    ''' Returning False means the value is never marked for serialization, even though IsReadOnly
    ''' reports False.
    ''' </summary>
    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
        Return False
    End Function

#End Region 'PropertyDescriptor Overrides
#End Region ' Methods


End Class
