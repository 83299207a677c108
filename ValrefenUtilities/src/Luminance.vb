''' <summary>
''' Represents luminance (sometimes known as "luminous density"), 
''' the physical measure of luminous intensity per unit area of light travelling in a given direction. 
''' </summary>
Public Class Luminance

    ''' <summary>
    ''' The only stored value, in candelas per square meter. Every property reads and writes this
    ''' field, so setting any unit replaces all the others.
    ''' </summary>
    Private cdm2 As Double
    Private Sub New(ByVal value As Double)
        cdm2 = value
    End Sub
    ''' <summary>
    ''' Candela(s) per square meter.
    ''' </summary>
    Public Property CandelaPerSM() As Double
        Set(ByVal value As Double)
            cdm2 = value
        End Set
        Get
            Return cdm2
        End Get
    End Property
    ''' <summary>
    ''' Lumen(s) per square meter or (which is equivalent) nit(s) and is equivalent to a candela per square meter.
    ''' </summary>
    Public Property LumensPerSM() As Double
        Set(ByVal value As Double)
            ' Divides by pi on the way in and multiplies on the way out. For example, setting 10
            ' stores about 3.18.
            cdm2 = value / Math.PI
        End Set
        Get
            Return cdm2 * Math.PI
        End Get
    End Property
    ''' <summary>
    ''' Lumens per meter.
    ''' </summary>
    Default Public Property LumensPerLM(ByVal width As Double) As Double
        Set(ByVal value As Double)
            ' The stored value is scaled by width. A width of zero on get divides a Double by
            ' zero, which gives Infinity or NaN rather than an error.
            cdm2 = (value / Math.PI) * width
        End Set
        Get
            Return (cdm2 * Math.PI) / width
        End Get
    End Property
    ''' <summary>
    ''' Lumens per square foot
    ''' </summary>
    Public Property LumensPerSF() As Double
        Set(ByVal value As Double)
            cdm2 = ValrefenUnitConversion.ToSquareFeet(value) / Math.PI
        End Set
        Get
            Return ValrefenUnitConversion.ToSquareMeters(cdm2) * Math.PI
        End Get
    End Property
    ''' <summary>
    ''' Lumens per foot
    ''' </summary>
    Public Property LumensPerLF(ByVal width As Double) As Double
        Set(ByVal value As Double)
            cdm2 = (ValrefenUnitConversion.ToFeet(value, ValrefenUnitType.Meters) / Math.PI) * width
        End Set
        Get
            Return (ValrefenUnitConversion.ToMeters(cdm2, ValrefenUnitType.Feet) * Math.PI) / width
        End Get
    End Property
End Class
