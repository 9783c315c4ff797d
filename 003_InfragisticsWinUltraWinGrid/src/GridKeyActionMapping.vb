' Maps a key to a grid action. It narrows the base mapping's action and state values to the
' UltraGridAction and UltraGridState enums. The constructor passes all six arguments to the base
' unchanged. The Shadows properties cast the base values on read and store the typed values back
' on write.
Imports System.Drawing.Design
Public Class GridKeyActionMapping
    Inherits KeyActionMappingBase


#Region "Constructor"


    Public Sub New( _
        ByVal keyCode As Keys, _
        ByVal actionCode As UltraGridAction, _
        ByVal stateDisallowed As UltraGridState, _
        ByVal stateRequired As UltraGridState, _
        ByVal specialKeysDisallowed As SpecialKeys, _
        ByVal specialKeysRequired As SpecialKeys _
      )

        ' constructor calls the base constructort to set the keyCode, actionCode and flags 
        MyBase.New(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired)

    End Sub

#End Region  ' Constructor

#Region "Public Properties"

    ''' <summary>
    ''' Shadows hides the base property only for callers using this type. Code that holds a
    ''' KeyActionMappingBase reference reaches the base setter and bypasses the enum check below.
    ''' </summary>
    Public Shadows Property ActionCode() As UltraGridAction

        Get
            Return CType(MyBase.ActionCode, UltraGridAction)
        End Get

        Set(ByVal value As UltraGridAction)
            ' Rejects any value that is not a named member of UltraGridAction, such as an
            ' arbitrary integer cast to the enum.
            If Not [Enum].IsDefined(GetType(UltraGridAction), value) Then
                Throw New System.ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_162"))
            End If
            MyBase.ActionCode = value

        End Set

    End Property

    ''' <summary>
    ''' The state setters make no IsDefined check, so any value, including combined bits, is stored
    ''' as given.
    ''' </summary>
    Public Shadows Property StateDisallowed() As UltraGridState
        Get
            Return CType(MyBase.StateDisallowed, UltraGridState)
        End Get
        Set(ByVal value As UltraGridState)
            MyBase.StateDisallowed = value
        End Set
    End Property

    Public Shadows Property StateRequired() As UltraGridState

        Get
            Return CType(MyBase.StateRequired, UltraGridState)
        End Get

        Set(ByVal value As UltraGridState)
            MyBase.StateRequired = value
        End Set
    End Property

#End Region  ' Public Properites

End Class
