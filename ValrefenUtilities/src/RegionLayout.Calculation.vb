' Lays copies of an item shape out in rows and columns inside a boundary region, searching for a
' column and row count whose number of fitting items meets the ItemCount criterion. Calculate
' first prepares a working area: it rotates the boundary by LayoutRotation, shrinks it by
' BoundaryOffset and subtracts the grown mask. It then scales a target count over several passes
' and, if no pass is accepted, tries neighbouring column and row counts around the best result so
' far. Each candidate builds a RectangularLayout, places and validates items, and is cached in
' Results under its final layout's text, so the two searches share and skip layouts already tried.
Imports System.Runtime.Serialization

Partial Public Class RegionLayout

#Region "Properties"

    ''' <summary>
    ''' Calculate rotates this region in place by Transform before buffering it.
    ''' </summary>
    Public Property Boundary As Region3

    ''' <summary>
    ''' Working area for validation: the rotated boundary shrunk by BoundaryOffset, minus the
    ''' buffered mask. Nothing when buffering or subtraction leaves nothing, which makes Calculate
    ''' stop early.
    ''' </summary>
    Private _ModifiedBoundary As Region3
    ''' <summary>
    ''' The boundary reduced by BoundaryOffset
    ''' </summary>
    Public ReadOnly Property ModifiedBoundary As Region3
        Get
            Return _ModifiedBoundary
        End Get
    End Property

    ''' <summary>
    ''' Axis-aligned rectangle with ModifiedBoundary's extents, centred on the midpoint of its
    ''' minimum and maximum.
    ''' </summary>
    Private _BoundingRectangle As Polygon3
    ReadOnly Property BoundingRectangle As Polygon3
        Get
            Return _BoundingRectangle
        End Get
    End Property

    Private _Transform As Transform3
    ReadOnly Property Transform As Transform3
        Get
            ' Built on first read and then kept, so later changes to LayoutRotation do not reach
            ' this value through the getter.
            If _Transform Is Nothing Then _Transform = Me.CalculateTransform
            Return _Transform
        End Get
    End Property

    Private _ItemTransform As Transform3
    ReadOnly Property ItemTransform As Transform3
        Get
            ' Cached on first read like Transform; Set does not copy it, so a copied layout builds
            ' its own from its insertion point and rotation.
            If _ItemTransform Is Nothing Then _ItemTransform = Me.CalculateItemTransform
            Return _ItemTransform
        End Get
    End Property

    Public Property ItemShape As Region3
    Public Property ItemInsertionPoint As Vector3WithEvents
    ''' <summary>
    ''' Degrees; converted with ToRadians wherever it is applied.
    ''' </summary>
    Public Property ItemRotation As Double
    Public Property Mask As Region3
    Public Property ItemCount As Criterion
    Public Property RectangularLayout As RectangularLayout
    ''' <summary>
    ''' A positive value shrinks the boundary, because it is passed negated to Buffer.
    ''' </summary>
    Public Property BoundaryOffset As Double
    ''' <summary>
    ''' A positive value grows the mask before it is subtracted, keeping items further from it.
    ''' </summary>
    Public Property MaskOffset As Double
    ''' <summary>
    ''' Degrees; the boundary is turned by the negative of this so rows and columns run along the
    ''' axes.
    ''' </summary>
    Public Property LayoutRotation As Double
    Public Property LayoutOffset As Vector3WithEvents

    ''' <summary> 
    ''' Enables or disables usage of X and Y offset values
    ''' </summary>  
    Public Property LayoutOffsetEnabled As Boolean
        Get
            Return _LayoutOffsetEnabled
        End Get
        Set(value As Boolean)
            ' The flag also switches RectangularLayout's count and spacing flags, so
            ' RectangularLayout must already exist, as Initialize ensures.
            _LayoutOffsetEnabled = value
            With Me.RectangularLayout
                .CountEnabledX = _LayoutOffsetEnabled
                .CountEnabledY = _LayoutOffsetEnabled
                .SpacingEnabledX = _LayoutOffsetEnabled
                .SpacingEnabledY = _LayoutOffsetEnabled
            End With
        End Set
    End Property
    ''' <summary>
    ''' Converted to an integer shift; row y moves right by (y Mod shift) of the spacing divided by
    ''' shift. Values below 1 give no stagger.
    ''' </summary>
    Public Property Stagger As StaggerSpacing
    Public Property ApplyGrid As Boolean
    Public Property CenterGrid As Boolean
    Public Property GridSize As Vector3WithEvents
    Public Property GridOrigin As Vector3WithEvents
    Public Property GridOffset As Vector3WithEvents
    Public Property GridOffsetX As Double
        Get
            Return Me.GridOffset.X
        End Get
        Set(value As Double)
            ' VB Mod keeps the sign of the value, so with GridSize.X 10, 23 becomes 3 and -23
            ' becomes -3. A zero size stores the value unchanged.
            If Me.GridSize.X <> 0 Then value = value Mod Me.GridSize.X
            Me.GridOffset.X = value
        End Set
    End Property
    Public Property GridOffsetY As Double
        Set(value As Double)
            If Me.GridSize.Y <> 0 Then value = value Mod Me.GridSize.Y
            Me.GridOffset.Y = value
        End Set
        Get
            Return Me.GridOffset.Y
        End Get
    End Property
    Public Property Grid As List(Of Region3)
    ''' <summary>
    ''' When False, the initial search returns a met result only for a desired count of 0, and the
    ''' secondary search never returns early, leaving the choice to FindTheBestResult.
    ''' </summary>
    Public Property ReturnFirstValidResult As Boolean
    Public Property CalculationDepth As RegionLayoutCalculationDepth
    ''' <summary>
    ''' Maximum number of scaling passes in CalculateInitialIterations; half of it, but at least 2,
    ''' is also the stall window used there.
    ''' </summary>
    Private ReadOnly Property InitialIterationCount As Integer
        Get
            Select Case Me.CalculationDepth
                Case RegionLayoutCalculationDepth.Low
                    Return 4
                Case RegionLayoutCalculationDepth.Medium
                    Return 6
                Case RegionLayoutCalculationDepth.High
                    Return 8
                Case Else
                    Return 6
            End Select
        End Get
    End Property
    ''' <summary>
    ''' How many columns and rows either side of the seed the secondary search tries; High gives a 7
    ''' by 7 block, 48 layouts besides the seed.
    ''' </summary>
    Private ReadOnly Property SecondaryIterationRange As Integer
        Get
            Select Case Me.CalculationDepth
                Case RegionLayoutCalculationDepth.Low
                    Return 1
                Case RegionLayoutCalculationDepth.Medium
                    Return 2
                Case RegionLayoutCalculationDepth.High
                    Return 3
                Case Else
                    Return 2
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The final result when the calculation is complete.
    ''' </summary>
    ReadOnly Property Result As RegionLayoutResult
        Get
            Return _Result
        End Get
    End Property

