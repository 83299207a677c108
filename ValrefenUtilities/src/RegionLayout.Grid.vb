Imports System.Runtime.Serialization
Imports MoreLinq

Partial Public Class RegionLayout

    ''' <summary>
    ''' Builds grid cells that cover the layout boundary, and returns the layout's geometry from its
    ''' working frame to its original coordinates. GenerateGrid steps outward from an aligned origin
    ''' in GridSize increments. It keeps each cell that intersects Boundary and clips the partial
    ''' ones. RestoreOriginalCoordinates first rebuilds Grid from the stored result's offset while
    ''' every input is still in the working frame. It then applies the inverse transform to each
    ''' geometry, including the new cells.
    ''' </summary>
    Private _Boundary As Region3

    Private _ItemShape As Region3

    Private _ItemInsertionPoint As Vector3WithEvents

    Private _ItemRotation As Double

    Private _Mask As Region3

    Private _ItemCount As Criterion

    Private _RectangularLayout As RectangularLayout

    Private _BoundaryOffset As Double

    Private _MaskOffset As Double

    Private _LayoutRotation As Double

    Private _LayoutOffset As Vector3WithEvents

    <DataMember(Name:="LayoutOffsetEnabled")>
    Private _LayoutOffsetEnabled As Boolean

#Region "Grid"

    Private Function GenerateGrid(offset As Vector3) As List(Of Region3)
        Dim cells As New List(Of Region3)
        ' With grid off or a non-positive cell size, an empty list is returned.
        If ApplyGrid AndAlso GridSize.X > 0 AndAlso GridSize.Y > 0 Then
            Dim origin As Vector3 = CType(GridOrigin, Vector3) + CType(GridOffset, Vector3) + CType(GridSize, Vector3) / 2 + offset
            ' The distance to each boundary edge is rounded up in GridSize steps, so the cells
            ' reach past the boundary but stay aligned to origin.
            Dim minX As Double = origin.X - ValrefenMath.ValrefenMath.CeilingNearest(origin.X - Boundary.Minimum.X, GridSize.X)
            Dim maxX As Double = origin.X + ValrefenMath.ValrefenMath.CeilingNearest(Boundary.Maximum.X - origin.X, GridSize.X)
            Dim minY As Double = origin.Y - ValrefenMath.ValrefenMath.CeilingNearest(origin.Y - Boundary.Minimum.Y, GridSize.Y)
            Dim maxY As Double = origin.Y + ValrefenMath.ValrefenMath.CeilingNearest(Boundary.Maximum.Y - origin.Y, GridSize.Y)
            ' Math.Round absorbs floating error in the division. Example: origin.X 5, GridSize.X 2
            ' and Boundary X from 0 to 9 give minX 5 - 6 = -1 and maxX 5 + 4 = 9. That yields i
            ' from 0 to 5, so six columns start at -1, 1, 3, 5, 7 and 9.
            For i As Integer = 0 To CInt(Math.Round((maxX - minX) / GridSize.X))
                Dim cellX As Double = minX + i * GridSize.X
                For j As Integer = 0 To CInt(Math.Round((maxY - minY) / GridSize.Y))
                    Dim cellY As Double = minY + j * GridSize.Y
                    Dim cell As New Region3(New Surface3(Polygon3.CreateRectangle(GridSize.X, GridSize.Y, New Vector3(cellX, cellY, 0))))
                    ' Boundary is the subject, so Contains means the cell lies wholly inside it.
                    Dim relation As GeometrySpatialRelationship(Of Region3, Region3) = Boundary.Relate(cell)
                    If relation.Intersects Then
                        ' Fully contained cells are kept whole. Cells that only overlap are
                        ' clipped to the boundary.
                        If relation.Contains Then
                            cells.Add(cell)
                        Else
                            Dim clipped As Region3 = Region3.Merge(cell, Boundary, SurfaceBooleanOperation.And)
                            ' A clip that yields Nothing is dropped.
                            If clipped IsNot Nothing Then cells.Add(clipped)
                        End If
                    End If
                Next
            Next
        End If
        Return cells
    End Function

    Private Sub RestoreOriginalCoordinates()
        ' This must run before Boundary, GridOrigin and GridOffset are inverted, because
        ' GenerateGrid reads all three and needs them in the same frame. The cells it makes are
        ' then inverted with the rest below.
        Grid = GenerateGrid(_Result.RectangularLayout.CenterCeilingGridOffset)
        ' The count and final layout come from the stored result, not from the current geometry.
        ItemCount.CalculatedValue = _Result.ValidItems.Count
        Me.RectangularLayout.Final = New RectangularLayoutInfo(_Result.RectangularLayout.Final)
        Boundary.Transform(Transform.Inverse)
        ModifiedBoundary.Transform(Transform.Inverse)
        If Mask IsNot Nothing Then Mask.Transform(Transform.Inverse)
        BoundingRectangle.Transform(Transform.Inverse)
        Results.Values.ForEach(Sub(x) x.Transform(Transform.Inverse))
        GridOrigin.Transform(Transform.Inverse)
        GridOffset.Transform(Transform.Inverse)
        Grid.ForEach(Sub(x) x.Transform(Transform.Inverse))
        ' ItemShape uses its own transform, not the layout's.
        ItemShape.Transform(ItemTransform.Inverse)
    End Sub

#End Region

End Class
