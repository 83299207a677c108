' Builds a regular planar grid of calculation points over a Region3 surface and keeps per-mode
' results, statuses and timestamps for it. CreateCalcPoints moves Geometry into a local frame
' taken from the cached Transform (normal on Z, longest edge on X, then Rotation), buffers it by
' BoundaryOffset, lays out a U/V lattice from Origin, the spacings and the offsets, keeps the
' points the buffered region contains, then maps everything back and stores the set under the
' current Mode. Status, CalculatedUtc and CalcPoints route to a Default or an Emergency backing
' property according to Mode. Most grid setters call ResetStatus, so an enabled grid returns to
' NotCalculated, and MeterAiming drives the meter direction through UpdateOrientTilt.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports Valrefen.Utilities.Aspects
Imports Valrefen.Utilities.ValrefenMath.ValrefenMath

Namespace CalcPoints

    ''' <summary>
    ''' Regularly spaced grid with each point representing an area.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    <DataContract(Namespace:="")>
    <ValrefenNotifyPropertyChanged()>
    Public Class PlanarCalcPointGrid
        Implements ICalcPointsEntity,
                   ICalcPointsUV

        ''' <summary>
        ''' Leaves every setting at its field default: spacing 2 by 2 and locked, Center on, Normal
        ''' aiming, Enabled.
        ''' </summary>
        Public Sub New()
            Call MyBase.New()
        End Sub
        ''' <summary>
        ''' Sets only Name and Metric; Metric later decides which point type CreateCalcPoints
        ''' builds, and only Illuminance is accepted there.
        ''' </summary>
        Public Sub New(ByVal name As String,
                       ByVal metric As CalcPointsMetric)
            Me.Name = name
            Me.Metric = metric
        End Sub

#Region " Multi Edit "
        Public ReadOnly Property MultiEditInstance As Boolean
            Get
                ' True only when both Name and Id are null or empty; a grid with either of them
                ' set is not a multi-edit instance.
                Return String.IsNullOrEmpty(Me.Name) AndAlso
                       String.IsNullOrEmpty(Me.Id)
            End Get
        End Property
#End Region

