' Holds a 4x4 affine transform in homogeneous coordinates and builds it up one step at a time.
' Each scaling, translation, rotation or projection method fills a fresh matrix and premultiplies
' it onto M through the array Multiply, so each new step is applied after all earlier ones.
' Transform then maps a point as M times the column vector (x, y, z, 1). Derived values (the
' inverse, the Euler angles, and whether rotation or translation is present) are computed lazily
' and cached in fields. Every path that replaces or edits M goes through the Matrix setter or
' calls Invalidate, so those caches are cleared.
Imports System.Runtime.Serialization

<DataContract(Namespace:="")> Public Class Transform3
    ''' <summary>
    ''' Indexed (row, column). Rows 0-2 hold the linear part in columns 0-2 and the translation in
    ''' column 3. Every matrix this class builds keeps row 3 at (0, 0, 0, 1). Any array assigned
    ''' through Matrix must be at least 4x4, because all members index 0 to 3.
    ''' </summary>
    Private M(,) As Double


    ''' <summary>
    ''' Only this property is serialized, so a deserialized instance receives its values through the
    ''' setter, which also clears the caches. The getter hands out M itself, so a caller that edits
    ''' the returned array must assign it back here to run Invalidate.
    ''' </summary>
    <DataMember()> Public Property Matrix() As Double(,)
        Get
            Return M
        End Get
        Set(ByVal value As Double(,))
            M = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Each cached getter recomputes only when its field is Nothing. Skipping this after a change
    ''' to M would leave HasRotation, HasTranslation, Transform, Inverse and RotationAngles working
    ''' from the old matrix.
    ''' </summary>
    Private Sub Invalidate()
        _Inverse = Nothing
        _RotationAngles = Nothing
        _HasTranslation = Nothing
        _HasRotation = Nothing
    End Sub


    Public Sub New()
        ' An upper bound of 3 in each dimension gives the 4x4 array.
        ReDim M(3, 3)
        LoadIdentity()
    End Sub


    Public Sub New(ByVal transform As Transform3)
        ReDim M(3, 3)
        ' Array.Copy walks a two-dimensional array in row-major order and copies all 16 values, so
        ' the new instance owns its own array. Its caches start empty.
        Array.Copy(transform.M, M, transform.M.Length)
    End Sub


    Public Sub LoadIdentity()
        For I As Integer = 0 To 3
            For J As Integer = 0 To 3
                If I = J Then M(I, J) = 1 Else M(I, J) = 0
            Next J
        Next I
        Invalidate()
    End Sub


    ''' <summary>
    ''' The Row* properties read the 3x3 block transposed relative to the Column* ones. For a pure
    ''' rotation the rows are the images of the axes under the inverse. Each setter overwrites only
    ''' three entries and keeps the rest.
    ''' </summary>
    Public Property RowBasisX() As Vector3
        Get
            Return New Vector3(M(0, 0), M(0, 1), M(0, 2))
        End Get
        Set(ByVal value As Vector3)
            M(0, 0) = value.X
            M(0, 1) = value.Y
            M(0, 2) = value.Z
            Invalidate()
        End Set
    End Property


    Public Property RowBasisY() As Vector3
        Get
            Return New Vector3(M(1, 0), M(1, 1), M(1, 2))
        End Get
        Set(ByVal value As Vector3)
            M(1, 0) = value.X
            M(1, 1) = value.Y
            M(1, 2) = value.Z
            Invalidate()
        End Set
    End Property


    Public Property RowBasisZ() As Vector3
        Get
            Return New Vector3(M(2, 0), M(2, 1), M(2, 2))
        End Get
        Set(ByVal value As Vector3)
            M(2, 0) = value.X
            M(2, 1) = value.Y
            M(2, 2) = value.Z
            Invalidate()
        End Set
    End Property


    ''' <summary>
    ''' This is the image of the unit x axis under the linear part, with translation ignored. For
    ''' example, after RotateZ(π/2) on identity it reads about (0, 1, 0).
    ''' </summary>
    Public Property ColumnBasisX() As Vector3
        Get
            Return New Vector3(M(0, 0), M(1, 0), M(2, 0))
        End Get
        Set(ByVal value As Vector3)
            M(0, 0) = value.X
            M(1, 0) = value.Y
            M(2, 0) = value.Z
            Invalidate()
        End Set
    End Property


    Public Property ColumnBasisY() As Vector3
        Get
            Return New Vector3(M(0, 1), M(1, 1), M(2, 1))
        End Get
        Set(ByVal value As Vector3)
            M(0, 1) = value.X
            M(1, 1) = value.Y
            M(2, 1) = value.Z
            Invalidate()
        End Set
    End Property


    Public Property ColumnBasisZ() As Vector3
        Get
            Return New Vector3(M(0, 2), M(1, 2), M(2, 2))
        End Get
        Set(ByVal value As Vector3)
            M(0, 2) = value.X
            M(1, 2) = value.Y
            M(2, 2) = value.Z
            Invalidate()
        End Set
    End Property


    ''' <summary>
    ''' This is where the origin is mapped to.
    ''' </summary>
    Public Property Translation() As Vector3
        Get
            Return New Vector3(M(0, 3), M(1, 3), M(2, 3))
        End Get
        Set(ByVal value As Vector3)
            M(0, 3) = value.X
            M(1, 3) = value.Y
            M(2, 3) = value.Z
            Invalidate()
        End Set
    End Property


    Private _HasTranslation As Boolean?
    Public ReadOnly Property HasTranslation() As Boolean
        Get
            ' The Boolean? stays empty until first read, and Invalidate resets it. The comparison
            ' is exact, so any nonzero residue counts as translation.
            If Not _HasTranslation.HasValue Then
                If (M(0, 3) <> 0) OrElse (M(1, 3) <> 0) OrElse (M(2, 3) <> 0) Then
                    _HasTranslation = True
                Else
                    _HasTranslation = False
                End If
            End If

            Return _HasTranslation.Value
        End Get
    End Property


    Private _HasRotation As Boolean?
    Public ReadOnly Property HasRotation() As Boolean
        Get
            If Not _HasRotation.HasValue Then
                ' True whenever the 3x3 block differs in any way from identity, compared exactly.
                ' Scaling, projection, and roundoff all count, such as rotating by 2π, which
                ' leaves Math.Sin at about -2.4e-16.
                If (M(0, 0) <> 1) OrElse (M(1, 1) <> 1) OrElse (M(2, 2) <> 1) _
                OrElse (M(0, 1) <> 0) OrElse (M(1, 0) <> 0) OrElse (M(0, 2) <> 0) _
                OrElse (M(2, 0) <> 0) OrElse (M(1, 2) <> 0) OrElse (M(2, 1) <> 0) Then
                    _HasRotation = True
                Else
                    _HasRotation = False
                End If
            End If

            Return _HasRotation.Value
        End Get
    End Property


    Public ReadOnly Property IsIdentity() As Boolean
        Get
            ' Row 3 is not examined; only the 3x3 block and the translation column are.
            Return Not (HasTranslation OrElse HasRotation)
        End Get
    End Property


    Public Sub Scale(ByVal scaling As Vector3)
        ' Returns early only when all three factors are exactly 1. Scaling is about the world
        ' origin and applies after earlier steps, so it also scales an existing translation:
        ' Translate((1,0,0)) followed by Scale(2) sends the origin to (2, 0, 0).
        If (Not (scaling.X = 1) OrElse Not (scaling.Y = 1) OrElse (Not scaling.Z = 1)) Then
            Dim matrix(3, 3) As Double
            matrix(0, 0) = scaling.X
            matrix(1, 1) = scaling.Y
            matrix(2, 2) = scaling.Z
            matrix(3, 3) = 1
            Me.Matrix = Multiply(matrix, M)
        End If
    End Sub


    Public Sub Scale(ByVal scaling As Double)
        If (scaling <> 1) Then
            Dim matrix(3, 3) As Double
            matrix(0, 0) = scaling
            matrix(1, 1) = scaling
            matrix(2, 2) = scaling
            matrix(3, 3) = 1
            Me.Matrix = Multiply(matrix, M)
        End If
    End Sub


    ''' <summary>
    ''' Unlike Scale, there is no early exit, so a zero vector still performs a multiply and clears
    ''' the caches. Example: on identity, Translate((1,2,3)) maps (0, 0, 0) to (1, 2, 3).
    ''' </summary>
    Public Sub Translate(ByVal translation As Vector3)
        Dim matrix(3, 3) As Double
        matrix(0, 0) = 1
        matrix(1, 1) = 1
        matrix(2, 2) = 1
        matrix(3, 3) = 1
        matrix(0, 3) = translation.X
        matrix(1, 3) = translation.Y
        matrix(2, 3) = translation.Z
        Me.Matrix = Multiply(matrix, M)
    End Sub


    Public Sub Translate(ByVal fromPoint As Vector3, ByVal toPoint As Vector3)
        ' The translation that carries fromPoint onto toPoint.
        Translate(toPoint - fromPoint)
    End Sub

    Public Sub TranslateToOrigin(ByVal position As Vector3)
        ' Shifts space so that position lands on the origin.
        Translate(-position)
    End Sub


    Public Sub RotateX(ByVal radianAngle As Double)
        RotateX(Math.Cos(radianAngle), Math.Sin(radianAngle))
    End Sub


    Public Sub RotateY(ByVal radianAngle As Double)
        RotateY(Math.Cos(radianAngle), Math.Sin(radianAngle))
    End Sub


    Public Sub RotateZ(ByVal radianAngle As Double)
        RotateZ(Math.Cos(radianAngle), Math.Sin(radianAngle))
    End Sub


    Public Sub RotateAxis(ByVal axis As Vector3, ByVal radianAngle As Double)
        RotateAxis(axis, Math.Cos(radianAngle), Math.Sin(radianAngle))
    End Sub


    ''' <summary>
    ''' Taking cos and sin directly lets callers reuse precomputed values. Nothing checks that they
    ''' come from one angle, and a pair whose squares don't sum to 1 also scales. Example: cos 0,
    ''' sin 1 maps (0, 1, 0) to (0, 0, 1).
    ''' </summary>
    Public Sub RotateX(ByVal cos As Double, ByVal sin As Double)
        Dim matrix(3, 3) As Double
        matrix(0, 0) = 1
        matrix(1, 1) = cos
        matrix(2, 1) = sin
        matrix(1, 2) = -sin
        matrix(2, 2) = cos
        matrix(3, 3) = 1
        Me.Matrix = Multiply(matrix, M)
    End Sub


    ''' <summary>
    ''' The sin signs are mirrored relative to RotateX and RotateZ, so with cos 0, sin 1 this maps
    ''' (1, 0, 0) to (0, 0, -1).
    ''' </summary>
    Public Sub RotateY(ByVal cos As Double, ByVal sin As Double)
        Dim matrix(3, 3) As Double
        matrix(0, 0) = cos
        matrix(2, 0) = -sin
        matrix(1, 1) = 1
        matrix(0, 2) = sin
        matrix(2, 2) = cos
        matrix(3, 3) = 1
        Me.Matrix = Multiply(matrix, M)
    End Sub


    ''' <summary>
    ''' With cos 0, sin 1 this maps (1, 0, 0) to (0, 1, 0).
    ''' </summary>
    Public Sub RotateZ(ByVal cos As Double, ByVal sin As Double)
        Dim matrix(3, 3) As Double
        matrix(0, 0) = cos
        matrix(1, 0) = sin
        matrix(0, 1) = -sin
        matrix(1, 1) = cos
        matrix(2, 2) = 1
        matrix(3, 3) = 1
        Me.Matrix = Multiply(matrix, M)
    End Sub


    ''' <summary>
    ''' Axis-angle rotation about a line through the origin. The axis is used as given and must
    ''' already be unit length, or the block is distorted. With axis (0, 0, 1) the entries reduce
    ''' exactly to RotateZ's.
    ''' </summary>
    Public Sub RotateAxis(ByVal axis As Vector3, ByVal cos As Double, ByVal sin As Double)
        Dim matrix(3, 3) As Double
        matrix(0, 0) = cos + (axis.X ^ 2) * (1 - cos)
        matrix(1, 0) = axis.X * axis.Y * (1 - cos) + axis.Z * sin
        matrix(2, 0) = axis.X * axis.Z * (1 - cos) - axis.Y * sin
        matrix(0, 1) = axis.X * axis.Y * (1 - cos) - axis.Z * sin
        matrix(1, 1) = cos + (axis.Y ^ 2) * (1 - cos)
        matrix(2, 1) = axis.Y * axis.Z * (1 - cos) + axis.X * sin
        matrix(0, 2) = axis.X * axis.Z * (1 - cos) + axis.Y * sin
        matrix(1, 2) = axis.Y * axis.Z * (1 - cos) - axis.X * sin
        matrix(2, 2) = cos + (axis.Z ^ 2) * (1 - cos)
        matrix(3, 3) = 1
        Me.Matrix = Multiply(matrix, M)
    End Sub


    Public Sub Rotate(ByVal point As Vector3, ByVal axis As Vector3, ByVal radianAngle As Double)
        Rotate(point, axis, Math.Cos(radianAngle), Math.Sin(radianAngle))
    End Sub


    Public Sub Rotate(ByVal point As Vector3, ByVal axis As Vector3, ByVal cos As Double, ByVal sin As Double)
        ' Normalized here, so unlike RotateAxis any nonzero length works.
        axis.Normalize()

        Dim px As Double = point.X
        Dim py As Double = point.Y
        Dim pz As Double = point.Z

        Dim u As Double = axis.X
        Dim v As Double = axis.Y
        Dim w As Double = axis.Z

        Dim uu As Double = u * u
        Dim uv As Double = u * v
        Dim uw As Double = u * w
        Dim vv As Double = v * v
        Dim vw As Double = v * w
        Dim ww As Double = w * w

        Dim pxU As Double = px * u
        Dim pxV As Double = px * v
        Dim pxW As Double = px * w
        Dim pyU As Double = py * u
        Dim pyV As Double = py * v
        Dim pyW As Double = py * w
        Dim pzU As Double = pz * u
        Dim pzV As Double = pz * v
        Dim pzW As Double = pz * w

        ' This is the RotateAxis block written as uu + (vv + ww)·cos, which equals cos + uu·(1 -
        ' cos) once u² + v² + w² = 1.
        Dim matrix(3, 3) As Double
        matrix(0, 0) = uu + (vv + ww) * cos
        matrix(1, 0) = uv * (1.0 - cos) + w * sin
        matrix(2, 0) = uw * (1.0 - cos) - v * sin
        matrix(0, 1) = uv * (1.0 - cos) - w * sin
        matrix(1, 1) = vv + (uu + ww) * cos
        matrix(2, 1) = vw * (1.0 - cos) + u * sin
        matrix(0, 2) = uw * (1.0 - cos) + v * sin
        matrix(1, 2) = vw * (1.0 - cos) - u * sin
        matrix(2, 2) = ww + (uu + vv) * cos
        ' The translation column equals point minus R·point, which keeps point fixed. Example:
        ' point (1,0,0), axis z, cos 0, sin 1 gives column (1, -1, 0), so point maps to (0,1,0) +
        ' (1,-1,0) = (1, 0, 0).
        matrix(0, 3) = (px * (vv + ww) - u * (pyV + pzW)) * (1.0 - cos) + (pyW - pzV) * sin
        matrix(1, 3) = (py * (uu + ww) - v * (pxU + pzW)) * (1.0 - cos) + (pzU - pxW) * sin
        matrix(2, 3) = (pz * (uu + vv) - w * (pxU + pyV)) * (1.0 - cos) + (pxV - pyU) * sin
        matrix(3, 3) = 1

        Me.Matrix = Multiply(matrix, M)
    End Sub


    Public Sub RotateToUnitZ(ByVal v As Vector3)
        Dim angle As Double = Vector3.Angle(v, Vector3.UnitZ)

        ' Already pointing along +Z; there is nothing to rotate.
        If (AlmostEquals(angle, 0)) Then
            Exit Sub
        End If

        Dim axis As Vector3
        ' At a half turn the cross product is zero. Any axis perpendicular to Z works, and UnitX
        ' is one.
        If (AlmostEquals(angle, Math.PI)) Then
            axis = Vector3.UnitX
        Else
            ' Turning by the positive angle about v × Z swings v onto Z. Example: v = (1,0,0)
            ' gives axis (0, -1, 0) and angle π/2, which carries (1,0,0) to (0,0,1).
            axis = Vector3.CrossProduct(v, Vector3.UnitZ)
            axis.Normalize()
        End If

        Me.RotateAxis(axis, angle)
    End Sub


    Public Sub RotateToXYPlane(ByVal normal As Vector3, ByVal origin As Vector3)
        ' Built in a separate transform so its rotation and translation are combined first, then
        ' joined to M as one step.
        Dim t As New Transform3()
        t.RotateAlign(normal, Vector3.UnitZ)

        ' Called before t has any translation, so origin passes through the alignment rotation
        ' only. TranslateToOrigin then shifts that rotated point to the world origin, which leaves
        ' the plane on z = 0.
        origin.Transform(t)
        t.TranslateToOrigin(origin)

        ' Same effect as PreMultiply(t); t.M is reachable because it is the same class.
        Me.Matrix = Multiply(t.M, M)
    End Sub


    Public Sub RotateAlign(ByVal vectorToAlign As Vector3, ByVal vectorToAlignWith As Vector3)
        ' Unit vectors make the angle and axis independent of input lengths.
        Dim v1 As Vector3 = vectorToAlign.UnitVector()
        Dim v2 As Vector3 = vectorToAlignWith.UnitVector()

        Dim angle As Double = Vector3.Angle(v1, v2)

        If (AlmostEquals(angle, 0)) Then
            Exit Sub
        End If

        Dim axis As Vector3
        If (AlmostEquals(angle, Math.PI)) Then
            ' For opposite vectors the cross product vanishes, so a perpendicular axis is built
            ' from v1's spherical angles. Raising the elevation by a right angle gives (-sin e·cos
            ' p, -sin e·sin p, cos e), whose dot product with v1 is zero. Example: v1 = (1,0,0)
            ' yields axis (0, 0, 1).
            Dim magnitude As Double = v1.Magnitude
            Dim polarAngle As Double = Math.Atan2(v1.Y, v1.X)
            Dim azimuthalAngle As Double = Math.Asin(v1.Z / magnitude)
            azimuthalAngle += ToRadians(90)
            axis = New Vector3(magnitude * Math.Cos(azimuthalAngle) * Math.Cos(polarAngle), magnitude * Math.Cos(azimuthalAngle) * Math.Sin(polarAngle), magnitude * Math.Sin(azimuthalAngle))
        Else
            ' Perpendicular to both vectors. Rotating by the positive angle about it turns v1 onto
            ' v2, as in RotateToUnitZ.
            axis = Vector3.CrossProduct(v1, v2)
            axis.Normalize()
        End If

        Me.RotateAxis(axis, angle)
    End Sub

    ''' <summary>
    ''' Builds the whole 3x3 block from four angles. All zeros give identity. Spin alone gives
    ''' RotateZ(spin), and tilt alone gives RotateY(-tilt). Column 2, the image of the z axis, does
    ''' not depend on spin, so spin turns about the body's own z before orient, tilt and roll set
    ''' where that axis points.
    ''' </summary>
    Public Sub RotateOTRS(ByVal orient As Double, ByVal tilt As Double, ByVal roll As Double, ByVal spin As Double)
        Dim sa As Double = Math.Sin(orient)
        Dim ca As Double = Math.Cos(orient)
        Dim st As Double = Math.Sin(tilt)
        Dim ct As Double = Math.Cos(tilt)
        Dim sr As Double = Math.Sin(roll)
        Dim cr As Double = Math.Cos(roll)
        Dim ss As Double = Math.Sin(spin)
        Dim cs As Double = Math.Cos(spin)

        Dim matrix(3, 3) As Double
        matrix(0, 0) = ((ca * ct) * cs) + (((-sa * cr) - ((ca * st) * sr)) * ss)
        matrix(1, 0) = ((sa * ct) * cs) + (((ca * cr) - ((sa * st) * sr)) * ss)
        matrix(2, 0) = (st * cs) + ((ct * sr) * ss)
        matrix(0, 1) = -((ca * ct) * ss) + (((-sa * cr) - ((ca * st) * sr)) * cs)
        matrix(1, 1) = -((sa * ct) * ss) + (((ca * cr) - ((sa * st) * sr)) * cs)
        matrix(2, 1) = -(st * ss) + ((ct * sr) * cs)
        matrix(0, 2) = (sa * sr) - ((ca * st) * cr)
        matrix(1, 2) = -(ca * sr) - ((sa * st) * cr)
        matrix(2, 2) = ct * cr
        matrix(3, 3) = 1

        Me.Matrix = Multiply(matrix, M)
    End Sub


    Public Sub ProjectOntoPlane(ByVal planeUnitNormal As Vector3, ByVal anyPointOnPlane As Vector3, ByVal projectionDirection As Vector3)
        ' The plane is n·x + d = 0, with d taken from the given point. k measures how steeply the
        ' direction meets the plane; if k is 0 the direction is parallel, and Double division
        ' yields infinities or NaN rather than an exception.
        Dim d As Double = -Vector3.DotProduct(planeUnitNormal, anyPointOnPlane)
        Dim k As Double = Vector3.DotProduct(planeUnitNormal, projectionDirection)
        Dim matrix(3, 3) As Double
        ' Entry (i, j) is δij - dir_i·n_j/k, and column 3 is -d·dir/k, so x' = x - dir·(n·x + d)/k
        ' slides each point along dir onto the plane. Example: n = (0,0,1), point (0,0,5), dir
        ' (0,0,1) sends any z to 5.
        matrix(0, 0) = 1 - planeUnitNormal.X * projectionDirection.X / k
        matrix(1, 0) = 0 - planeUnitNormal.X * projectionDirection.Y / k
        matrix(2, 0) = 0 - planeUnitNormal.X * projectionDirection.Z / k
        matrix(0, 1) = 0 - planeUnitNormal.Y * projectionDirection.X / k
        matrix(1, 1) = 1 - planeUnitNormal.Y * projectionDirection.Y / k
        matrix(2, 1) = 0 - planeUnitNormal.Y * projectionDirection.Z / k
        matrix(0, 2) = 0 - planeUnitNormal.Z * projectionDirection.X / k
        matrix(1, 2) = 0 - planeUnitNormal.Z * projectionDirection.Y / k
        matrix(2, 2) = 1 - planeUnitNormal.Z * projectionDirection.Z / k
        matrix(0, 3) = 0 - d * projectionDirection.X / k
        matrix(1, 3) = 0 - d * projectionDirection.Y / k
        matrix(2, 3) = 0 - d * projectionDirection.Z / k
        matrix(3, 3) = 1
        Me.Matrix = Multiply(matrix, M)
    End Sub


    Public Sub ProjectOntoPlane(ByVal planeUnitNormal As Vector3, ByVal anyPointOnPlane As Vector3)
        ' Here k is the plane offset -n·p. The result is orthogonal projection, x' = x - n·(n·x +
        ' k), which is why the 3x3 block is symmetric and only its lower half is computed. The
        ' normal must be unit length. Example: n = (0,0,1), point (0,0,5) sends (3,4,9) to
        ' (3,4,5).
        Dim k As Double = (-Vector3.DotProduct(planeUnitNormal, anyPointOnPlane))
        Dim matrix(3, 3) As Double
        matrix(0, 0) = 1 - planeUnitNormal.X * planeUnitNormal.X
        matrix(1, 0) = 0 - planeUnitNormal.Y * planeUnitNormal.X
        matrix(2, 0) = 0 - planeUnitNormal.Z * planeUnitNormal.X
        matrix(0, 1) = matrix(1, 0)
        matrix(1, 1) = 1 - planeUnitNormal.Y * planeUnitNormal.Y
        matrix(2, 1) = 0 - planeUnitNormal.Z * planeUnitNormal.Y
        matrix(0, 2) = matrix(2, 0)
        matrix(1, 2) = matrix(2, 1)
        matrix(2, 2) = 1 - planeUnitNormal.Z * planeUnitNormal.Z
        matrix(0, 3) = -k * planeUnitNormal.X
        matrix(1, 3) = -k * planeUnitNormal.Y
        matrix(2, 3) = -k * planeUnitNormal.Z
        matrix(3, 3) = 1
        Me.Matrix = Multiply(matrix, M)
    End Sub


    Private _RotationAngles As Vector3
    Public ReadOnly Property RotationAngles() As Vector3
        Get
            ' Valid when M equals RotateZ(z), then RotateY(y), then RotateX(x) applied to
            ' identity: M(0,2) is then sin y, and the atan2 pairs give x and z. At y = ±π/2 both
            ' atan2 arguments are zero, so x and z are no longer separable. Scaling or roundoff
            ' pushing |M(0,2)| above 1 makes Math.Asin return NaN.
            If (_RotationAngles Is Nothing) Then
                'x = roll/bank
                'y = pitch/attitude/elevation
                'z = yaw/heading
                _RotationAngles = New Vector3(Math.Atan2(-M(1, 2), M(2, 2)), _
                    Math.Asin(M(0, 2)), _
                    Math.Atan2(-M(0, 1), M(0, 0)))
            End If
            Return _RotationAngles
        End Get
    End Property


    ''' <summary>
    ''' t is applied after the current transform: Transform(v) afterwards gives t applied to M·v.
    ''' </summary>
    Public Sub PreMultiply(ByVal t As Transform3)
        Me.Matrix = Multiply(t.M, M)
    End Sub


    ''' <summary>
    ''' t is applied before the current transform: afterwards M acts on t·v.
    ''' </summary>
    Public Sub PostMultiply(ByVal t As Transform3)
        Me.Matrix = Multiply(M, t.M)
    End Sub


    ''' <summary>
    ''' UBound returns upper indices (3 for every matrix here), so compatibility compares A's last
    ''' column index with B's last row index. The product goes into a new array, so callers can pass
    ''' M as an operand and assign the result back to Matrix without overwriting entries still being
    ''' read.
    ''' </summary>
    Private Function Multiply(ByRef matrixA(,) As Double, ByRef matrixB(,) As Double) As Double(,)
        Dim intARows As Integer = UBound(matrixA, 1)
        Dim intACols As Integer = UBound(matrixA, 2)
        Dim intBRows As Integer = UBound(matrixB, 1)
        Dim intBCols As Integer = UBound(matrixB, 2)

        'are they compatible?
        If (intACols = intBRows) Then
            'create an array to hold results
            Dim dblResult(intARows, intBCols) As Double

            'multiply matrices
            For intRow As Integer = 0 To intARows
                For intCol As Integer = 0 To intBCols
                    'initialise result
                    dblResult(intRow, intCol) = 0

                    'loop through columns
                    For intSpot As Integer = 0 To intACols
                        dblResult(intRow, intCol) = dblResult(intRow, intCol) + _
                            matrixA(intRow, intSpot) * matrixB(intSpot, intCol)
                    Next
                Next
            Next

            'return result
            Return dblResult
        Else
            Throw New Exception("Matrices cannot be multiplied.  Matrix dimensions are not compatible.")
        End If
    End Function


    ''' <summary>
    ''' Scales all 16 entries, row 3 included; it is used only to divide the adjugate by the
    ''' determinant.
    ''' </summary>
    Private Sub Multiply(ByVal value As Double)
        For I As Integer = 0 To 3
            For J As Integer = 0 To 3
                M(I, J) *= value
            Next
        Next

        Invalidate()
    End Sub


    Public Function Transform(ByVal v As Vector3) As Vector3
        ' The cached flags select the cheapest branch. When HasRotation is false the 3x3 block is
        ' exactly identity, and when HasTranslation is false column 3 is zero, so the result
        ' matches the full product. Row 3 is never read, so there is no divide by w.
        Return Transform(v, HasRotation, HasTranslation)
    End Function


    ''' <summary>
    ''' Passing translate False applies only the linear part, as for directions. The translate-only
    ''' branch ignores the 3x3 block even when it is not identity.
    ''' </summary>
    Public Function Transform(ByVal v As Vector3, ByVal rotate As Boolean, ByVal translate As Boolean) As Vector3
        Dim result As New Vector3()
        If (rotate AndAlso translate) Then
            result.X = v.X * M(0, 0) + v.Y * M(0, 1) + v.Z * M(0, 2) + M(0, 3)
            result.Y = v.X * M(1, 0) + v.Y * M(1, 1) + v.Z * M(1, 2) + M(1, 3)
            result.Z = v.X * M(2, 0) + v.Y * M(2, 1) + v.Z * M(2, 2) + M(2, 3)
        ElseIf (rotate) Then
            result.X = v.X * M(0, 0) + v.Y * M(0, 1) + v.Z * M(0, 2)
            result.Y = v.X * M(1, 0) + v.Y * M(1, 1) + v.Z * M(1, 2)
            result.Z = v.X * M(2, 0) + v.Y * M(2, 1) + v.Z * M(2, 2)
        ElseIf (translate) Then
            result.X = v.X + M(0, 3)
            result.Y = v.Y + M(1, 3)
            result.Z = v.Z + M(2, 3)
        Else
            result.X = v.X
            result.Y = v.Y
            result.Z = v.Z
        End If
        Return result
    End Function


    Private _Inverse As Transform3
    Public ReadOnly Property Inverse() As Transform3
        Get
            ' The same cached object is returned until M changes through a path that calls
            ' Invalidate.
            If (_Inverse Is Nothing) Then
                _Inverse = CalculateInverse()
            End If
            Return _Inverse
        End Get
    End Property

    Private Function CalculateInverse() As Transform3
        Dim result As New Transform3
        With result
            ' Each entry is a cofactor of M, stored transposed (the adjugate), written over the
            ' identity that result started with.
            .M(0, 0) = M(1, 2) * M(2, 3) * M(3, 1) - M(1, 3) * M(2, 2) * M(3, 1) + M(1, 3) * M(2, 1) * M(3, 2) _
                - M(1, 1) * M(2, 3) * M(3, 2) - M(1, 2) * M(2, 1) * M(3, 3) + M(1, 1) * M(2, 2) * M(3, 3)
            .M(0, 1) = M(0, 3) * M(2, 2) * M(3, 1) - M(0, 2) * M(2, 3) * M(3, 1) - M(0, 3) * M(2, 1) * M(3, 2) _
                + M(0, 1) * M(2, 3) * M(3, 2) + M(0, 2) * M(2, 1) * M(3, 3) - M(0, 1) * M(2, 2) * M(3, 3)
            .M(0, 2) = M(0, 2) * M(1, 3) * M(3, 1) - M(0, 3) * M(1, 2) * M(3, 1) + M(0, 3) * M(1, 1) * M(3, 2) _
                - M(0, 1) * M(1, 3) * M(3, 2) - M(0, 2) * M(1, 1) * M(3, 3) + M(0, 1) * M(1, 2) * M(3, 3)
            .M(0, 3) = M(0, 3) * M(1, 2) * M(2, 1) - M(0, 2) * M(1, 3) * M(2, 1) - M(0, 3) * M(1, 1) * M(2, 2) _
                + M(0, 1) * M(1, 3) * M(2, 2) + M(0, 2) * M(1, 1) * M(2, 3) - M(0, 1) * M(1, 2) * M(2, 3)
            .M(1, 0) = M(1, 3) * M(2, 2) * M(3, 0) - M(1, 2) * M(2, 3) * M(3, 0) - M(1, 3) * M(2, 0) * M(3, 2) _
                + M(1, 0) * M(2, 3) * M(3, 2) + M(1, 2) * M(2, 0) * M(3, 3) - M(1, 0) * M(2, 2) * M(3, 3)
            .M(1, 1) = M(0, 2) * M(2, 3) * M(3, 0) - M(0, 3) * M(2, 2) * M(3, 0) + M(0, 3) * M(2, 0) * M(3, 2) _
                - M(0, 0) * M(2, 3) * M(3, 2) - M(0, 2) * M(2, 0) * M(3, 3) + M(0, 0) * M(2, 2) * M(3, 3)
            .M(1, 2) = M(0, 3) * M(1, 2) * M(3, 0) - M(0, 2) * M(1, 3) * M(3, 0) - M(0, 3) * M(1, 0) * M(3, 2) _
                + M(0, 0) * M(1, 3) * M(3, 2) + M(0, 2) * M(1, 0) * M(3, 3) - M(0, 0) * M(1, 2) * M(3, 3)
            .M(1, 3) = M(0, 2) * M(1, 3) * M(2, 0) - M(0, 3) * M(1, 2) * M(2, 0) + M(0, 3) * M(1, 0) * M(2, 2) _
                - M(0, 0) * M(1, 3) * M(2, 2) - M(0, 2) * M(1, 0) * M(2, 3) + M(0, 0) * M(1, 2) * M(2, 3)
            .M(2, 0) = M(1, 1) * M(2, 3) * M(3, 0) - M(1, 3) * M(2, 1) * M(3, 0) + M(1, 3) * M(2, 0) * M(3, 1) _
                - M(1, 0) * M(2, 3) * M(3, 1) - M(1, 1) * M(2, 0) * M(3, 3) + M(1, 0) * M(2, 1) * M(3, 3)
            .M(2, 1) = M(0, 3) * M(2, 1) * M(3, 0) - M(0, 1) * M(2, 3) * M(3, 0) - M(0, 3) * M(2, 0) * M(3, 1) _
                + M(0, 0) * M(2, 3) * M(3, 1) + M(0, 1) * M(2, 0) * M(3, 3) - M(0, 0) * M(2, 1) * M(3, 3)
            .M(2, 2) = M(0, 1) * M(1, 3) * M(3, 0) - M(0, 3) * M(1, 1) * M(3, 0) + M(0, 3) * M(1, 0) * M(3, 1) _
                - M(0, 0) * M(1, 3) * M(3, 1) - M(0, 1) * M(1, 0) * M(3, 3) + M(0, 0) * M(1, 1) * M(3, 3)
            .M(2, 3) = M(0, 3) * M(1, 1) * M(2, 0) - M(0, 1) * M(1, 3) * M(2, 0) - M(0, 3) * M(1, 0) * M(2, 1) _
                + M(0, 0) * M(1, 3) * M(2, 1) + M(0, 1) * M(1, 0) * M(2, 3) - M(0, 0) * M(1, 1) * M(2, 3)
            .M(3, 0) = M(1, 2) * M(2, 1) * M(3, 0) - M(1, 1) * M(2, 2) * M(3, 0) - M(1, 2) * M(2, 0) * M(3, 1) _
                + M(1, 0) * M(2, 2) * M(3, 1) + M(1, 1) * M(2, 0) * M(3, 2) - M(1, 0) * M(2, 1) * M(3, 2)
            .M(3, 1) = M(0, 1) * M(2, 2) * M(3, 0) - M(0, 2) * M(2, 1) * M(3, 0) + M(0, 2) * M(2, 0) * M(3, 1) _
                - M(0, 0) * M(2, 2) * M(3, 1) - M(0, 1) * M(2, 0) * M(3, 2) + M(0, 0) * M(2, 1) * M(3, 2)
            .M(3, 2) = M(0, 2) * M(1, 1) * M(3, 0) - M(0, 1) * M(1, 2) * M(3, 0) - M(0, 2) * M(1, 0) * M(3, 1) _
                + M(0, 0) * M(1, 2) * M(3, 1) + M(0, 1) * M(1, 0) * M(3, 2) - M(0, 0) * M(1, 1) * M(3, 2)
            .M(3, 3) = M(0, 1) * M(1, 2) * M(2, 0) - M(0, 2) * M(1, 1) * M(2, 0) + M(0, 2) * M(1, 0) * M(2, 1) _
                - M(0, 0) * M(1, 2) * M(2, 1) - M(0, 1) * M(1, 0) * M(2, 2) + M(0, 0) * M(1, 1) * M(2, 2)

            ' Dividing the adjugate by the determinant completes the inverse, and Multiply clears
            ' result's caches. Example: a pure translation (1,2,3) has determinant 1, and its
            ' inverse column 3 becomes (-1, -2, -3). A zero determinant gives 1/0 = Infinity,
            ' filling the result with infinities or NaN.
            .Multiply(1 / Determinant())
        End With
        Return result
    End Function


    ''' <summary>
    ''' Full 24-term expansion of the 4x4 determinant. With row 3 at (0, 0, 0, 1) it reduces to the
    ''' 3x3 block's determinant; Scale(2) on identity gives 8.
    ''' </summary>
    Private Function Determinant() As Double
        Return M(0, 3) * M(1, 2) * M(2, 1) * M(3, 0) - M(0, 2) * M(1, 3) * M(2, 1) * M(3, 0) _
            - M(0, 3) * M(1, 1) * M(2, 2) * M(3, 0) + M(0, 1) * M(1, 3) * M(2, 2) * M(3, 0) _
            + M(0, 2) * M(1, 1) * M(2, 3) * M(3, 0) - M(0, 1) * M(1, 2) * M(2, 3) * M(3, 0) _
            - M(0, 3) * M(1, 2) * M(2, 0) * M(3, 1) + M(0, 2) * M(1, 3) * M(2, 0) * M(3, 1) _
            + M(0, 3) * M(1, 0) * M(2, 2) * M(3, 1) - M(0, 0) * M(1, 3) * M(2, 2) * M(3, 1) _
            - M(0, 2) * M(1, 0) * M(2, 3) * M(3, 1) + M(0, 0) * M(1, 2) * M(2, 3) * M(3, 1) _
            + M(0, 3) * M(1, 1) * M(2, 0) * M(3, 2) - M(0, 1) * M(1, 3) * M(2, 0) * M(3, 2) _
            - M(0, 3) * M(1, 0) * M(2, 1) * M(3, 2) + M(0, 0) * M(1, 3) * M(2, 1) * M(3, 2) _
            + M(0, 1) * M(1, 0) * M(2, 3) * M(3, 2) - M(0, 0) * M(1, 1) * M(2, 3) * M(3, 2) _
            - M(0, 2) * M(1, 1) * M(2, 0) * M(3, 3) + M(0, 1) * M(1, 2) * M(2, 0) * M(3, 3) _
            + M(0, 2) * M(1, 0) * M(2, 1) * M(3, 3) - M(0, 0) * M(1, 2) * M(2, 1) * M(3, 3) _
            - M(0, 1) * M(1, 0) * M(2, 2) * M(3, 3) + M(0, 0) * M(1, 1) * M(2, 2) * M(3, 3)
    End Function

    ''' <summary>
    ''' Each factory starts from identity, so the result holds just that one operation.
    ''' </summary>
    Public Shared Function CreateRotation(ByVal point As Vector3, ByVal axis As Vector3, ByVal radianAngle As Double) As Transform3
        Dim t As New Transform3
        t.Rotate(point, axis, radianAngle)
        Return t
    End Function

    Public Shared Function CreateRotation(ByVal orient As Double, ByVal tilt As Double, ByVal roll As Double, ByVal spin As Double) As Transform3
        Dim t As New Transform3
        t.RotateOTRS(orient, tilt, roll, spin)
        Return t
    End Function

    Public Shared Function CreateTranslation(ByVal translation As Vector3) As Transform3
        Dim t As New Transform3
        t.Translate(translation)
        Return t
    End Function

End Class
