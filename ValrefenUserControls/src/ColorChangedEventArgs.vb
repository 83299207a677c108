#Region "Usings"


Imports Valrefen.Utilities

#End Region

''' <summary>
''' Provides data for the <see cref="ColorLatchControl.ColorChanged">ColorChanged</see> event.
''' </summary>
Public Class ColorChangedEventArgs
    Inherits EventArgs

#Region "Properties"

    Private ReadOnly _RGB As ValrefenColor
    ''' <summary>
    ''' Gets the new RGB Value of the <see cref="ColorLatchControl.ColorChanged">ColorChanged</see> event.
    ''' </summary>
    Public ReadOnly Property RGB() As ValrefenColor
        Get
            Return _RGB
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' _RGB is assigned only here and RGB has no setter, so handlers cannot replace the color
    ''' carried by the event.
    ''' </summary>
    Public Sub New(rgb As ValrefenColor)
        MyBase.New
        'ValrefenColor is a struct. It instantiates a reference to a COPY of the class.
        _RGB = New ValrefenColor(rgb)
    End Sub


#End Region

End Class