#Region " Calc Points "

        ''' <summary>
        ''' Assigning through the Geometry property clears the cached Transform, so the build below
        ''' works in a frame derived from the new region; the Boolean result of the build is
        ''' discarded.
        ''' </summary>
        Public Sub CreateCalcPoints(ByVal geometry As Region3)
            Me.Geometry = geometry
            Call Me.CreateCalcPoints()
        End Sub
        Public Function CreateCalcPoints() As Boolean
            ' Chooses the point type from Metric; any metric other than Illuminance throws
            ' NotImplementedException instead of returning False.
            Select Case Me.Metric
                Case CalcPointsMetric.Illuminance
                    Return Me.CreateCalcPoints(Of IlluminanceCalcPoint)()
                Case Else
                    Throw New NotImplementedException("Cannot create calc points of type:  " & Me.Metric.ToString())
            End Select
        End Function
        ''' <summary>
        ''' Returns False only when Geometry is Nothing; otherwise it returns True even when
        ''' buffering yields no region, and in that case an empty set still replaces the current
        ''' mode's points. Geometry is changed in place into the local frame and restored with the
        ''' inverse transform further down, so the forward and inverse calls must stay paired.
        ''' </summary>
        Private Function CreateCalcPoints(Of T As {ICalcPoint, New})() As Boolean
            Debug.Print("CreateCalcPoints")
            If Me.Geometry Is Nothing Then Return False

            ' The set carries the grid's Name, Id and Metric as they are at build time; renaming
            ' the grid afterwards does not change an existing set.
            Dim calcPointSet As New CalcPointSet
            With calcPointSet
                .Name = Me.Name
                .Id = Me.Id
                .Metric = Me.Metric
                ' Normal aiming copies the region's unit normal into the set; every other aiming
                ' value takes the MeterDirection path.
                Select Case Me.MeterAiming
                    Case CalcGridMeterAiming.Normal
                        .MeterDirection = Me.Geometry.UnitNormal
                    Case Else
                        .MeterDirection = Me.MeterDirection.Zenith
                End Select
            End With

            ' Moves Geometry into the local frame where the plane lies in x-y, so the lattice
            ' below can be laid out using x and y alone.
            Me.Geometry.Transform(Me.Transform)
            ' BoundaryOffset is negated before buffering, so a positive setting passes a negative
            ' distance; the result may be Nothing, which skips point generation entirely.
            _ModifiedGeometry = Me.Geometry.Buffer(-Me.BoundaryOffset, 6)
            If _ModifiedGeometry IsNot Nothing Then
                ' Lifts the buffered region by GridOffset along local z, the same height each kept
                ' point is given later.
                Call _ModifiedGeometry.Transform(
                    New Transform3 With {.Translation = New Vector3(0, 0, Me.GridOffset)})
                ' Bounds are read after the lift, so their z values include GridOffset, but only x
                ' and y are used below.
                Dim min As Vector3 = _ModifiedGeometry.Minimum
                Dim max As Vector3 = _ModifiedGeometry.Maximum
                ' Centered grids start from the middle of the bounding box, otherwise from the
                ' first node of the first surface boundary, which must exist. Example: min (0,0)
                ' and max (8,6) give Origin (4,3).
                If Me.Center Then
                    _Origin = (min + max) / 2
                Else
                    _Origin = New Vector3(_ModifiedGeometry.Surfaces(0).Boundary.Nodes(0))
                End If
                ' Each bound starts at Origin and moves outward by CeilingNearest of the distance
                ' to the matching box edge, using SpacingU for x and SpacingV for y.
                Dim minX As Double = Me.Origin.X - CeilingNearest(Me.Origin.X - min.X, Me.SpacingU)
                Dim maxX As Double = Me.Origin.X + CeilingNearest(max.X - Me.Origin.X, Me.SpacingU)
                Dim minY As Double = Me.Origin.Y - CeilingNearest(Me.Origin.Y - min.Y, Me.SpacingV)
                Dim maxY As Double = Me.Origin.Y + CeilingNearest(max.Y - Me.Origin.Y, Me.SpacingV)
                If Me.Center Then
                    ' When the box spans an even count of cells on an axis, both bounds on that
                    ' axis shift by half a spacing. Example: width 8 with SpacingU 2 gives
                    ' Ceiling(4) = 4, even, so minX and maxX each gain 1; width 5 gives
                    ' Ceiling(2.5) = 3, odd, and nothing moves.
                    If BooleanExtensions.IsEven(CInt(Math.Ceiling((max.X - min.X) / Me.SpacingU))) Then
                        minX += Me.SpacingU / 2
                        maxX += Me.SpacingU / 2
                    End If
                    If BooleanExtensions.IsEven(CInt(Math.Ceiling((max.Y - min.Y) / Me.SpacingV))) Then
                        minY += Me.SpacingV / 2
                        maxY += Me.SpacingV / 2
                    End If
                End If
                ' User offsets are added after centering; their setters have already reduced them
                ' with Mod to less than one spacing in size, keeping the sign of the input.
                minX += Me.OffsetU
                maxX += Me.OffsetU
                minY += Me.OffsetV
                maxY += Me.OffsetV

                ' Extends the bounds by whole spacings until they enclose the box, which keeps the
                ' lattice phase set above. Example: min.X -4 with minX -3 after shifting takes one
                ' step to -5. SpacingU and SpacingV must be positive here, since a zero or
                ' negative step never moves a bound past the box.
                While minX > min.X : minX -= Me.SpacingU : End While
                While maxX < max.X : maxX += Me.SpacingU : End While
                While minY > min.Y : minY -= Me.SpacingV : End While
                While maxY < max.Y : maxY += Me.SpacingV : End While

                ' Walks the lattice column by column with Double loop variables; each candidate is
                ' tested at z 0 in the local frame.
                For u = minX To maxX Step Me.SpacingU
                    For v = minY To maxY Step Me.SpacingV
                        Dim pt As New Vector3(u, v, 0)
                        ' IncludePointsOnBoundaries passes straight through while
                        ' IncludePointsInHoles is negated, so the default False for holes passes
                        ' True as the third argument.
                        If _ModifiedGeometry.PointIsInside(
                            pt,
                            Me.IncludePointsOnBoundaries,
                            Not Me.IncludePointsInHoles) Then
                            ' Kept points take GridOffset as z so they sit at the lifted height of
                            ' the modified region.
                            pt.Z = Me.GridOffset
                            calcPointSet.Points.Add(
                                New T With {.Position = pt})
                        End If
                    Next v
                Next u
            End If

            ' The axis tips are one unit along local x and y from Origin and are still in the
            ' local frame at this point.
            If _ModifiedGeometry IsNot Nothing Then
                _DirectionU = Me.Origin + Vector3.UnitX
                _DirectionV = Me.Origin + Vector3.UnitY
            End If
            ' Everything built in the local frame, including the point set and the original
            ' Geometry, is mapped back with the inverse of the same cached Transform.
            Call calcPointSet.Transform(Me.Transform.Inverse)
            Call Me.Geometry.Transform(Me.Transform.Inverse)
            If _ModifiedGeometry IsNot Nothing Then
                Call _ModifiedGeometry.Transform(Me.Transform.Inverse)
                Call Me.Origin.Transform(Me.Transform.Inverse)
                Call Me._DirectionU.Transform(Me.Transform.Inverse)
                Call Me._DirectionV.Transform(Me.Transform.Inverse)
                ' Subtracting the mapped Origin and normalizing turns the mapped tips into unit
                ' world directions of the grid's U and V axes; Normal and TextOrientation are
                ' later derived from these.
                _DirectionU -= Me.Origin
                _DirectionV -= Me.Origin
                Call _DirectionU.Normalize()
                Call _DirectionV.Normalize()
            End If

            ' The new set replaces only the slot of the current Mode; a Mode outside Default and
            ' Emergency discards it, and True is still returned.
            Select Case Me.Mode
                Case CalcPointsMode.[Default]
                    _DefaultCalcPoints = calcPointSet
                Case CalcPointsMode.Emergency
                    _EmergencyCalcPoints = calcPointSet
            End Select

            Return True
        End Function

        ''' <summary>
        ''' Returns Nothing when the current mode has no set. For Illuminance the query takes each
        ''' point's Total, and Cast throws during enumeration if a point is not an
        ''' IlluminanceCalcPoint. Other metrics yield statistics over an empty list.
        ''' </summary>
        Public Function Statistics() As CalcPointsStatistics Implements ICalcPointsEntity.Statistics
            If Me.CalcPoints Is Nothing Then Return Nothing

            Dim values As IEnumerable(Of Double)
            Select Case Me.Metric
                Case CalcPointsMetric.Illuminance
                    values = From pt In Me.CalcPoints.Points.Cast(Of IlluminanceCalcPoint)
                             Select pt.Total
                Case Else
                    values = New List(Of Double)
            End Select

            Return New CalcPointsStatistics(values)
        End Function

