' Lays out a rectangular grid of items inside an area of Size, aiming for DesiredItemCount items
' of ItemSize. Initial holds the counts, spacings and start offsets the user fixed, with zero
' meaning unset. Calculate copies Initial into Final and fills each unset value from the area, the
' item size, an optional snapping grid and the Criterion rounding rule. CountX/CountY and
' SpacingX/SpacingY are the editable side of that data: an enabled axis writes its value into
' Initial and raises Recalculate, while a disabled axis receives the computed Final value at the
' end of Calculate.
Imports System.Runtime.Serialization
Imports PostSharp.Reflection
Imports PostSharp.Aspects
Imports PostSharp.Aspects.Dependencies
Imports Valrefen.Utilities.ValrefenMath
Imports PostSharp.Toolkit.Domain
Imports System.ComponentModel
<NotifyPropertyChanged> _
<DataContract(Namespace:="")> _
Public Class RectangularLayout

    Public Event Recalculate As EventHandler

#Region "Source Variables"
    <DataMember()> _
    Public Property Size As Vector3WithEvents
    <DataMember()> _
    Public Property ItemSize As Vector3WithEvents
    <DataMember()> _
    Public Property DesiredItemCount As Double
    ''' <summary>
    ''' Product of the computed counts, so it reflects Final after Calculate rather than
    ''' DesiredItemCount. With Maximum it can fall below the desired number, and with Minimum it can
    ''' exceed it.
    ''' </summary>
    Public ReadOnly Property ItemCount As Double
        Get
            Return Final.Count.X * Final.Count.Y
        End Get
    End Property
    ''' <summary>
    ''' User-fixed layout values. A zero count, spacing or start spacing on an axis leaves that axis
    ''' for Calculate to fill.
    ''' </summary>
    <DataMember()> _
    Public Property Initial As RectangularLayoutInfo
    ''' <summary>
    ''' Result of the last Calculate, which replaces it with a new instance on each run.
    ''' </summary>
    <DataMember()> _
    Public Property Final As RectangularLayoutInfo
    <DataMember()> _
    Public Property GridSize As Vector3WithEvents
    <DataMember()> _
    Public Property ApplyGrid As Boolean
    <DataMember()> _
    Public Property CenterGrid As Boolean
    <DataMember()> _
    Public Property ContinuousX As Boolean
    <DataMember()> _
    Public Property ContinuousY As Boolean
    <DataMember()> _
    Public Property Criterion As CriterionMode
#End Region