#End Region

#Region "Initialize"

    ''' <summary>
    ''' Creates the sub-objects that Set, the LayoutOffsetEnabled setter and the calculation
    ''' dereference, then wires event handlers.
    ''' </summary>
    Sub Initialize()
        Me.Boundary = New Region3
        Me.ItemShape = New Region3
        Me.ItemInsertionPoint = New Vector3WithEvents
        Me.ItemCount = New Criterion
        Me.RectangularLayout = New RectangularLayout
        Me.LayoutOffset = New Vector3WithEvents
        Me.GridSize = New Vector3WithEvents
        Me.GridOrigin = New Vector3WithEvents
        Me.GridOffset = New Vector3WithEvents

        Me.InitializeEventHandlers()
    End Sub

    Private Sub InitializeCustom()

    End Sub

    ''' <summary>
    ''' Runs before serialized fields are filled in, so members missing from the stream keep these
    ''' defaults.
    ''' </summary>
    <OnDeserializing()> Private Sub Initialize(ByVal context As StreamingContext)
        Me.Initialize()
    End Sub

    <OnDeserialized()> Private Sub InitializeAfterDeserialization(ByVal context As StreamingContext)
        ' Handlers are wired again once deserialization has replaced the instances created during
        ' deserializing.
        Me.InitializeEventHandlers()
    End Sub

#End Region