#End Region

#Region " Meter Aiming "

        ''' <summary>
        ''' Updates the <see cref="Me.MeterDirection"/> and
        ''' the read only properties.
        ''' </summary>
        Private Sub UpdateOrientTilt()
            ' Each aiming case sets the three flags and, except for Direction, overwrites orient
            ' and tilt in MeterDirection, so values entered by the user survive only under
            ' Direction. MeterDirection must not be Nothing here, which is why
            ' OnDeserializedMethod creates it before calling this. Values outside the listed cases
            ' leave the flags and the direction untouched.
            Select Case Me.MeterAiming
                Case CalcGridMeterAiming.Normal
                    _MeterDirectionEnabled = True
                    _MeterDirectionReadOnly = True
                    _MeterAimingPointEnabled = False

                    ' Without a geometry, Normal aiming falls back to orient 0 and tilt 0, the
                    ' same values Zenith uses.
                    If Me.Geometry Is Nothing Then
                        _MeterDirection.Orient = 0
                        _MeterDirection.Tilt = 0
                    Else
                        Dim norm As New OrientTilt(Me.Geometry.UnitNormal)
                        _MeterDirection.Orient = norm.Orient
                        _MeterDirection.Tilt = norm.Tilt
                    End If
                Case CalcGridMeterAiming.Direction
                    _MeterDirectionEnabled = True
                    _MeterDirectionReadOnly = False
                    _MeterAimingPointEnabled = False
                Case CalcGridMeterAiming.Zenith
                    _MeterDirectionEnabled = True
                    _MeterDirectionReadOnly = True
                    _MeterAimingPointEnabled = False
                    _MeterDirection.Orient = 0
                    _MeterDirection.Tilt = 0
                Case CalcGridMeterAiming.Nadir
                    _MeterDirectionEnabled = True
                    _MeterDirectionReadOnly = True
                    _MeterAimingPointEnabled = False
                    _MeterDirection.Orient = 0
                    _MeterDirection.Tilt = 180
                ' The four Ortho cases share tilt -90 and differ only in orient: +90, 0, -90 and
                ' 180 for Ortho0, Ortho90, Ortho180 and Ortho270.
                Case CalcGridMeterAiming.Ortho0
                    _MeterDirectionEnabled = True
                    _MeterDirectionReadOnly = True
                    _MeterAimingPointEnabled = False
                    _MeterDirection.Orient = +90
                    _MeterDirection.Tilt = -90
                Case CalcGridMeterAiming.Ortho90
                    _MeterDirectionEnabled = True
                    _MeterDirectionReadOnly = True
                    _MeterAimingPointEnabled = False
                    _MeterDirection.Orient = 0
                    _MeterDirection.Tilt = -90
                Case CalcGridMeterAiming.Ortho180
                    _MeterDirectionEnabled = True
                    _MeterDirectionReadOnly = True
                    _MeterAimingPointEnabled = False
                    _MeterDirection.Orient = -90
                    _MeterDirection.Tilt = -90
                Case CalcGridMeterAiming.Ortho270
                    _MeterDirectionEnabled = True
                    _MeterDirectionReadOnly = True
                    _MeterAimingPointEnabled = False
                    _MeterDirection.Orient = 180
                    _MeterDirection.Tilt = -90
            End Select
        End Sub

#End Region

#Region " Serialization "

        ''' <summary>
        ''' Runs before members are read. Data contract deserialization skips constructors and field
        ''' initializers, so aspects are initialized and Enabled and Mode are set here. Enabled is
        ''' assigned before Mode, and its setter may move both statuses to NotCalculated before the
        ''' stored Status values overwrite them.
        ''' </summary>
        <OnDeserializing()>
        Private Sub OnDeserializingMethod(ByVal context As StreamingContext)
            Call Me.InitializeAspects()

            Me.Enabled = True
            Me.Mode = CalcPointsMode.Default
        End Sub
        ''' <summary>
        ''' Fills reference fields the stream may omit, because their initializers did not run, then
        ''' recomputes the aiming flags, which are not data members and would otherwise stay False.
        ''' </summary>
        <OnDeserialized()>
        Private Sub OnDeserializedMethod(ByVal context As StreamingContext)
            If Me.MeterDirection Is Nothing Then
                Me.MeterDirection = New OrientTilt
            End If
            If Me._MeterAimingPoint Is Nothing Then
                Me._MeterAimingPoint = New Vector3
            End If
            If Me._Origin Is Nothing Then
                Me._Origin = New Vector3
            End If
            If Me._Offset Is Nothing Then
                Me._Offset = New Vector3
            End If

            Call Me.UpdateOrientTilt()
        End Sub

