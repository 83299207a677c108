' Adapts polygon regions held in real coordinates to a polygon boolean engine that works on an
' integer grid. PolyBooleanFactory widens one pair of bounds to cover both input regions and
' validates contour winding on the grid. It then hands the engine an iterator that scales each
' vertex into the grid range. CalculateResult gives the engine a builder that receives the result
' through callbacks and maps grid coordinates back to real ones with the same bounds, optionally
' collecting triangles. In every region, each polygon's first contour is the outer boundary and
' any later contours are holes.
Imports System.Collections.Generic
Imports ComplexA5.PolyBoolean.c30

Namespace PolyBoolean

    Friend Class PolyBooleanVertex

        Public Const XYmin As Integer = -536870912 '  (-2^29)
        Public Const XYmax As Integer = 536870911 '  2^29-1
        Private Const Range As Integer = 1073741823 ' XYmax - XYmin

        ''' <summary>
        ''' X and Y are real coordinates. Xo and Yo keep the grid values only for vertices built
        ''' from grid coordinates; otherwise they are Integer.MinValue.
        ''' </summary>
        Public X, Y As Double
        Public Xo, Yo As Integer

        ' Initialize vertex by the given real coordinates 
        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
            Xo = Integer.MinValue
            Yo = Integer.MinValue
        End Sub

        ' Initializer vertex and calculate it's real coordinates by known boundaries 
        ' In this constructor we create vertex from integer coordinates.
        Public Sub New(ByVal boundsMin As PolyBooleanVertex, ByVal boundsMax As PolyBooleanVertex, ByVal x1 As Integer, ByVal y2 As Integer)
            Xo = x1
            Yo = y2
            ' Linear map from grid to real, with XYmin going to boundsMin and XYmax to boundsMax.
            ' Example: with X bounds 0..10, x1 = 0 gives 10 * 536870912 / 1073741823 ≈ 5.0.
            X = boundsMin.X + (boundsMax.X - boundsMin.X) * (x1 - XYmin) / Range
            Y = boundsMin.Y + (boundsMax.Y - boundsMin.Y) * (y2 - XYmin) / Range
        End Sub

        ' Calculate integer coordinates of the current vertex by the given boundaries 
        Public Sub ScaleToGrid(ByVal boundsMin As PolyBooleanVertex, ByVal boundsMax As PolyBooleanVertex, ByRef x1 As Integer, ByRef y2 As Integer)
            ' Inverse of the grid constructor, rounded to the nearest step (halves round to even),
            ' so boundsMin maps to XYmin and boundsMax maps to XYmax. If the bounds have zero
            ' width on an axis, 0/0 gives NaN and CInt raises OverflowException.
            Dim u As Double = (X - boundsMin.X) / (boundsMax.X - boundsMin.X) * Range
            x1 = XYmin + CInt(Math.Truncate(Math.Round(u)))
            Dim v As Double = (Y - boundsMin.Y) / (boundsMax.Y - boundsMin.Y) * Range
            y2 = XYmin + CInt(Math.Truncate(Math.Round(v)))
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("({0}, {1})", Format(X, "0.000"), Format(Y, "0.000"))
        End Function
    End Class

    Friend Class PolyBooleanContour
        Inherits List(Of PolyBooleanVertex)


    End Class

    Friend Class PolyBooleanPolygon
        Inherits List(Of PolyBooleanContour)


    End Class

    Friend Class PolyBooleanTriangle
        Public V1, V2, V3 As PolyBooleanVertex

        Public Sub New(ByVal v1 As PolyBooleanVertex, ByVal v2 As PolyBooleanVertex, ByVal v3 As PolyBooleanVertex)
            Me.V1 = v1
            Me.V2 = v2
            Me.V3 = v3
        End Sub
    End Class

    Friend Class PolyBooleanRegion
        Public Polygons As New List(Of PolyBooleanPolygon)
        Public Triangles As List(Of PolyBooleanTriangle) = Nothing
        ''' <summary>
        ''' Min and Max start inverted, so the first added vertex sets both of them.
        ''' </summary>
        Public Min As New PolyBooleanVertex(Double.MaxValue, Double.MaxValue)
        Public Max As New PolyBooleanVertex(Double.MinValue, Double.MinValue)

        ' Check validity of the contour. Apply the formula which calculated south area of the contour.
        ' Only inner contour can have south area.
        ' Outer contour is always counterclockwise, inner is clockwise.
        ' Real coordinates ot the vertices of the contour are used.
        Private Function IsContourOuter(ByVal contour As PolyBooleanContour) As Boolean
            Dim southArea As Double = 0
            Dim x1, y1 As Double
            With contour(contour.Count - 1)
                x1 = .X
                y1 = .Y
            End With
            Debug.WriteLine("-------------")
            For Each p2 As PolyBooleanVertex In contour
                Dim x2, y2 As Double
                x2 = p2.X
                y2 = p2.Y
                southArea += (x1 - x2) * (y1 + y2)
                Debug.Write("area=")
                Debug.Write(southArea)
                x1 = x2
                y1 = y2
            Next
            Debug.WriteLine("-------------")
            If southArea = 0 Then
                Throw New Exception("Degenerate contour!!!")
            End If
            Return (southArea > 0)
        End Function
        ' Check validity of the contour. Apply the formula which calculated south area of the contour.
        ' Only inner contour can have south area.
        ' Outer contour is always counterclockwise, inner is clockwise.
        ' Integer coordinates calculated from real coordinates are used.
        Private Function IsContourOuter(ByVal boundsMin As PolyBooleanVertex, ByVal boundsMax As PolyBooleanVertex, ByVal contour As PolyBooleanContour) As Boolean
            ' Same test on grid coordinates, so a contour too thin to survive rounding ends up
            ' with zero area and throws. The differences fit in Integer, but products of about
            ' 2^60 do not, so they are taken in Double.
            Dim x1, y1, x2, y2 As Integer
            Dim southArea As Double = 0
            contour(contour.Count - 1).ScaleToGrid(boundsMin, boundsMax, x1, y1)
            For Each p2 As PolyBooleanVertex In contour
                p2.ScaleToGrid(boundsMin, boundsMax, x2, y2)
                southArea += CDbl(x1 - x2) * CDbl(y1 + y2)
                x1 = x2
                y1 = y2
            Next
            If southArea = 0 Then
                Throw New Exception("Degenerate contour!!!")
            End If
            Return (southArea > 0)
        End Function

        ''' <summary>
        ''' Passes when every first contour is outer and every later contour is not. A polygon with
        ''' no contours passes.
        ''' </summary>
        Public Function Check() As Boolean
            For iPolygon As Integer = 0 To Polygons.Count - 1
                Dim p As PolyBooleanPolygon = Polygons(iPolygon)
                For iContour As Integer = 0 To p.Count - 1
                    Dim c As PolyBooleanContour = p(iContour)
                    If IsContourOuter(c) <> (iContour = 0) Then
                        Return False
                    End If
                Next
            Next
            Return True
        End Function


        ''' <summary>
        ''' Checks winding on the grid coordinates the engine will see and removes what fails. A
        ''' polygon whose first contour is not outer is dropped, with the index stepped back so the
        ''' next polygon takes its slot. A misoriented hole is dropped and False is returned.
        ''' </summary>
        Public Function Check(ByVal boundsMin As PolyBooleanVertex, ByVal boundsMax As PolyBooleanVertex) As Boolean
            For iPolygon As Integer = 0 To Polygons.Count - 1
                Dim p As PolyBooleanPolygon = Polygons(iPolygon)
                For iContour As Integer = 0 To p.Count - 1
                    Dim c As PolyBooleanContour = p(iContour)
                    If IsContourOuter(boundsMin, boundsMax, c) <> (iContour = 0) Then
                        If iContour = 0 Then
                            Polygons.RemoveAt(iPolygon)
                            iPolygon -= 1
                            Exit For ' Exit "for iContour..." loop.
                        Else
                            p.RemoveAt(iContour)
                            iContour -= 1
                            Return False
                        End If
                    ElseIf iContour < 0 Then
                        Exit For ' Get new polygon (if not ends) and contour 0.
                    End If
                Next
                If iPolygon >= Polygons.Count - 1 Then
                    Exit For ' No polygon left: the loop's end was taken before any removal.
                End If
            Next
            Return True
        End Function

    End Class

    ''' <summary>
    ''' Receives the engine's result through IRegionBuilder callbacks, which must arrive in nesting
    ''' order: region, then polygon, then contour, then vertices. Each call appends to the object
    ''' created by the level above.
    ''' </summary>
    Friend Class PolyBooleanRegionBuilder
        Implements IRegionBuilder

        Private Factory As PolyBooleanFactory
        Public Region As PolyBooleanRegion = Nothing
        Private Polygon As PolyBooleanPolygon = Nothing
        Private Contour As PolyBooleanContour = Nothing

        Public Sub New(ByVal factory1 As PolyBooleanFactory)
            Factory = factory1
        End Sub

        Public Function CreateNewRegion() As Object Implements IRegionBuilder.CreateNewRegion
            Region = New PolyBooleanRegion()
            Return Region
        End Function

        Public Function AddNewPolygon() As Object Implements IRegionBuilder.AddNewPolygon
            If Region.Polygons Is Nothing Then
                Region.Polygons = New List(Of PolyBooleanPolygon)()
            End If
            Polygon = New PolyBooleanPolygon()
            Region.Polygons.Add(Polygon)
            Return Polygon
        End Function

        Public Function AddNewContour() As Object Implements IRegionBuilder.AddNewContour
            Contour = New PolyBooleanContour()
            Polygon.Add(Contour)
            Return Contour
        End Function

        ''' <summary>
        ''' Grows the region's Min and Max with every vertex, so the bounds of a built region always
        ''' cover its vertices.
        ''' </summary>
        Public Function AddVertex(ByVal v As PolyBooleanVertex) As Object
            ' Change MinMax region bounds. It is uesd in case we print region.
            Contour.Add(v)
            If v.X < Region.Min.X Then
                Region.Min.X = v.X
            End If
            If v.X > Region.Max.X Then
                Region.Max.X = v.X
            End If
            If v.Y < Region.Min.Y Then
                Region.Min.Y = v.Y
            End If
            If v.Y > Region.Max.Y Then
                Region.Max.Y = v.Y
            End If
            ' Return current vertex. It will be used as a marker by the subsequent stage.
            Return Contour(Contour.Count - 1)
        End Function

        ''' <summary>
        ''' Converts the engine's integer coordinates back to real ones with the factory's shared
        ''' bounds, so results land in the same space as the inputs.
        ''' </summary>
        Private Function AddVertex(ByVal o As Object, ByVal x As Integer, ByVal y As Integer) As Object Implements IRegionBuilder.AddVertex
            Dim v As New PolyBooleanVertex(Factory.BoundsMin, Factory.BoundsMax, x, y)
            Return AddVertex(v)
        End Function


        ''' <summary>
        ''' Triangles stays Nothing until the first triangle arrives. The vertex arguments must be
        ''' the markers AddVertex returned, because they are cast to PolyBooleanVertex.
        ''' </summary>
        Private Sub AddTriangle(ByVal polygon As Object, ByVal v1 As Object, ByVal v2 As Object, ByVal v3 As Object) Implements IRegionBuilder.AddTriangle
            If Region.Triangles Is Nothing Then
                Region.Triangles = New List(Of PolyBooleanTriangle)()
            End If
            Dim tr As New PolyBooleanTriangle(DirectCast(v1, PolyBooleanVertex), DirectCast(v2, PolyBooleanVertex), DirectCast(v3, PolyBooleanVertex))
            Region.Triangles.Add(tr)
        End Sub

    End Class

    Friend Class PolyBooleanFactory

        Private RealFactory As Factory
        ' Bounds the region.
        Public ReadOnly Property BoundsMin As PolyBooleanVertex
        Public ReadOnly Property BoundsMax As PolyBooleanVertex

        ''' <summary>
        ''' Bounds start inverted at the grid limits and are widened by both regions, so both are
        ''' scaled with one mapping and their grid coordinates are comparable. Check runs only after
        ''' the bounds are final and may remove polygons or holes from the input regions. A
        ''' misoriented hole makes the constructor throw.
        ''' </summary>
        Public Sub New(ByVal a As PolyBooleanRegion, ByVal b As PolyBooleanRegion)
            _BoundsMin = New PolyBooleanVertex(PolyBooleanVertex.XYmax, PolyBooleanVertex.XYmax)
            _BoundsMax = New PolyBooleanVertex(PolyBooleanVertex.XYmin, PolyBooleanVertex.XYmin)
            AdjustBoundsByRegion(a)
            AdjustBoundsByRegion(b)

            If Not a.Check(BoundsMin, BoundsMax) Then
                Throw New Exception("RegionA is invalid!")
            End If
            If Not b.Check(BoundsMin, BoundsMax) Then
                Throw New Exception("RegionB is invalid!")
            End If

            Dim iter As New RegionIterator(Me)
            RealFactory = New Factory(iter, a, b)

        End Sub

        ''' <summary>
        ''' Both Min and Max of the region are tested against both bounds. A region with no vertices
        ''' keeps its Min above its Max and leaves the bounds as they are.
        ''' </summary>
        Private Sub AdjustBoundsByRegion(ByVal region As PolyBooleanRegion)
            If region.Min.X > region.Max.X Then Return
            If region.Min.X < BoundsMin.X Then
                BoundsMin.X = region.Min.X
            End If
            If region.Min.X > BoundsMax.X Then
                BoundsMax.X = region.Min.X
            End If

            If region.Min.Y < BoundsMin.Y Then
                BoundsMin.Y = region.Min.Y
            End If
            If region.Min.Y > BoundsMax.Y Then
                BoundsMax.Y = region.Min.Y
            End If


            If region.Max.X < BoundsMin.X Then
                BoundsMin.X = region.Max.X
            End If
            If region.Max.X > BoundsMax.X Then
                BoundsMax.X = region.Max.X
            End If

            If region.Max.Y < BoundsMin.Y Then
                BoundsMin.Y = region.Max.Y
            End If
            If region.Max.Y > BoundsMax.Y Then
                BoundsMax.Y = region.Max.Y
            End If
        End Sub

        ''' <summary>
        ''' Walks a region for the engine on three nested levels. Each Next call resets the indices
        ''' below it, so NextPolygon must precede NextContour, and NextContour must precede
        ''' NextVertex. Each vertex is handed out as its own marker together with its grid
        ''' coordinates.
        ''' </summary>
        Private Class RegionIterator
            Implements IRegionIterator
            Private Factory As PolyBooleanFactory

            Public Sub New(ByVal factory1 As PolyBooleanFactory)
                Factory = factory1
            End Sub

            Private Region As PolyBooleanRegion
            Private Polygon As PolyBooleanPolygon
            Private Contour As PolyBooleanContour

            Private polygonIndex, contourIndex, vertexIndex As Integer

            Public Sub Initialize(ByVal region1 As Object) Implements IRegionIterator.Initialize
                Region = DirectCast(region1, PolyBooleanRegion)
                polygonIndex = 0
                contourIndex = 0
                vertexIndex = 0
            End Sub

            Public Function NextPolygon() As Boolean Implements IRegionIterator.NextPolygon
                contourIndex = 0
                vertexIndex = 0
                If polygonIndex >= Region.Polygons.Count Then
                    Return False
                End If

                Polygon = Region.Polygons(polygonIndex)
                polygonIndex += 1
                Return True
            End Function

            Public Function NextContour() As Boolean Implements IRegionIterator.NextContour
                vertexIndex = 0
                If contourIndex >= Polygon.Count Then
                    Return False
                End If

                Contour = Polygon(contourIndex)
                contourIndex += 1
                Return True
            End Function


            Public Function NextVertex(ByRef o As Object, ByRef x As Integer, ByRef y As Integer) As Boolean Implements IRegionIterator.NextVertex
                If vertexIndex >= Contour.Count Then
                    o = Nothing
                    ' At the end of a contour, the marker is cleared and both coordinates are set
                    ' to 0.
                    x = InlineAssignHelper(y, 0)
                    Return False
                End If

                Dim v As PolyBooleanVertex = Contour(vertexIndex)
                vertexIndex += 1
                o = v
                v.ScaleToGrid(Factory.BoundsMin, Factory.BoundsMax, x, y)
                Return True
            End Function
            Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
                target = value
                Return value
            End Function
        End Class

        ''' <summary>
        ''' A new builder is made for each call, so separate results share no builder state.
        ''' triangulateResultRegion is passed straight to the engine.
        ''' </summary>
        Public Function CalculateResult(ByVal operation As Operation, ByVal triangulateResultRegion As Boolean) As Object
            Dim bld As New PolyBooleanRegionBuilder(Me)
            Return RealFactory.CalculateResult(operation, bld, triangulateResultRegion)
        End Function
    End Class

End Namespace