#Region "Set"

    ''' <summary>
    ''' Regions, the working boundary, bounding rectangle and transform are copied into new
    ''' instances. Vector, criterion and rectangular-layout values are copied into this object's
    ''' existing instances, so those instances stay in place. The Grid list is shared, not copied.
    ''' </summary>
    Public Sub [Set](layout As RegionLayout)

        With layout
            Me.Boundary = New Region3(.Boundary)
            Me.ItemShape = New Region3(.ItemShape)
            Me.ItemInsertionPoint.Set(.ItemInsertionPoint)
            Me.ItemRotation = .ItemRotation
            If .Mask Is Nothing Then
                Me.Mask = Nothing
            Else
                Me.Mask = New Region3(.Mask)
            End If
            Me.ItemCount.Set(.ItemCount)
            Me.RectangularLayout.Set(.RectangularLayout)
            Me.BoundaryOffset = .BoundaryOffset
            Me.MaskOffset = .MaskOffset
            Me.LayoutRotation = .LayoutRotation
            Me.LayoutOffset.Set(.LayoutOffset)
            ' Writes the backing field directly, so the setter's push into RectangularLayout does
            ' not run here; RectangularLayout.Set above carries those flags over.
            Me._LayoutOffsetEnabled = .LayoutOffsetEnabled
            Me.Stagger = .Stagger
            Me.ApplyGrid = .ApplyGrid
            Me.CenterGrid = .CenterGrid
            Me.GridSize.Set(.GridSize)
            Me.GridOrigin.Set(.GridOrigin)
            Me.GridOffset.Set(.GridOffset)
            Me.Grid = .Grid
            Me.ReturnFirstValidResult = .ReturnFirstValidResult
            Me.CalculationDepth = .CalculationDepth

            Me._ModifiedBoundary = New Region3(._ModifiedBoundary)
            Me._BoundingRectangle = New Polygon3(._BoundingRectangle)
            Me._Transform = New Transform3(._Transform)
        End With


    End Sub

    ''' <summary>
    ''' Restores a finished calculation: the layout settings first, then the result and the result's
    ''' own rectangular layout over the copied one.
    ''' </summary>
    Public Sub [Set](layout As RegionLayout, result As RegionLayoutResult)
        Me.Set(layout)
        Me._Result = result
        Me.RectangularLayout.Set(result.RectangularLayout)
    End Sub

#End Region


    ''' <summary>
    ''' Rotation about Z by minus LayoutRotation; with 30 degrees the boundary turns by -30 so the
    ''' layout grid is axis-aligned.
    ''' </summary>
    Function CalculateTransform() As Transform3
        Dim result As New Transform3
        result.RotateZ(-ToRadians(Me.LayoutRotation))
        Return result
    End Function


    ''' <summary>
    ''' Moves the insertion point to the origin and then rotates, so each item copy can later be
    ''' placed by translating to its position.
    ''' </summary>
    Function CalculateItemTransform() As Transform3
        Dim result As New Transform3
        result.TranslateToOrigin(Me.ItemInsertionPoint)
        result.RotateZ(ToRadians(Me.ItemRotation))
        Return result
    End Function

#Region "Calculate"

    Sub Calculate()
        'Verify that the required properties have been specified
        If Me.Boundary Is Nothing Then Exit Sub

        ' Must run before the searches, because it builds ModifiedBoundary and resets Results,
        ' which every candidate relies on.
        Me.InitializeCalculation()

        If Me.ModifiedBoundary Is Nothing Then Exit Sub

        Debug.Print("RegionLayout_Calculate:  Initial:  {0}", Me.RectangularLayout.Initial)

        ' Nothing here means no pass was accepted, so the best result stored so far seeds the
        ' neighbour search.
        Me._Result = Me.CalculateInitialIterations
        If Me._Result Is Nothing Then
            'Identify the closest result to the target count
            Dim seed As RegionLayoutResult = Me.FindTheBestResult(Me.Results.Values)
            Me._Result = Me.CalculateSecondaryIterations(seed)
        End If

        ' Falls back to the best stored result when neither search returned one.
        If Me._Result Is Nothing Then Me._Result = Me.FindTheBestResult(Me.Results.Values)

        Me.FinalizeCalculation()

    End Sub

    ''' <summary>
    ''' Scales a target count toward the desired count. With 100 desired: 0 found doubles the count;
    ''' 80 found gives 100/80*0.937, about 1.17, as a growth factor; 120 found (too high) scales by
    ''' 100/120.
    ''' </summary>
    Private Function CalculateInitialIterations() As RegionLayoutResult
        Dim count As Double = Me.ItemCount.DesiredValue

        'Make initial calculations to identify the minimum and maximum result
        For i = 1 To Me.InitialIterationCount
            Dim result = Me.CalculateResult(count)

            ' A result that meets the count ends the search, but it is returned only if the first
            ' valid result is wanted or the desired count is 0.
            If result.ItemCount.IsMet Then Return If(Me.ReturnFirstValidResult = True OrElse result.ItemCount.DesiredValue = 0, result, Nothing)

            If result.ItemCount.CalculatedResult = CriterionResult.TooLow Then
                If result.ItemCount.CalculatedValue = 0 Then
                    count *= 2
                Else
                    Dim proportion As Double = result.ItemCount.DesiredValue / result.ItemCount.CalculatedValue * 0.937
                    If count * proportion > count Then
                        count *= proportion
                    Else
                        ' When the damped factor would not grow the count (for example, 95 found
                        ' for 100 desired gives 0.986), the count is scaled by itself over the
                        ' found count instead, 100 to about 105.3.
                        count *= count / result.ItemCount.CalculatedValue
                    End If
                End If
            ElseIf result.ItemCount.CalculatedResult = CriterionResult.TooHigh Then
                count *= result.ItemCount.DesiredValue / result.ItemCount.CalculatedValue
            End If

            ' Stall check: Medium gives a window of 3; if the last 3 stored results all have the
            ' same number of valid items, scaling is no longer changing anything.
            Dim referenceDepth As Integer = Math.Max(CInt(Me.InitialIterationCount / 2), 2)
            If Me.Results.Count >= referenceDepth Then
                If Me.Results.Values.Skip(Math.Max(0, Me.Results.Values.Count - referenceDepth)).Select(Function(x) x.ValidItems.Count).Distinct.Count = 1 Then Exit For
            End If

        Next

        Return Nothing

    End Function

    Private Function CalculateSecondaryIterations(seed As RegionLayoutResult) As RegionLayoutResult
        'Test all possibilities arround the seed value            
        Dim x As Integer = 0
        ' x and y step through 0, 1, -1, 2, -2 and so on, so nearer neighbours of the seed's
        ' column and row counts are tried first.
        Do While Math.Abs(x) <= Me.SecondaryIterationRange
            Dim y As Integer = 0
            Do While Math.Abs(y) <= Me.SecondaryIterationRange
                ' Skips the seed itself, which is already stored.
                If x <> 0 OrElse y <> 0 Then
                    Dim offset As New Vector3(seed.RectangularLayout.Final.Count)
                    offset.X += x
                    offset.Y += y

                    ' Only layouts with at least one column and one row are tried.
                    If CInt(offset.X) > 0 AndAlso CInt(offset.Y) > 0 Then
                        Dim result = Me.CalculateResult(offset)
                        If result IsNot Nothing Then
                            If Me.ReturnFirstValidResult AndAlso result.ItemCount.IsMet Then Return result
                        End If
                    End If
                End If

                y *= -1
                If y >= 0 Then y += 1
            Loop

            x *= -1
            If x >= 0 Then x += 1
        Loop

        Return Nothing

    End Function