#End Region

        ''' <summary>
        ''' Default = <see langword="True"/>.
        ''' </summary>
        <DataMember(Name:="Enabled")>
        Private _Enabled As Boolean = True
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property Enabled() As Boolean Implements ICalcPointsEntity.Enabled
            Set(ByVal value As Boolean)
                ' The field is written first so that Me.Enabled reads the new value. Enabling
                ' lifts the statuses from None to NotCalculated only when the current mode's
                ' status is None; disabling clears both modes' statuses, point sets and
                ' timestamps.
                _Enabled = value
                If Me.Enabled Then
                    If Me.Status = CalcPointsStatus.None Then
                        Me.DefaultStatus = CalcPointsStatus.NotCalculated
                        Me.EmergencyStatus = CalcPointsStatus.NotCalculated
                    End If
                Else
                    Me.DefaultStatus = CalcPointsStatus.None
                    Me.EmergencyStatus = CalcPointsStatus.None
                    Me.DefaultCalcPoints = Nothing
                    Me.EmergencyCalcPoints = Nothing
                    ' A new Nullable(Of DateTime) has no value, so both timestamps become empty.
                    Dim nullDate As New Nullable(Of DateTime)
                    Me.DefaultCalculatedUtc = nullDate
                    Me.EmergencyCalculatedUtc = nullDate
                End If
            End Set
            Get
                Return _Enabled
            End Get
        End Property

        ''' <summary>
        ''' Not dirty.
        ''' </summary>
        <DataMember()>
        Public Property Name() As String Implements ICalcPointsEntity.Name
        ''' <summary>
        ''' Not dirty.
        ''' </summary>
        <DataMember()>
        Public Property Id() As String Implements ICalcPointsEntity.Id

        ''' <summary>
        ''' Dirty.
        ''' </summary>
        <DataMember()>
        Public Property Metric() As CalcPointsMetric Implements ICalcPointsEntity.Metric
        ''' <summary>
        ''' Default = <see cref="CalcPointsMode.Default"/>
        ''' </summary>
        <DataMember()>
        Public Property Mode() As CalcPointsMode Implements ICalcPointsEntity.Mode
        ''' <summary>
        ''' Represents the status for default or emergency mode.
        ''' </summary>
        Public Property Status() As CalcPointsStatus Implements ICalcPointsEntity.Status
            Get
                ' Mode selects the backing property: a Mode other than Default or Emergency reads
                ' None and its writes are ignored. CalculatedUtc and CalcPoints route the same
                ' way.
                Select Case Me.Mode
                    Case CalcPointsMode.[Default]
                        Return Me.DefaultStatus
                    Case CalcPointsMode.Emergency
                        Return Me.EmergencyStatus
                    Case Else
                        Return CalcPointsStatus.None
                End Select
            End Get
            Set(ByVal value As CalcPointsStatus)
                Select Case Me.Mode
                    Case CalcPointsMode.[Default]
                        Me.DefaultStatus = value
                    Case CalcPointsMode.Emergency
                        Me.EmergencyStatus = value
                End Select
            End Set
        End Property
        ''' <summary>
        ''' Marks both modes for recalculation after a setting change; a disabled grid keeps its
        ''' None statuses.
        ''' </summary>
        Private Sub ResetStatus()
            If Me.Enabled Then
                Me.DefaultStatus = CalcPointsStatus.NotCalculated
                Me.EmergencyStatus = CalcPointsStatus.NotCalculated
            End If
        End Sub
        ''' <summary>
        ''' Backing store.
        ''' </summary>
        <DataMember(Name:="Status")>
        Public Property DefaultStatus() As CalcPointsStatus Implements ICalcPointsEntity.DefaultStatus
        ''' <summary>
        ''' Backing store.
        ''' </summary>
        <DataMember()>
        Public Property EmergencyStatus() As CalcPointsStatus Implements ICalcPointsEntity.EmergencyStatus

        ''' <summary>
        ''' Represents the time in UTC at which the calculation was done.
        ''' Represents the calculated time for default or emergency mode.
        ''' </summary>
        Public Property CalculatedUtc() As Nullable(Of DateTime) Implements ICalcPointsEntity.CalculatedUtc
            Get
                Select Case Me.Mode
                    Case CalcPointsMode.[Default]
                        Return Me.DefaultCalculatedUtc
                    Case CalcPointsMode.Emergency
                        Return Me.EmergencyCalculatedUtc
                    Case Else
                        Return Nothing
                End Select
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                Select Case Me.Mode
                    Case CalcPointsMode.[Default]
                        Me.DefaultCalculatedUtc = value
                    Case CalcPointsMode.Emergency
                        Me.EmergencyCalculatedUtc = value
                End Select
            End Set
        End Property
        ''' <summary>
        ''' Represents the time in local time zone at which the calculation was done.
        ''' Not dirty.
        ''' </summary>
        Public ReadOnly Property CalculatedLocal As Nullable(Of DateTime) Implements ICalcPointsEntity.CalculatedLocal
            Get
                ' Empty when the current mode has no timestamp; otherwise the stored value is
                ' treated as UTC and converted to the machine's local time zone.
                If Me.CalculatedUtc Is Nothing Then Return Nothing

                Return TimeZoneInfo.ConvertTimeFromUtc(Me.CalculatedUtc.Value, TimeZoneInfo.Local)
            End Get
        End Property
        ''' <summary>
        ''' Backing store.
        ''' </summary>
        <DataMember(Name:="CalculatedUtc")>
        Public Property DefaultCalculatedUtc() As Nullable(Of DateTime) Implements ICalcPointsEntity.DefaultCalculatedUtc
        ''' <summary>
        ''' Backing store.
        ''' </summary>
        <DataMember()>
        Public Property EmergencyCalculatedUtc() As Nullable(Of DateTime) Implements ICalcPointsEntity.EmergencyCalculatedUtc

        Public Property CalcPoints() As CalcPointSet Implements ICalcPointsEntity.CalcPoints
            Get
                Select Case Me.Mode
                    Case CalcPointsMode.[Default]
                        Return Me.DefaultCalcPoints
                    Case CalcPointsMode.Emergency
                        Return Me.EmergencyCalcPoints
                    Case Else
                        Return Nothing
                End Select
            End Get
            Set(ByVal value As CalcPointSet)
                Select Case Me.Mode
                    Case CalcPointsMode.[Default]
                        Me.DefaultCalcPoints = value
                    Case CalcPointsMode.Emergency
                        Me.EmergencyCalcPoints = value
                End Select
            End Set
        End Property
        ''' <summary>
        ''' Backing store.
        ''' </summary>
        <DataMember(Name:="CalcPoints")>
        Public Property DefaultCalcPoints() As CalcPointSet Implements ICalcPointsEntity.DefaultCalcPoints
        ''' <summary>
        ''' Backing store.
        ''' </summary>
        <DataMember()>
        Public Property EmergencyCalcPoints() As CalcPointSet Implements ICalcPointsEntity.EmergencyCalcPoints

        ''' <summary>
        ''' The grid spacing derived purely from the specified filled 
        ''' <see cref="Geometry"/>, i.e. no aberrant or offset or rotated, 
        ''' spacing, etc.
        ''' </summary>
        Public Property Geometry() As Region3
            Get
                Return _Geometry
            End Get
            Set(ByVal value As Region3)
                ' Clearing _Transform makes the next read of Transform rebuild the frame from this
                ' region. Normal aiming re-reads the region's normal at once; the other aiming
                ' modes do not depend on the geometry.
                _Geometry = value
                _Transform = Nothing
                If Me.MeterAiming = CalcGridMeterAiming.Normal Then
                    Call Me.UpdateOrientTilt()
                End If
            End Set
        End Property
        Private _Geometry As Region3
        ''' <summary>
        ''' <see cref="Me.Geometry"/> with <see cref="Me.BoundaryOffset"/>.
        ''' </summary>
        Public ReadOnly Property ModifiedGeometry() As Region3
            Get
                ' Built lazily on first read and then cached; while Geometry is Nothing the cache
                ' stays Nothing and each read tries again.
                If _ModifiedGeometry Is Nothing Then Call Me.CalculateModifiedGeometry()
                Return _ModifiedGeometry
            End Get
        End Property
        Private _ModifiedGeometry As Region3
        ''' <summary>
        ''' Repeats the buffering and GridOffset lift of the grid build without laying out points,
        ''' then maps the result back to world coordinates. Geometry is changed in place and
        ''' restored by the final inverse call.
        ''' </summary>
        Private Sub CalculateModifiedGeometry()
            If Me.Geometry Is Nothing Then Exit Sub

            Me.Geometry.Transform(Me.Transform)
            _ModifiedGeometry = Me.Geometry.Buffer(-Me.BoundaryOffset, 6)
            If _ModifiedGeometry IsNot Nothing Then
                Call _ModifiedGeometry.Transform(
                    New Transform3 With {.Translation = New Vector3(0, 0, Me.GridOffset)})
                Call _ModifiedGeometry.Transform(Me.Transform.Inverse)
            End If
            Call Me.Geometry.Transform(Me.Transform.Inverse)
        End Sub

        ''' <summary>
        ''' The transform to apply to the <see cref="Me.Geometry"/> to make the x and y axis
        ''' parallel with the major surface boundary, if exists otherwise longest boundary.
        ''' </summary>
        Public ReadOnly Property Transform() As Transform3
            Get
                ' Cached until Geometry or Rotation is assigned, since both reset _Transform to
                ' Nothing; computing it needs a Geometry with at least one surface.
                If Me._Transform Is Nothing Then _
                    _Transform = Me.CalculateTransform
                Return _Transform
            End Get
        End Property
        Private _Transform As Transform3
        ''' <summary>
        ''' Derives the local frame from the longest edge of the first surface's boundary: the
        ''' region normal is rotated onto +Z, the edge start is translated to the origin, the edge
        ''' direction is aligned with +X, and the frame is then turned about Z by minus Rotation,
        ''' given in degrees.
        ''' </summary>
        Private Function CalculateTransform() As Transform3
            Dim edge As Edge3 = Me.Geometry.Surfaces(0).Boundary.LongestEdge
            Dim p1 As New Vector3(edge.P1)
            Dim p2 As New Vector3(edge.P2)

            Dim transform As New Transform3
            With transform
                ' Make plane normal & edge parallel to x-y.
                Call .RotateAlign(Me.Geometry.UnitNormal, Vector3.UnitZ)
                ' The endpoints are carried through the first rotation, so the translation and the
                ' edge alignment act on rotated coordinates.
                Call p1.Transform(transform)
                Call p2.Transform(transform)
                ' Translate so that p1 is at origin.
                Call .TranslateToOrigin(p1)
                Call .RotateAlign(p2 - p1, Vector3.UnitX)
                ' Do rotation:
                Call .RotateZ(-ValrefenUnitConversion.ToRadians(Rotation))
            End With
            Return transform
        End Function
        ''' <summary>
        ''' The Transformed origin.  Not dithered.
        ''' </summary>
        <DataMember()>
        Public Property [Origin]() As Vector3 = New Vector3 Implements ICalcPointsUV.Origin
        ''' <summary>
        ''' The Transformed point.  Unit direction from <see cref="Me.Origin"/>.
        ''' Not dithered.
        ''' </summary>
        <DataMember()>
        Public Property DirectionU() As Vector3 Implements ICalcPointsUV.DirectionU
        ''' <summary>
        ''' The Transformed point.  Unit direction from <see cref="Me.Origin"/>.
        ''' Not dithered.
        ''' </summary>
        <DataMember()>
        Public Property DirectionV() As Vector3 Implements ICalcPointsUV.DirectionV
        ''' <summary>
        ''' Not modified by <see cref="MeterAiming"/>.
        ''' </summary>
        Public ReadOnly Property Normal() As Vector3 Implements ICalcPointsUV.Normal
            Get
                ' Cached on first read as the normalized cross product of U and V. It stays
                ' Nothing while either direction is Nothing, and once set it is not recomputed
                ' when the directions change.
                If _Normal Is Nothing Then
                    If Me.DirectionU IsNot Nothing AndAlso
                       Me.DirectionV IsNot Nothing Then
                        _Normal = Vector3.CrossProduct(Me.DirectionU, Me.DirectionV).UnitVector()
                    End If
                End If
                Return _Normal
            End Get
        End Property
        Private _Normal As Vector3

        ''' <summary>
        ''' Default = <see langword="True"/>.
        ''' Dirty.
        ''' </summary>
        Public Property SpacingLocked() As Boolean Implements ICalcPointsUV.SpacingLocked
            Get
                Return _SpacingLocked
            End Get
            Set(ByVal value As Boolean)
                ' Locking copies U into V through the SpacingV setter, which also resets the
                ' statuses.
                _SpacingLocked = value
                If _SpacingLocked Then Me.SpacingV = _SpacingU
                Call Me.ResetStatus()
            End Set
        End Property
        <DataMember(Name:="SpacingLocked")>
        Private _SpacingLocked As Boolean = True
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property SpacingU() As Double Implements ICalcPointsUV.SpacingU
            Get
                Return _SpacingU
            End Get
            Set(ByVal value As Double)
                ' When locked, the other spacing follows through its own setter; that setter then
                ' sees both values equal and does not call back, so there is no recursion.
                ' Example: with V at 2, setting U to 3 makes V 3. ResetStatus runs in both
                ' setters.
                _SpacingU = value
                If Me.SpacingLocked AndAlso _SpacingU <> _SpacingV Then
                    Me.SpacingV = value
                End If
                Call Me.ResetStatus()
            End Set
        End Property
        <DataMember(Name:="SpacingU")>
        Private _SpacingU As Double = 2
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property SpacingV() As Double Implements ICalcPointsUV.SpacingV
            Get
                Return _SpacingV
            End Get
            Set(ByVal value As Double)
                _SpacingV = value
                If Me.SpacingLocked AndAlso _SpacingU <> _SpacingV Then
                    Me.SpacingU = value
                End If
                Call Me.ResetStatus()
            End Set
        End Property
        <DataMember(Name:="SpacingV")>
        Private _SpacingV As Double = 2
        <DataMember(Name:="Offset")>
        Private _Offset As New Vector3
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property OffsetU() As Double Implements ICalcPointsUV.OffsetU
            Get
                Return _Offset.X
            End Get
            Set(ByVal value As Double)
                ' Mod keeps the offset shorter than one spacing and keeps its sign: 5 Mod 2 gives
                ' 1 and -5 Mod 2 gives -1. It uses the spacing current at assignment, and a later
                ' spacing change does not reduce the offset again.
                _Offset.X = value Mod Me.SpacingU
                Call Me.ResetStatus()
            End Set
        End Property
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property OffsetV() As Double Implements ICalcPointsUV.OffsetV
            Get
                Return _Offset.Y
            End Get
            Set(ByVal value As Double)
                ' Same reduction as OffsetU, taken against SpacingV.
                _Offset.Y = value Mod Me.SpacingV
                Call Me.ResetStatus()
            End Set
        End Property
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property GridOffset() As Double Implements ICalcPointsUV.GridOffset
            Get
                ' GridOffset is the Z of the shared Offset vector and is not reduced by any
                ' spacing; it sets the height of the modified region and of each point.
                Return _Offset.Z
            End Get
            Set(ByVal value As Double)
                _Offset.Z = value
                Call Me.ResetStatus()
            End Set
        End Property
        ''' <summary>
        ''' Offsets the boundary of the grid by this amount.
        ''' Default = 0.
        ''' Dirty.
        ''' </summary>
        Public Property BoundaryOffset() As Double Implements ICalcPointsUV.BoundaryOffset
            Get
                Return _BoundaryOffset
            End Get
            Set(ByVal value As Double)
                _BoundaryOffset = value
                Call Me.ResetStatus()
            End Set
        End Property
        <DataMember(Name:="BoundaryOffset")>
        Private _BoundaryOffset As Double
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property Rotation() As Double Implements ICalcPointsUV.Rotation
            Get
                Return _Rotation
            End Get
            Set(ByVal value As Double)
                ' Resetting _Transform makes the next read rebuild the frame with the new angle.
                _Rotation = value
                _Transform = Nothing
                Call Me.ResetStatus()
            End Set
        End Property
        <DataMember(Name:="Rotation")>
        Private _Rotation As Double
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property Center() As Boolean Implements ICalcPointsUV.Center
            Get
                Return _Center
            End Get
            Set(ByVal value As Boolean)
                _Center = value
                Call Me.ResetStatus()
            End Set
        End Property
        <DataMember(Name:="Center")>
        Private _Center As Boolean = True
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property IncludePointsInHoles() As Boolean Implements ICalcPointsUV.IncludePointsInHoles
            Get
                Return _IncludePointsInHoles
            End Get
            Set(ByVal value As Boolean)
                _IncludePointsInHoles = value
                Call Me.ResetStatus()
            End Set
        End Property
        <DataMember(Name:="IncludePointsInHoles")>
        Private _IncludePointsInHoles As Boolean = False
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property IncludePointsOnBoundaries() As Boolean Implements ICalcPointsUV.IncludePointsOnBoundaries
            Get
                Return _IncludePointsOnBoundaries
            End Get
            Set(ByVal value As Boolean)
                _IncludePointsOnBoundaries = value
                Call Me.ResetStatus()
            End Set
        End Property
        <DataMember(Name:="IncludePointsOnBoundaries")>
        Private _IncludePointsOnBoundaries As Boolean = False

