Imports System.Runtime.Serialization

''' <summary>
''' A surface colour: RGB bytes (0..255) kept together with HSL bytes (0..239, as the colour
''' wheel uses them), plus the reflectance, transmittance and emittance of the surface. HSL is
''' stored beside RGB so a grey keeps the hue it was given. Setting either side recomputes the
''' other.
''' </summary>
<DataContract(Namespace:="")>
Public Class ValrefenColor

    ''' <summary>
    ''' Weights of red, green and blue in the reflectance (Rec. 709 luminance).
    ''' </summary>
    Private Const RedWeight As Double = 0.2126, GreenWeight As Double = 0.7152, BlueWeight As Double = 0.0722
    ''' <summary>
    ''' No surface reflects everything: reflectance is capped here.
    ''' </summary>
    Private Const MaxReflectance As Double = 0.99

    <DataMember(Order:=0)> Private _red As Byte
    <DataMember(Order:=1)> Private _green As Byte
    <DataMember(Order:=2)> Private _blue As Byte
    <DataMember(Order:=3)> Private _hue As Byte
    <DataMember(Order:=4)> Private _saturation As Byte
    <DataMember(Order:=5)> Private _luminance As Byte

    <DataMember(Order:=6)> Public Property Transmittance As Double
    <DataMember(Order:=7)> Public Property Emittance As Double
    <DataMember(Order:=8)> Public Property Description As String

    ''' <summary>
    ''' Black.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Red, green and blue as fractions 0..1.
    ''' </summary>
    Public Sub New(ByVal red As Double, ByVal green As Double, ByVal blue As Double)
        SetRgb(CByte(Math.Round(red.Bound(0, 1) * 255)), CByte(Math.Round(green.Bound(0, 1) * 255)), CByte(Math.Round(blue.Bound(0, 1) * 255)))
    End Sub

    ''' <summary>
    ''' The pure colour of a hue: full saturation, middle luminance.
    ''' </summary>
    Public Sub New(ByVal hue As Byte)
        SetHsl(hue, 239, 120)
    End Sub

    ''' <summary>
    ''' A hue and saturation at middle luminance.
    ''' </summary>
    Public Sub New(ByVal hue As Byte, ByVal saturation As Byte)
        SetHsl(hue, saturation, 120)
    End Sub

    Public Sub New(ByVal other As ValrefenColor)
        _red = other._red : _green = other._green : _blue = other._blue
        _hue = other._hue : _saturation = other._saturation : _luminance = other._luminance
        Transmittance = other.Transmittance
        Emittance = other.Emittance
        Description = other.Description
    End Sub

#Region "RGB and HSL"

    Public ReadOnly Property Color As Color
        Get
            Return Color.FromArgb(_red, _green, _blue)
        End Get
    End Property

    Public ReadOnly Property HslColor As Color
        Get
            Return ColorFromHsl(_hue, _saturation, _luminance)
        End Get
    End Property

    Public Property RedByte As Byte
        Get
            Return _red
        End Get
        Set(value As Byte)
            SetRgb(value, _green, _blue)
        End Set
    End Property

    Public Property GreenByte As Byte
        Get
            Return _green
        End Get
        Set(value As Byte)
            SetRgb(_red, value, _blue)
        End Set
    End Property

    Public Property BlueByte As Byte
        Get
            Return _blue
        End Get
        Set(value As Byte)
            SetRgb(_red, _green, value)
        End Set
    End Property

    Public Property HueByte As Byte
        Get
            Return _hue
        End Get
        Set(value As Byte)
            SetHsl(value, _saturation, _luminance)
        End Set
    End Property

    Public Property SaturationByte As Byte
        Get
            Return _saturation
        End Get
        Set(value As Byte)
            SetHsl(_hue, value, _luminance)
        End Set
    End Property

    Public Property LuminanceByte As Byte
        Get
            Return _luminance
        End Get
        Set(value As Byte)
            SetHsl(_hue, _saturation, value)
        End Set
    End Property

    ''' <summary>
    ''' Sets the RGB bytes and recomputes HSL. A grey gets hue and saturation 0.
    ''' </summary>
    Public Sub SetRgb(ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte)
        _red = red : _green = green : _blue = blue
        Dim r = red / 255, g = green / 255, b = blue / 255
        Dim max = Math.Max(r, Math.Max(g, b)), min = Math.Min(r, Math.Min(g, b))
        Dim l = (max + min) / 2, h As Double = 0, s As Double = 0
        If max > min Then
            Dim d = max - min
            s = If(l > 0.5, d / (2 - max - min), d / (max + min))
            If max = r Then
                h = (g - b) / d + If(g < b, 6, 0)
            ElseIf max = g Then
                h = (b - r) / d + 2
            Else
                h = (r - g) / d + 4
            End If
            h /= 6
        End If
        _hue = CByte(Math.Round(h * 239))
        _saturation = CByte(Math.Round(s * 239))
        _luminance = CByte(Math.Round(l * 239))
    End Sub

    ''' <summary>
    ''' Sets the HSL bytes (0..239) and recomputes RGB.
    ''' </summary>
    Public Sub SetHsl(ByVal hue As Byte, ByVal saturation As Byte, ByVal luminance As Byte)
        _hue = Math.Min(hue, CByte(239)) : _saturation = Math.Min(saturation, CByte(239)) : _luminance = Math.Min(luminance, CByte(239))
        Dim c = ColorFromHsl(_hue, _saturation, _luminance)
        _red = c.R : _green = c.G : _blue = c.B
    End Sub

    Private Shared Function ColorFromHsl(ByVal hue As Byte, ByVal saturation As Byte, ByVal luminance As Byte) As Color
        Dim h = hue / 239, s = saturation / 239, l = luminance / 239
        If s = 0 Then Return Color.FromArgb(CInt(Math.Round(l * 255)), CInt(Math.Round(l * 255)), CInt(Math.Round(l * 255)))
        Dim q = If(l < 0.5, l * (1 + s), l + s - l * s)
        Dim p = 2 * l - q
        Return Color.FromArgb(HueToChannel(p, q, h + 1 / 3), HueToChannel(p, q, h), HueToChannel(p, q, h - 1 / 3))
    End Function

    Private Shared Function HueToChannel(ByVal p As Double, ByVal q As Double, ByVal t As Double) As Integer
        If t < 0 Then t += 1
        If t > 1 Then t -= 1
        Dim v As Double
        If t < 1 / 6 Then
            v = p + (q - p) * 6 * t
        ElseIf t < 1 / 2 Then
            v = q
        ElseIf t < 2 / 3 Then
            v = p + (q - p) * (2 / 3 - t) * 6
        Else
            v = p
        End If
        Return CInt(Math.Round(v * 255))
    End Function

    ''' <summary>
    ''' The colour of a hue, saturation and brightness (all 0..239); full saturation and
    ''' brightness give the primary colour of the hue, as drawn around the colour wheel.
    ''' </summary>
    Public Shared Function PrimaryColor(ByVal hue As Byte, ByVal saturation As Byte, ByVal brightness As Byte) As Color
        Dim h = (hue / 239) * 6, s = saturation / 239, v = brightness / 239
        Dim sector = CInt(Math.Floor(h)) Mod 6
        Dim f = h - Math.Floor(h)
        Dim p = v * (1 - s), q = v * (1 - s * f), t = v * (1 - s * (1 - f))
        Dim rgb = {({v, t, p}), ({q, v, p}), ({p, v, t}), ({p, q, v}), ({t, p, v}), ({v, p, q})}(sector)
        Return Color.FromArgb(CInt(Math.Round(rgb(0) * 255)), CInt(Math.Round(rgb(1) * 255)), CInt(Math.Round(rgb(2) * 255)))
    End Function

#End Region

#Region "Reflectance"

    Private Shared Function WeightedReflectance(ByVal red As Double, ByVal green As Double, ByVal blue As Double) As Double
        Return (RedWeight * red + GreenWeight * green + BlueWeight * blue) / 255
    End Function

    ''' <summary>
    ''' The reflectance of the brightest colour of this hue and saturation (its largest channel
    ''' at 255), capped at 0.99. Black can reach white.
    ''' </summary>
    Public ReadOnly Property MaxRgbReflectance As Double
        Get
            Dim max = Math.Max(_red, Math.Max(_green, _blue))
            If max = 0 Then Return MaxReflectance
            Return Math.Min(MaxReflectance, WeightedReflectance(_red, _green, _blue) * 255 / max)
        End Get
    End Property

    ''' <summary>
    ''' The share of light the surface reflects, from the weighted RGB, capped at 0.99. Setting it
    ''' scales RGB, keeping the hue and saturation, up to MaxRgbReflectance.
    ''' </summary>
    Public Property Reflectance As Double
        Get
            Return Math.Min(MaxReflectance, WeightedReflectance(_red, _green, _blue))
        End Get
        Set(value As Double)
            value = value.Bound(0, MaxRgbReflectance)
            Dim current = WeightedReflectance(_red, _green, _blue)
            If current = 0 Then
                Dim grey = CByte(Math.Round(value * 255))
                SetRgb(grey, grey, grey)
            Else
                Dim factor = value / current
                SetRgb(CByte(Math.Min(255, Math.Round(_red * factor))), CByte(Math.Min(255, Math.Round(_green * factor))), CByte(Math.Min(255, Math.Round(_blue * factor))))
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Colours are equal when their RGB, transmittance, emittance and description are; the
    ''' recent and favourite lists rely on this to skip duplicates.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other = TryCast(obj, ValrefenColor)
        Return other IsNot Nothing AndAlso other._red = _red AndAlso other._green = _green AndAlso other._blue = _blue AndAlso
            other.Transmittance = Transmittance AndAlso other.Emittance = Emittance AndAlso other.Description = Description
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Color.ToArgb()
    End Function
End Class