#End Region

#Region "CalculateResult"

    ''' <summary>
    ''' Returns the stored result when the layout resolves to a key already tried. A new result is
    ''' returned even if AddResult does not store it as unique.
    ''' </summary>
    Private Function CalculateResult(count As Double) As RegionLayoutResult
        Dim result As New RegionLayoutResult
        With result
            .RectangularLayout = Me.CalculateRectangularLayout(count)
            If Me.Results.ContainsKey(.RectangularLayout.Final.ToString) Then
                Return Me.Results(.RectangularLayout.Final.ToString)
            End If

            .ItemOrigin = Me.CalculateItemOrigin(.RectangularLayout)
            .Items = Me.GenerateLayoutItems(.RectangularLayout, .ItemOrigin)
            .ItemCount = New Criterion(Me.ItemCount)
            .ItemCount.CalculatedValue = .ValidItems.Count
        End With

        Me.AddResult(result)

        Return result

    End Function

    ''' <summary>
    ''' Unlike the count version, returns Nothing for a layout already tried, so the neighbour
    ''' search only evaluates new layouts.
    ''' </summary>
    Private Function CalculateResult(count As Vector3) As RegionLayoutResult
        Dim result As New RegionLayoutResult
        With result
            .RectangularLayout = Me.CalculateRectangularLayout(count)
            If Me.Results.ContainsKey(.RectangularLayout.Final.ToString) Then
                Return Nothing
            End If

            .ItemOrigin = Me.CalculateItemOrigin(.RectangularLayout)
            .Items = Me.GenerateLayoutItems(.RectangularLayout, .ItemOrigin)
            .ItemCount = New Criterion(Me.ItemCount)
            .ItemCount.CalculatedValue = .ValidItems.Count
        End With

        Me.AddResult(result)

        Return result

    End Function

    Private Sub AddResult(result As RegionLayoutResult)
        If Me.ResultIsUnique(result) Then

            Me.Results.Add(result.RectangularLayout.Final.ToString, result)
        End If
    End Sub

    ''' <summary>
    ''' Linear scan over all stored results for one that ResultsAreRedundant matches.
    ''' </summary>
    Private Function ResultIsUnique(result As RegionLayoutResult) As Boolean
        For Each x As RegionLayoutResult In Me.Results.Values
            If RegionLayoutResult.ResultsAreRedundant(result, x) Then Return False
        Next
        Return True
    End Function

    Private Sub InitializeCalculation()
        Me._Result = Nothing
        Me.Results = New Dictionary(Of String, RegionLayoutResult)

        ' Z is zeroed so all placement happens in the XY plane.
        Me.ItemInsertionPoint.Z = 0
        Me.LayoutOffset.Z = 0
        Me.GridSize.Z = 0
        Me.GridOrigin.Z = 0
        Me.GridOffset.Z = 0

        Me.Boundary.Transform(Me.Transform)
        Me._ModifiedBoundary = Me.Boundary.Buffer(-Me.BoundaryOffset, 6)
        If Me._ModifiedBoundary Is Nothing Then Exit Sub

        If Not Me.Mask Is Nothing Then
            ' The mask is rotated in place by the same transform so it lines up with the rotated
            ' boundary.
            Me.Mask.Transform(Me.Transform)
            Dim mask = Me.Mask.Buffer(Me.MaskOffset, 6)
            If Not mask Is Nothing Then
                Me._ModifiedBoundary = Region3.Merge(Me._ModifiedBoundary, mask, SurfaceBooleanOperation.Subtract)
            End If
        End If

        If Me._ModifiedBoundary Is Nothing Then Exit Sub

        With Me._ModifiedBoundary
            Me._BoundingRectangle = Polygon3.CreateRectangle(.Extents.X, .Extents.Y, Vector3.MidPoint(.Maximum, .Minimum))
        End With

        With Me.RectangularLayout
            .ApplyGrid = Me.ApplyGrid
            .CenterGrid = Me.CenterGrid
            .GridSize = New Vector3WithEvents(Me.GridSize)
        End With

        ' Grid points and the item shape are transformed in place into the layout frame, matching
        ' the rotated boundary.
        Me.GridOrigin.Transform(Me.Transform)
        Me.GridOffset.Transform(Me.Transform)
        Me.ItemShape.Transform(Me.ItemTransform)
    End Sub

#End Region

#Region "CalculateRectangularLayout"

    ''' <summary>
    ''' Lets RectangularLayout work out its own columns and rows for the target count.
    ''' </summary>
    Private Function CalculateRectangularLayout(count As Double) As RectangularLayout
        Dim result As RectangularLayout = Me.CreateRectangularLayout
        With result
            .DesiredItemCount = count
            .Calculate()
        End With
        Return result
    End Function

    Private Function CalculateRectangularLayout(count As Vector3) As RectangularLayout
        Dim result As RectangularLayout = Me.CreateRectangularLayout
        With result
            ' For columns 3 and rows 4 the target becomes 12, and the initial counts are set to 3
            ' by 4 unless already given.
            .DesiredItemCount = count.X * count.Y

            'Specify rectangle dimensions to exclude extreme dimensions that otherwise arise when calculating options with only one row or column
            If .Initial.Count.X = 0 Then .Initial.Count.X = count.X
            If .Initial.Count.Y = 0 Then .Initial.Count.Y = count.Y
            .Calculate()
        End With
        Return result
    End Function

    Private Function CreateRectangularLayout() As RectangularLayout
        ' Each candidate starts from a copy of the configured RectangularLayout, sized to the
        ' working area and the transformed item shape.
        Dim result As New RectangularLayout(Me.RectangularLayout)
        With result
            .Size = New Vector3WithEvents(Me.ModifiedBoundary.Extents)
            .ItemSize = New Vector3WithEvents(Me.ItemShape.Extents)
        End With
        Return result
    End Function