#Region " Meter Aiming "

        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property MeterAiming() As CalcGridMeterAiming Implements ICalcPointsEntity.MeterAiming
            Get
                Return _MeterAiming
            End Get
            Set(ByVal value As CalcGridMeterAiming)
                ' UpdateOrientTilt runs before ResetStatus, so the direction and flags already
                ' match the new aiming when the statuses are reset.
                _MeterAiming = value
                Call Me.UpdateOrientTilt()
                Call Me.ResetStatus()
            End Set
        End Property
        <DataMember(Name:="MeterAiming")>
        Private _MeterAiming As CalcGridMeterAiming = CalcGridMeterAiming.Normal
        ''' <summary>
        ''' Dirty.
        ''' Updated by <see cref="Me.MeterAiming"/>
        ''' </summary>
        <DataMember(Name:="MeterDirection")>
        Public Property MeterDirection() As OrientTilt = New OrientTilt
        ''' <summary>
        ''' Dirty.
        ''' Updated by <see cref="Me.MeterAiming"/>
        ''' </summary>
        Public Property MeterOrient() As Double Implements ICalcPointsEntity.MeterOrient
            Get
                Return Me.MeterDirection.Orient
            End Get
            Set(ByVal value As Double)
                ' Writes the shared MeterDirection directly without checking
                ' MeterDirectionReadOnly; a later MeterAiming change, or a Geometry assignment
                ' under Normal aiming, overwrites it.
                Me.MeterDirection.Orient = value
                Call Me.ResetStatus()
            End Set
        End Property
        ''' <summary>
        ''' Dirty.
        ''' Updated by <see cref="Me.MeterAiming"/>
        ''' </summary>
        Public Property MeterTilt() As Double Implements ICalcPointsEntity.MeterTilt
            Get
                Return Me.MeterDirection.Tilt
            End Get
            Set(ByVal value As Double)
                Me.MeterDirection.Tilt = value
                Call Me.ResetStatus()
            End Set
        End Property
        ''' <summary>
        ''' Not dirty.
        ''' Updated by <see cref="Me.MeterAiming"/>
        ''' </summary>
        Public Property MeterDirectionEnabled() As Boolean Implements ICalcPointsEntity.MeterDirectionEnabled
            Set(ByVal value As Boolean)
                ' A stored flag with no status reset; UpdateOrientTilt assigns it whenever aiming
                ' changes.
                _MeterDirectionEnabled = value
            End Set
            Get
                Return _MeterDirectionEnabled
            End Get
        End Property
        Private _MeterDirectionEnabled As Boolean
        ''' <summary>
        ''' Not dirty.
        ''' Updated by <see cref="Me.MeterAiming"/>
        ''' </summary>
        Public Property MeterDirectionReadOnly() As Boolean Implements ICalcPointsEntity.MeterDirectionReadOnly
            Set(ByVal value As Boolean)
                _MeterDirectionReadOnly = value
            End Set
            Get
                Return _MeterDirectionReadOnly
            End Get
        End Property
        Private _MeterDirectionReadOnly As Boolean = True
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property MeterAimingPointX() As Double Implements ICalcPointsEntity.MeterAimingPointX
            Get
                Return _MeterAimingPoint.X
            End Get
            Set(ByVal value As Double)
                ' These write into _MeterAimingPoint, which deserialization can leave as Nothing
                ' until OnDeserializedMethod creates it.
                _MeterAimingPoint.X = value
                Call Me.ResetStatus()
            End Set
        End Property
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property MeterAimingPointY() As Double Implements ICalcPointsEntity.MeterAimingPointY
            Get
                Return _MeterAimingPoint.Y
            End Get
            Set(ByVal value As Double)
                _MeterAimingPoint.Y = value
                Call Me.ResetStatus()
            End Set
        End Property
        ''' <summary>
        ''' Dirty.
        ''' </summary>
        Public Property MeterAimingPointZ() As Double Implements ICalcPointsEntity.MeterAimingPointZ
            Get
                Return _MeterAimingPoint.Z
            End Get
            Set(ByVal value As Double)
                _MeterAimingPoint.Z = value
                Call Me.ResetStatus()
            End Set
        End Property
        <DataMember(Name:="MeterAimingPoint")>
        Private _MeterAimingPoint As New Vector3
        ''' <summary>
        ''' Updated by <see cref="Me.MeterAiming"/>
        ''' </summary>
        Public Property MeterAimingPointEnabled() As Boolean Implements ICalcPointsEntity.MeterAimingPointEnabled
            Get
                Return _MeterAimingPointEnabled
            End Get
            Set(ByVal value As Boolean)
                _MeterAimingPointEnabled = value
            End Set
        End Property
        Private _MeterAimingPointEnabled As Boolean