#Region "Interim Variables"
    ''' <summary>
    ''' The backing fields are data members themselves, so deserialization restores them without
    ''' running the setters below, which would write into Initial and raise Recalculate.
    ''' </summary>
    <DataMember(Name:="CountX")> _
    Private _CountX As Double
    <DataMember(Name:="CountY")> _
    Private _CountY As Double
    <DataMember(Name:="SpacingX")> _
    Private _SpacingX As Double
    <DataMember(Name:="SpacingY")> _
    Private _SpacingY As Double
    <DataMember(Name:="CountEnabledX")> _
    Private _CountEnabledX As Boolean
    <DataMember(Name:="CountEnabledY")> _
    Private _CountEnabledY As Boolean
    <DataMember(Name:="SpacingEnabledX")> _
    Private _SpacingEnabledX As Boolean
    <DataMember(Name:="SpacingEnabledY")> _
    Private _SpacingEnabledY As Boolean
    ''' <summary>
    ''' Not serialized. Calculate refreshes it only when both ApplyGrid and CenterGrid are on;
    ''' otherwise it keeps its last value.
    ''' </summary>
    Private _CenterCeilingGridOffset As New Vector3

    Public Property CountX As Double
        Get
            Return _CountX
        End Get
        Set(ByVal value As Double)
            ' A value reaches Initial only while the axis is enabled. When the axis is disabled,
            ' Calculate writes the computed count back through this setter, and because the
            ' enabled check fails no event is raised, so that write-back cannot trigger another
            ' recalculation.
            If _CountX <> value Then
                _CountX = value
                If CountEnabledX Then
                    Initial.Count.X = _CountX
                    RaiseEvent Recalculate(Me, EventArgs.Empty)
                End If
            End If
        End Set
    End Property
    Public Property CountY As Double
        Get
            Return _CountY
        End Get
        Set(ByVal value As Double)
            If _CountY <> value Then
                _CountY = value
                If CountEnabledY Then
                    Initial.Count.Y = _CountY
                    RaiseEvent Recalculate(Me, EventArgs.Empty)
                End If
            End If
        End Set
    End Property
    Public Property SpacingX As Double
        Get
            Return _SpacingX
        End Get
        Set(ByVal value As Double)
            If _SpacingX <> value Then
                _SpacingX = value
                If SpacingEnabledX Then
                    Initial.Spacing.X = _SpacingX
                    RaiseEvent Recalculate(Me, EventArgs.Empty)
                End If
            End If
        End Set
    End Property
    Public Property SpacingY As Double
        Get
            Return _SpacingY
        End Get
        Set(ByVal value As Double)
            If _SpacingY <> value Then
                _SpacingY = value
                If SpacingEnabledY Then
                    Initial.Spacing.Y = _SpacingY
                    RaiseEvent Recalculate(Me, EventArgs.Empty)
                End If
            End If
        End Set
    End Property
    Public Property CountEnabledX As Boolean
        Get
            Return _CountEnabledX
        End Get
        Set(ByVal value As Boolean)
            If _CountEnabledX <> value Then
                _CountEnabledX = value
                ' Enabling copies the current computed value into Initial, so the next Calculate
                ' keeps it fixed, and raises nothing. Disabling resets Initial to zero, returning
                ' the axis to automatic, and raises Recalculate. The other three toggles follow
                ' the same pattern.
                If value Then
                    Initial.Count.X = Final.Count.X
                Else
                    Initial.Count.X = 0
                    RaiseEvent Recalculate(Me, EventArgs.Empty)
                End If
            End If
        End Set
    End Property
    Public Property CountEnabledY As Boolean
        Get
            Return _CountEnabledY
        End Get
        Set(ByVal value As Boolean)
            If _CountEnabledY <> value Then
                _CountEnabledY = value
                If value Then
                    Initial.Count.Y = Final.Count.Y
                Else
                    Initial.Count.Y = 0
                    RaiseEvent Recalculate(Me, EventArgs.Empty)
                End If
            End If
        End Set
    End Property
    Public Property SpacingEnabledX As Boolean
        Get
            Return _SpacingEnabledX
        End Get
        Set(ByVal value As Boolean)
            If _SpacingEnabledX <> value Then
                _SpacingEnabledX = value
                If value Then
                    Initial.Spacing.X = Final.Spacing.X
                Else
                    Initial.Spacing.X = 0
                    RaiseEvent Recalculate(Me, EventArgs.Empty)
                End If
            End If
        End Set
    End Property
    Public Property SpacingEnabledY As Boolean
        Get
            Return _SpacingEnabledY
        End Get
        Set(ByVal value As Boolean)
            If _SpacingEnabledY <> value Then
                _SpacingEnabledY = value
                If value Then
                    Initial.Spacing.Y = Final.Spacing.Y
                Else
                    Initial.Spacing.Y = 0
                    RaiseEvent Recalculate(Me, EventArgs.Empty)
                End If
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Fills Final in a fixed order: counts, then clamping to what fits, spacing, start offsets,
    ''' grid snapping, and finally publishing to the disabled axes. Each step reads values set by
    ''' the earlier ones, so the steps cannot be reordered freely.
    ''' </summary>
    Public Sub Calculate()
        ' With nothing to place, the result is an empty layout, and the Count/Spacing properties
        ' are not updated on this path.
        If DesiredItemCount <= 0 Then
            Final = New RectangularLayoutInfo
            Exit Sub
        End If
        ' Must run before the copy so that grid and continuous spacing defaults end up in both
        ' Initial and Final.
        InitializeGridAndInitialSpacing()
        Final = New RectangularLayoutInfo(Initial)
        Dim FinalLayout As RectangularLayoutInfo = Final
        ' Guards the divisions in the minimum-spacing and maximum-count steps. It changes the
        ' shared ItemSize instance in place.
        If ItemSize.X <= 0 Then ItemSize.X = 0.25
        If ItemSize.Y <= 0 Then ItemSize.Y = 0.25

        ' Per axis, the smallest allowed pitch is the largest of the item size, any fixed spacing
        ' and the grid cell. Despite its name, maxStartSpacing holds the number of such pitches
        ' that fit after the start offset, which is the largest item count per axis.
        Dim minSpacing As Vector3 = CalculateMinumumSpacing()
        Dim maxStartSpacing As Vector3 = CalculateMaximumItems(minSpacing)

        If FinalLayout.Count.X > 0 And FinalLayout.Count.Y > 0 Then
            'do nothing; count set by user both ways
        ElseIf FinalLayout.Count.X > 0 Then
            RoundItemCounts(False, True)
        ElseIf FinalLayout.Count.Y > 0 Then
            RoundItemCounts(True, False)
        Else
            ' Neither count is fixed, so the items are split to follow the area's aspect ratio.
            ' For Size 20 by 10 and 50 items, Ratio is 2, Count.Y = Round(Sqrt(25)) = 5, and
            ' RoundItemCounts then makes Count.X 50 / 5 = 10.
            Dim Ratio As Double = Size.X / Size.Y
            If Ratio >= 1 Then
                FinalLayout.Count.Y = Math.Max(Math.Round(Math.Sqrt(DesiredItemCount / Ratio), MidpointRounding.AwayFromZero), 1)
                RoundItemCounts(True, False)
            Else
                FinalLayout.Count.X = Math.Max(Math.Round(Math.Sqrt(DesiredItemCount * Ratio), MidpointRounding.AwayFromZero), 1)
                RoundItemCounts(False, True)
            End If
        End If

        ' Stops if either count or either maximum is zero, leaving Final with counts but no
        ' computed spacing or start offsets.
        If FinalLayout.Count.X = 0 Or FinalLayout.Count.Y = 0 Or maxStartSpacing.X = 0 Or maxStartSpacing.Y = 0 Then
            Exit Sub
        End If

        'check if the space is large enough to allow this count
        If Initial.Count.Y <= 0 AndAlso FinalLayout.Count.Y > maxStartSpacing.Y AndAlso _
            Initial.Count.X <= 0 AndAlso FinalLayout.Count.X > maxStartSpacing.X Then
            ' Only counts the user left unset are reduced to the maximum that fits. When one axis
            ' is clamped and the other is also free, the other is derived again from the clamped
            ' count and clamped in turn.
            FinalLayout.Count.Y = maxStartSpacing.Y
            FinalLayout.Count.X = maxStartSpacing.X
        ElseIf Initial.Count.Y <= 0 AndAlso FinalLayout.Count.Y > maxStartSpacing.Y Then
            FinalLayout.Count.Y = maxStartSpacing.Y
            If Initial.Count.X <= 0 Then
                RoundItemCounts(True, False)
                If FinalLayout.Count.X > maxStartSpacing.X Then FinalLayout.Count.X = maxStartSpacing.X
            End If
        ElseIf Initial.Count.X <= 0 AndAlso FinalLayout.Count.X > maxStartSpacing.X Then
            FinalLayout.Count.X = maxStartSpacing.X
            If Initial.Count.Y <= 0 Then
                RoundItemCounts(False, True)
                If FinalLayout.Count.Y > maxStartSpacing.Y Then FinalLayout.Count.Y = maxStartSpacing.Y
            End If
        End If

        'calculate spacing
        If FinalLayout.Spacing.X = 0 Then
            ' Unset spacing spreads the items over the area minus one item width. Size.X 20,
            ' ItemSize.X 1 and 10 items give 19 / 10 = 1.9.
            FinalLayout.Spacing.X = (Size.X - ItemSize.X) / FinalLayout.Count.X
        ElseIf Not ContinuousY Then
            ' A fixed spacing with room to spare is stretched to a whole multiple of itself.
            ' Spacing 1, Size.X 20, ItemSize.X 1 and 5 items give Floor(19 / 5) = 3, so the
            ' spacing becomes 3. For X this is skipped under ContinuousY, and for Y under
            ' ContinuousX, matching the flags that set those spacings.
            If FinalLayout.Count.X < maxStartSpacing.X AndAlso FinalLayout.Count.X > 0 Then 'compress the grid
                FinalLayout.Spacing.X *= Math.Max( _
                    Math.Floor((Size.X - ItemSize.X) / (FinalLayout.Spacing.X * (FinalLayout.Count.X - 0))), 1)
            End If
        End If
        If FinalLayout.Spacing.Y = 0 Then
            FinalLayout.Spacing.Y = (Size.Y - ItemSize.Y) / FinalLayout.Count.Y
        ElseIf Not ContinuousX Then
            If FinalLayout.Count.Y < maxStartSpacing.Y AndAlso FinalLayout.Count.Y > 0 Then 'compress the grid
                FinalLayout.Spacing.Y *= Math.Max( _
                    Math.Floor((Size.Y - ItemSize.Y) / (FinalLayout.Spacing.Y * (FinalLayout.Count.Y - 0))), 1)
            End If
        End If

        'check minimums
        FinalLayout.Spacing.X = Math.Max(FinalLayout.Spacing.X, minSpacing.X)
        ' Spacing is raised to the minimum pitch even when that makes a fixed count overrun Size.
        FinalLayout.Spacing.Y = Math.Max(FinalLayout.Spacing.Y, minSpacing.Y)

        'center or equally distribute by default
        If FinalLayout.StartSpacing.X = 0 Then
            ' Unset start offsets center the span between the first and last item. For 10 items at
            ' spacing 2 in Size.X 20, the span is 18, leaving a start of (20 - 18) / 2 = 1.
            FinalLayout.StartSpacing.X = (Size.X - (FinalLayout.Count.X - 1) * FinalLayout.Spacing.X) / 2
        End If
        If FinalLayout.StartSpacing.Y = 0 Then
            FinalLayout.StartSpacing.Y = (Size.Y - (FinalLayout.Count.Y - 1) * FinalLayout.Spacing.Y) / 2
        End If
        If FinalLayout.Count.X = 0 Or FinalLayout.Count.Y = 0 Then
            FinalLayout.StartSpacing.X = 0
            FinalLayout.StartSpacing.Y = 0
        End If

        'reset relevant spacing if count
        If FinalLayout.Count.X <= 1 Then FinalLayout.Spacing.X = 0
        ' Runs after the start offsets, so a single item on an axis still gets the centered start
        ' of Size / 2.
        If FinalLayout.Count.Y <= 1 Then FinalLayout.Spacing.Y = 0

        CalculateGridStartSpacing()

        ' Publishes the result to the disabled axes. Their setters leave Initial alone and raise
        ' nothing, because the axis is disabled.
        If Not CountEnabledX Then CountX = Final.Count.X
        If Not CountEnabledY Then CountY = Final.Count.Y
        If Not SpacingEnabledX Then SpacingX = Final.Spacing.X
        If Not SpacingEnabledY Then SpacingY = Final.Spacing.Y
    End Sub
    ''' <summary>
    ''' Turns the grid off when either cell size is non-positive and caps each cell at the area
    ''' size. Grid spacing fills only spacings the user left at zero. The continuous flags then fill
    ''' any still-zero spacing with the item size: ContinuousX sets the Y spacing and ContinuousY
    ''' the X spacing.
    ''' </summary>
    Private Sub InitializeGridAndInitialSpacing()
        If GridSize.X <= 0 Or GridSize.Y <= 0 Then ApplyGrid = False
        If GridSize.X > Size.X Then GridSize.X = Size.X
        If GridSize.Y > Size.Y Then GridSize.Y = Size.Y
        If ApplyGrid Then
            If Initial.Spacing.X = 0 Then Initial.Spacing.X = GridSize.X
            If Initial.Spacing.Y = 0 Then Initial.Spacing.Y = GridSize.Y
        End If
        If ContinuousX And Initial.Spacing.Y = 0 Then Initial.Spacing.Y = ItemSize.Y
        If ContinuousY And Initial.Spacing.X = 0 Then Initial.Spacing.X = ItemSize.X
    End Sub
    ''' <summary>
    ''' Final.Spacing is still the copy of Initial at this point, so a user-fixed spacing raises the
    ''' minimum.
    ''' </summary>
    Private Function CalculateMinumumSpacing() As Vector3
        Dim minSpacing As New Vector3
        minSpacing.X = Math.Max(ItemSize.X, Final.Spacing.X)
        If ApplyGrid Then
            minSpacing.X = Math.Max(minSpacing.X, GridSize.X)
        End If
        minSpacing.Y = Math.Max(ItemSize.Y, Final.Spacing.Y)
        If ApplyGrid Then
            minSpacing.Y = Math.Max(minSpacing.Y, GridSize.Y)
        End If
        Return minSpacing
    End Function
    ''' <summary>
    ''' Floors (Size - start offset) / pitch per axis. Size.X 20, no start offset and pitch 2 give
    ''' 10.
    ''' </summary>
    Private Function CalculateMaximumItems(ByVal minSpacing As Vector3) As Vector3
        Dim maxStartSpace As New Vector3
        maxStartSpace.X = Math.Floor((Size.X - Final.StartSpacing.X) / minSpacing.X)
        maxStartSpace.Y = Math.Floor((Size.Y - Final.StartSpacing.Y) / minSpacing.Y)
        Return maxStartSpace
    End Function
    ''' <summary>
    ''' Derives one axis count from the other and DesiredItemCount. Maximum floors, so the total
    ''' does not exceed the desired number; Minimum takes the ceiling, so the total reaches it; any
    ''' other mode rounds half away from zero. For 50 items and 7 columns these give 7, 8 and 7
    ''' rows. A zero source count yields zero, except under Minimum, which yields 1 and also sets
    ''' the source to 1.
    ''' </summary>
    Private Sub RoundItemCounts(ByVal RoundCountX As Boolean, ByVal RoundCountY As Boolean)
        With Final
            If RoundCountY Then
                If Criterion = CriterionMode.Maximum Then
                    If .Count.X = 0 Then
                        .Count.Y = 0
                    Else
                        .Count.Y = Math.Floor(DesiredItemCount / .Count.X)
                    End If
                ElseIf Criterion = CriterionMode.Minimum Then
                    If .Count.X = 0 Then
                        .Count.Y = 1
                    Else
                        .Count.Y = Math.Ceiling(DesiredItemCount / .Count.X)
                    End If
                    If .Count.X = 0 And DesiredItemCount > 0 Then .Count.X = 1
                Else
                    If .Count.X = 0 Then
                        .Count.Y = 0
                    Else
                        .Count.Y = Math.Round(DesiredItemCount / .Count.X, MidpointRounding.AwayFromZero)
                    End If
                End If
            End If
            If RoundCountX Then
                If Criterion = CriterionMode.Maximum Then
                    If .Count.Y = 0 Then
                        .Count.X = 0
                    Else
                        .Count.X = Math.Floor(DesiredItemCount / .Count.Y)
                    End If
                ElseIf Criterion = CriterionMode.Minimum Then
                    If .Count.Y = 0 Then
                        .Count.X = 1
                    Else
                        .Count.X = Math.Ceiling(DesiredItemCount / .Count.Y)
                    End If
                    If .Count.Y = 0 And DesiredItemCount > 0 Then .Count.Y = 1
                Else
                    If .Count.Y = 0 Then
                        .Count.X = 0
                    Else
                        .Count.X = Math.Round(DesiredItemCount / .Count.Y, MidpointRounding.AwayFromZero)
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Only start offsets the user left unset are snapped: each goes through CeilingNearest with
    ''' the grid size and then has half a cell subtracted. CenterGrid then shifts both axes by the
    ''' computed offset, which is also kept for CenterCeilingGridOffset.
    ''' </summary>
    Private Sub CalculateGridStartSpacing()
        If ApplyGrid Then
            If Initial.StartSpacing.X = 0 Then Final.StartSpacing.X = ValrefenMath.ValrefenMath.CeilingNearest(Final.StartSpacing.X, GridSize.X) - GridSize.X / 2
            If Initial.StartSpacing.Y = 0 Then Final.StartSpacing.Y = ValrefenMath.ValrefenMath.CeilingNearest(Final.StartSpacing.Y, GridSize.Y) - GridSize.Y / 2
            'now center the grid as set by input values
            If CenterGrid Then
                _CenterCeilingGridOffset = CalculateCenterCeilingGridOffset()
                Final.StartSpacing.X += CenterCeilingGridOffset.X
                Final.StartSpacing.Y += CenterCeilingGridOffset.Y
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns half the difference between the far-side margin and the start offset; adding it to
    ''' the start makes both margins equal. For Size.X 20, spacing 2, 8 items and start 1.5, the far
    ''' margin is 20 - 14 - 1.5 = 4.5. The offset is then (4.5 - 1.5) / 2 = 1.5, and the new start
    ''' of 3 leaves 3 on each side.
    ''' </summary>
    Private Function CalculateCenterCeilingGridOffset() As Vector3
        If CenterGrid Then
            Dim RemainingMargin As New Vector3( _
                Size.X - Final.Spacing.X * (Final.Count.X - 1) - Final.StartSpacing.X, _
                Size.Y - Final.Spacing.Y * (Final.Count.Y - 1) - Final.StartSpacing.Y, _
                0)
            Dim MarginDifference As Vector3 = RemainingMargin - Final.StartSpacing
            Dim Result As Vector3 = MarginDifference / 2
            Return Result
        Else
            Return Vector3.Origin
        End If
    End Function
    Public ReadOnly Property CenterCeilingGridOffset As Vector3
        Get
            Return _CenterCeilingGridOffset
        End Get
    End Property
    ''' <summary>
    ''' Checks the grid size even when ApplyGrid is off, so a layout without a positive grid size is
    ''' never valid.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            If ItemCount = 0 Then Return False
            If GridSize.X <= 0 Then Return False
            If GridSize.Y <= 0 Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Relative gap between the area's aspect ratio and the column-to-row ratio. Size 20 by 10 with
    ''' 10 by 5 items gives 0, and with 8 by 5 items gives |2 - 1.6| / 2 = 0.2.
    ''' </summary>
    <NotifyPropertyChangedSafe()> _
    Public ReadOnly Property FinalAspectRatioVariance As Double
        Get
            With Final
                Dim actualRatio As Double = Size.X / Size.Y
                Dim countRatio As Double = .Count.X / .Count.Y
                Dim spacingRatio As Double = .Spacing.X / .Spacing.Y
                Dim ratioRatio As Double = (.Count.X - 1) * .Spacing.X / ((.Count.Y - 1) * .Spacing.Y)
                Return Math.Abs(actualRatio - countRatio) / actualRatio
            End With
        End Get
    End Property

