' Represents a direction as an orientation angle and a tilt angle in degrees, and converts between
' that pair and a 3D direction vector. OrientTilt and OrientTiltBackWards store the same two
' angles and build Nadir with the same formula: orientation is an azimuth in the XY plane and tilt
' is measured away from straight down (-Z). They differ only in the vector constructor, where
' OrientTiltBackWards passes X and Y to Atan2 in swapped order. OrientTiltRollSpin holds four
' angles and lazily builds a Transform3 from them, and any setter discards that cached transform.
Imports System.Xml.Serialization
Imports System.Runtime.Serialization

<DataContract(Namespace:="")>
Public Class OrientTilt

    ' orientation in degree
    Public Sub New()
        'nothing
    End Sub

    Public Sub New(orient As Double, tilt As Double)
        Me.Orient = orient
        Me.Tilt = tilt
    End Sub

    Public Sub New(value As OrientTilt)
        Me.Orient = value.Orient
        Me.Tilt = value.Tilt
    End Sub

    ''' <summary>
    ''' The vector need not be normalized, because both Atan2 calls depend only on ratios. A vector
    ''' along the Z axis has no azimuth, so Orient is fixed at 0, and Tilt is 180 for +Z and 0
    ''' otherwise.
    ''' </summary>
    Public Sub New(nadir As Vector3)
        With nadir
            If .X.AlmostEquals(0) AndAlso .Y.AlmostEquals(0) Then
                Me.Orient = 0
                If .Z > 0 Then Me.Tilt = 180 Else Me.Tilt = 0
            Else
                ' Azimuth from +X toward +Y, between -180 and 180; for example (0, 1, z) gives 90.
                Me.Orient = ValrefenUnitConversion.ToDegrees(Math.Atan2(.Y, .X))
                ' Atan2 keeps Tilt within 0..180, and a horizontal vector gets 90. Example: (1, 0, -1)
                ' gives Orient 0, Tilt 45.
                Me.Tilt = ValrefenUnitConversion.ToDegrees(Math.Atan2(Math.Sqrt(.X * .X + .Y * .Y), -.Z))
            End If
        End With
    End Sub

    <DataMember()>
    Public Property Orient As Double

    <DataMember()>
    Public Property Tilt As Double
    ''' <summary>
    ''' Unit vector that is the inverse of the vector constructor: Z is -cos(Tilt), so Tilt 0 points
    ''' along -Z. Example: Orient 0, Tilt 45 gives (0.707, 0, -0.707), the normalized (1, 0, -1).
    ''' </summary>
    Public ReadOnly Property Nadir As Vector3
        Get
            Return New Vector3(
                Math.Cos(ValrefenUnitConversion.ToRadians(Orient)) * Math.Sin(ValrefenUnitConversion.ToRadians(Tilt)),
                Math.Sin(ValrefenUnitConversion.ToRadians(Orient)) * Math.Sin(ValrefenUnitConversion.ToRadians(Tilt)),
                -Math.Cos(ValrefenUnitConversion.ToRadians(Tilt)))
        End Get
    End Property
    ''' <summary>
    ''' Opposite of Nadir; for example Tilt 0 gives (0, 0, 1).
    ''' </summary>
    Public ReadOnly Property Zenith As Vector3
        Get
            Return -Nadir
        End Get
    End Property
End Class

<DataContract(Namespace:="")>
Public Class OrientTiltBackWards

    ' orientation in degree
    Public Sub New()
        'nothing
    End Sub

    Public Sub New(orient As Double, tilt As Double)
        Me.Orient = orient
        Me.Tilt = tilt
    End Sub

    ''' <summary>
    ''' Angles are copied as they are, with no conversion between the two azimuth conventions.
    ''' </summary>
    Public Sub New(value As OrientTilt)
        Me.Orient = value.Orient
        Me.Tilt = value.Tilt
    End Sub

    Public Sub New(nadir As Vector3)
        With nadir
            If .X.AlmostEquals(0) AndAlso .Y.AlmostEquals(0) Then
                Me.Orient = 0
                If .Z > 0 Then Me.Tilt = 180 Else Me.Tilt = 0
            Else
                ' Swapped arguments measure the azimuth from +Y toward +X, so (1, 0, -1) gives
                ' Orient 90 and Tilt 45.
                Me.Orient = ValrefenUnitConversion.ToDegrees(Math.Atan2(.X, .Y))
                Me.Tilt = ValrefenUnitConversion.ToDegrees(Math.Atan2(Math.Sqrt(.X * .X + .Y * .Y), -.Z))
            End If
        End With
    End Sub


    <DataMember()>
    Public Property Orient As Double

    <DataMember()>
    Public Property Tilt As Double
    Public ReadOnly Property Nadir As Vector3
        Get
            Return New Vector3(
                Math.Cos(ValrefenUnitConversion.ToRadians(Orient)) * Math.Sin(ValrefenUnitConversion.ToRadians(Tilt)),
                Math.Sin(ValrefenUnitConversion.ToRadians(Orient)) * Math.Sin(ValrefenUnitConversion.ToRadians(Tilt)),
                -Math.Cos(ValrefenUnitConversion.ToRadians(Tilt)))
        End Get
    End Property
    Public ReadOnly Property Zenith As Vector3
        Get
            Return -Nadir
        End Get
    End Property

End Class

Public Class OrientTiltRollSpin

    Public Sub New()
        'nothing
    End Sub

    Public Sub New(orient As Double, tilt As Double, roll As Double, spin As Double)
        _Orient = orient
        _Tilt = tilt
        _Roll = roll
        _Spin = spin
    End Sub

    Private _Orient As Double
    Public Property Orient As Double
        Get
            Return _Orient
        End Get
        Set(value As Double)
            _Orient = value
            _Transform = Nothing
        End Set
    End Property

    Private _Tilt As Double
    Public Property Tilt As Double
        Get
            Return _Tilt
        End Get
        Set(value As Double)
            _Tilt = value
            _Transform = Nothing
        End Set
    End Property

    Private _Roll As Double
    Public Property Roll As Double
        Get
            Return _Roll
        End Get
        Set(value As Double)
            _Roll = value
            _Transform = Nothing
        End Set
    End Property

    Private _Spin As Double
    Public Property Spin As Double
        Get
            Return _Spin
        End Get
        Set(value As Double)
            _Spin = value
            _Transform = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Built on first read, and cleared by every angle setter so that the next read rebuilds it.
    ''' The constructor writes the backing fields directly; it needs no clearing because the cache
    ''' starts as Nothing.
    ''' </summary>
    Private _Transform As Transform3
    Public ReadOnly Property Transform As Transform3
        Get
            If _Transform Is Nothing Then
                _Transform = New Transform3
                _Transform.RotateOTRS(Me.Orient, Me.Tilt, Me.Roll, Me.Spin)
            End If
            Return _Transform
        End Get
    End Property

    ''' <summary>
    ''' Each stored angle goes through ToDegrees before being printed to three decimals, so Orient
    ''' π/2 prints as 90.000.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("({0}, {1}, {2}, {3})",
            Format(ValrefenUnitConversion.ToDegrees(Me.Orient), "0.000"),
            Format(ValrefenUnitConversion.ToDegrees(Me.Tilt), "0.000"),
            Format(ValrefenUnitConversion.ToDegrees(Me.Roll), "0.000"),
            Format(ValrefenUnitConversion.ToDegrees(Me.Spin), "0.000"))
    End Function

End Class