#End Region

        ''' <summary>
        ''' Required when displaying text on grid points.
        ''' Derived from <see cref="Me.SpacingU"/>.
        ''' Not dirty.
        ''' </summary>
        Public ReadOnly Property TextSize() As Double Implements ICalcPointsEntity.TextSize
            Get
                ' Scales text with the cell size: SpacingU 2 gives 0.8.
                Return Me.SpacingU * 0.4
            End Get
        End Property
        ''' <summary>
        ''' Derived from <see cref="Me.Normal"/> and <see cref="Me.DirectionU"/>.
        ''' 
        ''' Not dirty.
        ''' </summary>
        Public ReadOnly Property TextOrientation() As OrientTiltRollSpin Implements ICalcPointsEntity.TextOrientation
            Get
                ' Uses the directions set by the last build or loaded with the data, so it
                ' reflects the grid only after one of those.
                Return Me.CalculateTextOrientation(Me.Normal, Me.DirectionU)
            End Get
        End Property
        ''' <summary>
        ''' Rotation Z
        ''' Rotation X
        ''' Rotation Z
        ''' 
        ''' rotationZ1 = rotationZ2 + 180 - spin
        ''' </summary>
        Private Function CalculateTextOrientation(ByVal textNormal As Vector3,
                                                  ByVal textDirection As Vector3) _
                                                  As OrientTiltRollSpin
            Dim second As Vector3 = Vector3.CrossProduct(textNormal, textDirection)
            Dim orientTilt As New OrientTiltRollSpin
            With orientTilt
                ' Orient and tilt start from the spherical angles of the plane normal.
                Dim orientTiltPlane As New Spherical(textNormal)
                .Orient = orientTiltPlane.Orient
                .Tilt = orientTiltPlane.Tilt
                ' Only a normal exactly equal to +Z takes this branch, not a near match. The text
                ' direction's orient is added and bounded to (-pi, pi], and an orient beyond a
                ' quarter turn is turned by pi. Example: a bounded sum of 2.0 exceeds about 1.571,
                ' so it becomes about 5.142 and is not bounded again.
                If textNormal = Vector3.UnitZ Then
                    Dim orientTiltDirection As New Spherical(textDirection)
                    .Orient += orientTiltDirection.Orient
                    ' The interval is (-pi, +pi].
                    .Orient = NumericExtensions.BoundAngleRadians(.Orient, -Math.PI, +Math.PI)
                    If Math.Abs(.Orient) > Math.PI / 2 Then
                        .Orient += Math.PI
                    End If
                ElseIf NumericExtensions.AlmostEquals(textNormal.Z, 0) Then
                    .Spin = -Math.PI / 2
                    .Orient += Math.PI
                End If
            End With
            Return orientTilt
        End Function

        ''' <summary>
        ''' This decorated method is triggered each time this class is instantiated, 
        ''' including after being deserialized.
        ''' </summary>
        Protected Overridable Sub InitializeAspects()
        End Sub

    End Class

End Namespace