#Region "Constructors"
    Public Sub New()
        Initialize()
    End Sub
    Public Sub New(ByVal layout As RectangularLayout)
        Initialize()
        [Set](layout)
    End Sub
    ''' <summary>
    ''' Size, ItemSize and GridSize are copied into the existing instances, while Initial and Final
    ''' become new copies. The enable flags are set before the values: enabling copies the new
    ''' Final's value into Initial, and the value setters that follow then overwrite Initial for
    ''' enabled axes and raise Recalculate when the value changes.
    ''' </summary>
    Public Sub [Set](ByVal layout As RectangularLayout)
        With layout
            Size.Set(.Size)
            ItemSize.Set(.ItemSize)
            DesiredItemCount = .DesiredItemCount
            Initial = New RectangularLayoutInfo(.Initial)
            Final = New RectangularLayoutInfo(.Final)
            GridSize.Set(.GridSize)
            ApplyGrid = .ApplyGrid
            CenterGrid = .CenterGrid
            ContinuousX = .ContinuousX
            ContinuousY = .ContinuousY
            Criterion = .Criterion
            CountEnabledX = .CountEnabledX
            CountEnabledY = .CountEnabledY
            SpacingEnabledX = .SpacingEnabledX
            SpacingEnabledY = .SpacingEnabledY
            CountX = .CountX
            CountY = .CountY
            SpacingX = .SpacingX
            SpacingY = .SpacingY
        End With
    End Sub
    Private Sub Initialize()
        Size = New Vector3WithEvents
        ItemSize = New Vector3WithEvents
        Initial = New RectangularLayoutInfo
        Final = New RectangularLayoutInfo
        GridSize = New Vector3WithEvents
        InitializeEventHandlers()
    End Sub
    ''' <summary>
    ''' The Initial and Final vectors both route to the same handlers, which read only Final. The
    ''' casts require the vector types to implement INotifyPropertyChanged.
    ''' </summary>
    Private Sub InitializeEventHandlers()
        AddHandler CType(Initial.Count, INotifyPropertyChanged).PropertyChanged, AddressOf OnCountChanged
        AddHandler CType(Initial.Spacing, INotifyPropertyChanged).PropertyChanged, AddressOf OnSpacingChanged
        AddHandler CType(Final.Count, INotifyPropertyChanged).PropertyChanged, AddressOf OnCountChanged
        AddHandler CType(Final.Spacing, INotifyPropertyChanged).PropertyChanged, AddressOf OnSpacingChanged
    End Sub
    ''' <summary>
    ''' The data contract serializer runs no constructor, so this creates the vector and layout
    ''' objects the members start from.
    ''' </summary>
    <OnDeserializing()> _
    Private Sub OnDeserializingMethod(ByVal context As StreamingContext)
        Initialize()
    End Sub
    ''' <summary>
    ''' Handlers are attached again because deserialization replaced Initial and Final with new
    ''' instances.
    ''' </summary>
    <OnDeserialized()> _
    Private Sub OnDeserializedMethod(ByVal context As StreamingContext)
        InitializeEventHandlers()
    End Sub
#End Region

    ''' <summary>
    ''' Keeps the backing fields of disabled axes in step with Final without going through the
    ''' setters, so no Recalculate is raised.
    ''' </summary>
    Private Sub OnCountChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        If Not CountEnabledX Then _CountX = Final.Count.X
        If Not CountEnabledY Then _CountY = Final.Count.Y
    End Sub
    Private Sub OnSpacingChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        If Not SpacingEnabledX Then _SpacingX = Final.Spacing.X
        If Not SpacingEnabledY Then _SpacingY = Final.Spacing.Y
    End Sub
End Class
