Imports Valrefen.Core

Partial Public Class BasicHint
    ''' <summary>
    ''' Converts the font settings into a Font, or passes no font when the settings are null.
    ''' </summary>
    Public Overloads Shared Sub Show(text As String, image As Image, font As FontSettings, duration As TimeSpan)
        ShowHint(text, image, font?.CreateFont(), duration)
    End Sub
End Class
