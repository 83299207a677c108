Namespace CalcPoints
    ''' <summary>
    ''' Illuminance is the only member besides None.
    ''' </summary>
    Public Enum CalcPointSetType
        None
        Illuminance
    End Enum

    ''' <summary>
    ''' The aiming direction of test meters as they move from point to point.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item><see cref="Normal"/> orients the meter perpendicular to the plane containing the point.</item>
    ''' <item><see cref="Directional"/> aims toward a variable direction in 3D space.</item>
    ''' <item><see cref="HorizontalUp"/> aims the meter to the horizontal plane above the point.</item>
    ''' <item><see cref="HorizontalDown"/> aims the meter to the horizontal plane below the point.</item>
    ''' <item><see cref="VerticalNorth"/> aims the meter north at the point.</item>
    ''' <item><see cref="VerticalEast"/> aims the meter east at the point.</item>
    ''' <item><see cref="VerticalSouth"/> aims the meter south at the point.</item>
    ''' <item><see cref="VerticalWest"/> aims the meter west at the point.</item>
    ''' </list>
    ''' <see cref="None"/> is the default value.
    ''' </remarks>
    <ComponentModel.TypeConverter(GetType(EnumLocalizationConverter))>
    Public Enum CalcGridMeterAiming
        [None]
        Normal
        Directional
        HorizontalUp
        HorizontalDown
        VerticalNorth
        VerticalEast
        VerticalSouth
        VerticalWest
    End Enum

    ''' <summary>
    ''' Point sets use this enum, while calculation grid entities use CalcGridMeterAiming.
    ''' </summary>
    Public Enum CalcPointMeterAiming
        None
        Uniform
        Variable
        AtPoint
    End Enum

    ''' <summary>
    ''' None is the zero default and is separate from NotCalculated.
    ''' </summary>
    Public Enum CalcPointsStatus
        None
        NotCalculated
        Calculating
        Calculated
    End Enum

    Public Enum CalcPointsMetric
        None
        Illuminance
    End Enum
End Namespace