#End Region

#Region "GenerateLayoutItems"

    Private Function GenerateLayoutItems(layout As RectangularLayout, itemOrigin As Vector3) As List(Of RegionLayoutItem)
        Dim result As New List(Of RegionLayoutItem)
        Dim insertionPoint As New Vector3(Me.ItemInsertionPoint.X, Me.ItemInsertionPoint.Y, 0)

        ' Diagonal length of the item shape's bounding box, used as a clearance distance in
        ' ItemIsValid.
        Dim extent As Double = Me.ItemShape.Extents.Magnitude

        With layout.Final

            ' With a single column or row the cell spans the whole layout in that direction
            ' instead of one spacing.
            Dim itemSizeX As Double = If(.Count.X <= 1, layout.Size.X, .Spacing.X)
            Dim itemSizeY As Double = If(.Count.Y <= 1, layout.Size.Y, .Spacing.Y)

            For x As Integer = 0 To CInt(.Count.X) - 1
                Dim posX As Double = itemOrigin.X + x * .Spacing.X

                For y As Integer = 0 To CInt(.Count.Y) - 1
                    Dim posY As Double = itemOrigin.Y + y * .Spacing.Y

                    Dim shift As Integer = Math.Max(CInt(Me.Stagger), 1)
                    ' With Stagger 2 and spacing 5, odd rows shift right by 2.5 and even rows not
                    ' at all.
                    Dim staggerX As Double = (y Mod shift) * (.Spacing.X / shift)

                    Dim item As New RegionLayoutItem
                    With item
                        .Position = New Vector3(posX + staggerX, posY, 0)
                        .Rotation = Me.ItemRotation
                        .Cell = Polygon3.CreateRectangle(itemSizeX, itemSizeY, .Position)
                        .Row = y
                        .Column = x
                        .Geometry = New Region3(Me.ItemShape)
                        Dim geometryTransform As New Transform3
                        geometryTransform.Translate(.Position)
                        ' Turns each copy about its own position by the same angle applied to the
                        ' boundary, so its orientation relative to the original boundary is
                        ' preserved.
                        geometryTransform.Rotate(.Position, Vector3.UnitZ, -ToRadians(Me.LayoutRotation))
                        .Geometry.Transform(geometryTransform)

                        .IsValid = Me.ItemIsValid(item, extent)
                    End With

                    result.Add(item)

                Next
            Next
        End With

        Return result

    End Function

    ''' <summary>
    ''' The position must lie in the working area. If it is further from the edge than the item's
    ''' diagonal, the item fits without a full test. For example, with 3 by 4 extents the diagonal
    ''' is 5, so 6 from the edge passes directly. Nearer the edge, the geometry itself must be
    ''' contained.
    ''' </summary>
    Private Function ItemIsValid(item As RegionLayoutItem, itemExtents As Double) As Boolean

        Dim dArea As Double = Me.ModifiedBoundary.DistanceToArea(item.Position)
        If dArea = 0 Then
            Dim dBoundary As Double = Me.ModifiedBoundary.DistanceToBoundary(item.Position)
            If dBoundary > itemExtents Then
                Return True
            Else
                Return Me.ModifiedBoundary.Contains(item.Geometry)
            End If
        Else
            Return False
        End If

    End Function

