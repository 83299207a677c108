''' <summary>
''' A button whose image follows the screen resolution: above 96 dpi it shows HighResolutionImage
''' scaled to its image size times the DPI factor, unless FixedImageSize is set.
''' </summary>
Public Class ValrefenButton
    Inherits Button

    Public Property FixedImageSize As Boolean
    Public Property HighResolutionImage As Image

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        If FixedImageSize OrElse HighResolutionImage Is Nothing OrElse Image Is Nothing Then Return
        Dim factor = ControlExtensions.CalculateDpiFactor(Me)
        If factor <= 1.0F Then Return
        Image = New Bitmap(HighResolutionImage, CInt(Image.Width * factor), CInt(Image.Height * factor))
    End Sub
End Class

''' <summary>
''' A label drawn with ClearType text rendering.
''' </summary>
Public Class ClearTypeLabel
    Inherits Label

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        MyBase.OnPaint(e)
    End Sub
End Class
