#Region "BandEventArgs class"

''' <summary>
''' Event arguments used for the AfterModifyBand and AfterCreateBand events. 
''' </summary>
Public Class BandEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Set once in the constructor. No setter exists.
    ''' </summary>
    Private _band As UltraGridBand

    Public Sub New(ByVal band As UltraGridBand)
        Me._band = band
    End Sub

    ''' <summary>Gets the band that was modified or created.</summary>
    Public ReadOnly Property Band() As UltraGridBand
        Get
            Return _band
        End Get
    End Property
End Class 'BandEventArgs

#End Region 'BandEventArgs class