#End Region

#Region "CalculateItemOrigin"

    ''' <summary>
    ''' Starts at the working area's minimum plus the layout's start spacing.
    ''' </summary>
    Private Function CalculateItemOrigin(layout As RectangularLayout) As Vector3
        Dim result As Vector3 = Me.ModifiedBoundary.Minimum + layout.Final.StartSpacing
        If Me.ApplyGrid AndAlso Me.GridSize.X > 0 AndAlso Me.GridSize.Y > 0 Then
            ' Distance from the boundary minimum to a grid line through GridOrigin plus
            ' GridOffset, reduced to less than one grid size by Mod.
            Dim offset As Vector3 = Me.GridOrigin + Me.GridOffset - Me.ModifiedBoundary.Minimum
            offset.X = offset.X Mod Me.GridSize.X
            offset.Y = offset.Y Mod Me.GridSize.Y

            ' Folds the shift to at most half a cell either way: with GridSize.X 10, 7 becomes -3
            ' and -8 becomes 2.
            If Math.Abs(offset.X) > Me.GridSize.X / 2 Then offset.X = (Me.GridSize.X - Math.Abs(offset.X)) * -Math.Sign(offset.X)
            If Math.Abs(offset.Y) > Me.GridSize.Y / 2 Then offset.Y = (Me.GridSize.Y - Math.Abs(offset.Y)) * -Math.Sign(offset.Y)

            result += offset
        End If

        If Me.LayoutOffsetEnabled Then
            result += Me.LayoutOffset
        End If

        Return result
    End Function

#End Region

End Class
