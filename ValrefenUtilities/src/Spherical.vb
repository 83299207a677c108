Public Class Spherical

#Region "Constructors"
    Public Sub New(ByVal radius As Double, ByVal orient As Double, ByVal tilt As Double)
        With Me
            .Radius = radius
            .Orient = orient
            .Tilt = tilt
        End With
    End Sub
    Public Sub New(ByVal vector As Vector3)
        Direction = vector
    End Sub
    Public Sub New(ByVal spherical As Spherical)
        Radius = spherical.Radius
        Orient = spherical.Orient
        Tilt = spherical.Tilt
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Only radius is finite and can be stretched or shrunk.
    ''' </summary>
    Public Property Radius() As Double
    ''' <summary>
    ''' Equivalent to the XY Orientation.  If this is your only property changing then you aren't transforming an angle.
    ''' </summary>
    Public Property Orient() As Double
    ''' <summary>
    ''' Angle measured from the Z axis.
    ''' This should always be less than 1/2 pi radians.  If this exceeds or equals pi then it is no longer tilt and you
    ''' are reflecting the vector about the origin.
    ''' </summary>
    Public Property Tilt() As Double
    Public Property Direction() As Vector3
        Get
            ' Tilt is measured from +Z and Orient from +X in the XY plane; radius 2, orient 0,
            ' tilt pi/2 gives (2, 0, 0).
            Return New Vector3(Radius * Math.Cos(Orient) * Math.Sin(Tilt), _
                               Radius * Math.Sin(Orient) * Math.Sin(Tilt), _
                               Radius * Math.Cos(Tilt))
        End Get

        Set(ByVal value As Vector3)
            Dim vec As Vector3 = value
            Radius = Math.Sqrt(vec.X * vec.X + vec.Y * vec.Y + vec.Z * vec.Z)
            ' Atan2 keeps Orient between -pi and pi and copes with X = 0.
            Orient = Math.Atan2(vec.Y, vec.X)
            ' A zero vector gives Radius 0 and 0/0 here, so Tilt becomes NaN.
            Tilt = Math.Acos(vec.Z / Radius)
        End Set
    End Property
#End Region

End Class
