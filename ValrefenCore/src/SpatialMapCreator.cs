using Valrefen.Core.CalcPoints;

namespace Valrefen.Core
{
    /// <summary>
    /// Provides static methods for spatial map creation.
    /// </summary>
    public static class SpatialMapCreator
    {
        /// <summary>
        /// Creates the spatial map.
        /// </summary>
        /// <param name="definition">The definition.</param>
        /// <param name="series">The series.</param>
        /// <param name="result">The result.</param>
        /// <returns></returns>
        public static SurfaceGeometry3 CreateSpatialMap(Definition definition, Series series, SeriesResult result)
        {
            // Passing 0.0 as the factor makes the maximum triangle area spacing squared, because
            // the factor is raised to at least 0.5 before use.
            return CreateSpatialMap(definition, series, result, 0.0);
        }

        /// <summary>
        /// Creates the spatial map.
        /// </summary>
        /// <param name="definition">The definition.</param>
        /// <param name="series">The series.</param>
        /// <param name="result">The result.</param>
        /// <param name="triangulationFactor">The triangulation factor.</param>
        /// <returns></returns>
        public static SurfaceGeometry3 CreateSpatialMap(Definition definition, Series series, SeriesResult result, double triangulationFactor)
        {
            return CreateSpatialMap(definition, series, result, false, triangulationFactor);
        }

        /// <summary>
        /// Creates the spatial map.
        /// </summary>
        /// <param name="definition">The definition.</param>
        /// <param name="series">The series.</param>
        /// <param name="result">The result.</param>
        /// <param name="pointsOnBoundary">if set to <c>true</c> projected points are also positioned on the boundary.</param>
        /// <param name="triangulationFactor">The triangulation factor [0, +inf[. A value of 2 equals standard triangulation.</param>
        public static SurfaceGeometry3 CreateSpatialMap(Definition definition, Series series, SeriesResult result, bool pointsOnBoundary, double triangulationFactor)
        {
            // Set to true only when the definition is not a SimpleDefinition and is treated as a
            // ProjectedDefinition, whose own SimpleDefinition then supplies the options.
            bool isProjectedPoints = false;

            SimpleDefinition simpleDefinition = definition as SimpleDefinition;
            if (simpleDefinition == null)
            {
                // A definition that is neither a SimpleDefinition nor a ProjectedDefinition throws
                // a NullReferenceException here.
                simpleDefinition = (definition as ProjectedDefinition).SimpleDefinition;
                isProjectedPoints = true;
            }

            Region3 boundary = simpleDefinition?.GetSeriesGeometry(series.Id) as Region3;
            // A missing or flat series geometry falls back to the series bounding region, so the
            // triangulation always has an outline to clip against.
            if (boundary == null || boundary.HasZeroArea())
            {
                boundary = series.GetBoundingRegion();
            }

            double calcPointSpacing = simpleDefinition.Options.RegionOptions.PointSpacing.MinimumValue();
            // A minimum spacing of zero or below falls back to the maximum spacing; the spacing
            // later sets the triangle size and the boundary densification step.
            if (calcPointSpacing <= 0)
            {
                calcPointSpacing = simpleDefinition.Options.RegionOptions.PointSpacing.MaximumValue();
            }

            List<double> values = [];
            foreach (var item in result.Values)
            {
                // Each value is converted with FiniteNumber before triangulation so non-finite
                // results do not reach the triangulator.
                values.Add(item.FiniteNumber());
            }

            IEnumerable<TriangleMesh3> triangleMesh = CreateSpatialMap(series.Positions, values, boundary, calcPointSpacing, pointsOnBoundary, isProjectedPoints, triangulationFactor);

            if (triangleMesh is null)
            {
                triangleMesh = [];
            }

            // The projected and unbounded branches can return a null mesh, so nulls are dropped
            // here and an empty surface is returned instead of failing.
            triangleMesh = triangleMesh.WhereNotNullValrefen();

            return new SurfaceGeometry3(triangleMesh);
        }

        /// <summary>
        /// Creates the spatial map.
        /// </summary>
        /// <param name="definition">The definition.</param>
        /// <param name="series">The series.</param>
        /// <param name="result">The result.</param>
        /// <param name="minimumValue">The minimum value.</param>
        /// <param name="maximumValue">The maximum value.</param>
        /// <param name="triangulationFactor">The triangulation factor [0, +inf[. A value of 2 equals standard triangulation.</param>
        public static SurfaceGeometry3 CreateSpatialMap(Definition definition, Series series, SeriesResult result, double minimumValue, double maximumValue, double triangulationFactor)
        {
            // This returns early when every value lies outside the range. On an empty result,
            // DefaultIfEmpty compares against 0, so an empty result is kept only if 0 lies within
            // the range.
            if (result.Values.DefaultIfEmpty().Max() < minimumValue || result.Values.DefaultIfEmpty().Min() > maximumValue)
            {
                return new SurfaceGeometry3();
            }
            // Each surface boundary is clipped from below first and the pieces are then clipped
            // from above, so only the band between the minimum and maximum value is kept.
            IEnumerable<Polygon3> clipped = CreateSpatialMap(definition, series, result, triangulationFactor).Surfaces.SelectMany(x => ContourUtilities.ClipBelow(x.Boundary, minimumValue).SelectMany(y => ContourUtilities.ClipAbove(y, maximumValue)));

            // All clipped polygons are merged into a single mesh, so the result always holds
            // exactly one mesh even when the clipping leaves nothing.
            TriangleMesh3.Builder builder = new TriangleMesh3.Builder(true, true);
            foreach (var polygon in clipped)
            {
                for (int i = 0; i < polygon.Nodes.Length; i++)
                {
                    builder.AddTriangleNode(polygon.Nodes[i], polygon.Values[i]);
                }
            }
            TriangleMesh3 mesh = builder.Finish();

            return new SurfaceGeometry3([mesh]);
        }

        /// <summary>
        /// Creates the spatial map.
        /// </summary>
        /// <param name="positions">The positions.</param>
        /// <param name="values">The values.</param>
        /// <param name="boundary">The convex hull of completed definition.</param>
        /// <param name="calcPointSpacing">The calc point spacing.</param>
        /// <param name="isProjectedPoints">Are the calc points of the series projected?</param>
        public static IEnumerable<TriangleMesh3> CreateSpatialMap(IReadOnlyList<Vector3> positions, IReadOnlyList<double> values, Region3 boundary, double calcPointSpacing, bool isProjectedPoints)
        {
            return CreateSpatialMap(positions, values, boundary, calcPointSpacing, false, isProjectedPoints, 0.0);
        }

        /// <summary>
        /// Creates the spatial map.
        /// </summary>
        /// <param name="positions">The positions.</param>
        /// <param name="values">The values.</param>
        /// <param name="boundary">The convex hull of completed definition.</param>
        /// <param name="calcPointSpacing">The calc point spacing.</param>
        /// <param name="pointsOnBoundary">if set to <c>true</c> projected points are also positioned on the boundary.</param>
        /// <param name="isProjectedPoints">if set to <c>true</c> series is a projected series.</param>
        /// <param name="triangulationFactor">The triangulation factor [0, +inf[. A value of 2 equals standard triangulation.</param>
        public static IEnumerable<TriangleMesh3> CreateSpatialMap(IReadOnlyList<Vector3> positions, IReadOnlyList<double> values, Region3 boundary, double calcPointSpacing, bool pointsOnBoundary, bool isProjectedPoints, double triangulationFactor)
        {
            // only try to position the points on the boundary if it is really relevant:
            // the closer the distance between the points and the boundary the lower the error when positioning points is != 0
            double buff = Math.Pow(10, -6); // small buffer is important to include the points on the boundary
            // The buffers are tried in order 0, 1e-6 and 1e-3, and the first non-empty result
            // wins. The largest buffer widens the boundary enough to catch points sitting just
            // outside it.
            double max = Math.Pow(10, -3); // maybe this helps to break out (when s.th. goes wrong) and produces a result anyway which is better than no result

            List<double> dists = [0, buff, max];
            if (pointsOnBoundary)
            {
                // When points may lie on the boundary, the zero buffer is skipped, so the boundary
                // is always widened by at least 1e-6.
                dists.RemoveAt(0);
            }

            // This returns null when no buffer yields a mesh; the Definition overload replaces
            // that with an empty list.
            return dists.Select(b => CreateSpatialMap(positions, values, boundary, calcPointSpacing, b, isProjectedPoints, triangulationFactor)).FirstOrDefault(m => !m.IsNullOrEmptyValrefen());
        }

        /// <summary>
        /// Creates the spatial map.
        /// </summary>
        /// <param name="positions">The positions.</param>
        /// <param name="values">The values.</param>
        /// <param name="boundary">The convex hull of completed definition.</param>
        /// <param name="calcPointSpacing">The calc point spacing.</param>
        /// <param name="buffer">The buffer for the complete definition.</param>
        /// <param name="isProjectedPoints">if set to <c>true</c> series is a projected series.</param>
        /// <param name="triangulationFactor">The triangulation factor [0, +inf[. A value of 2 equals standard triangulation.</param>
        public static IEnumerable<TriangleMesh3> CreateSpatialMap(IReadOnlyList<Vector3> positions, IReadOnlyList<double> values, Region3 boundary, double calcPointSpacing, double buffer, bool isProjectedPoints, double triangulationFactor)
        {
            // The maximum triangle area is spacing squared divided by twice the factor, with the
            // factor at least 0.5. For spacing 2 and factor 2 this gives 4 / 4 = 1; any factor
            // below 0.5 gives 4 / 1 = 4.
            TriangulationSettings settings = new TriangulationSettings().WithMaximumArea(calcPointSpacing * calcPointSpacing / (2 * Math.Max(triangulationFactor, 0.5)));
            TriangleMesh3 mesh;

            if (isProjectedPoints)
            {
                // Projected points are moved into the boundary's 2D plane and triangulated without
                // any outline, then transformed back with the inverse.
                Transform3 transform = boundary.Transform2D;

                mesh = Triangulator.Triangulate(positions.Select(x => x.Transform(transform)), values, null, null, settings);
                mesh = mesh?.Transform(transform.Inverse);

                return [mesh];
            }
            else if (boundary == null)
            {
                mesh = Triangulator.Triangulate(positions, values, null, null, settings);
                return [mesh];
            }

            // The possibly buffered outline is densified at the calc point spacing in 2D and then
            // mapped back to 3D, so boundary nodes are about one spacing apart.
            Region3 regionLowDensity = (buffer == 0 ? boundary : boundary.Buffer2D(buffer)).Region2D.Densify2D(calcPointSpacing).Transform(boundary.Transform2D.Inverse);
            // Each boundary node takes the average of the values of positions near it, so the
            // outline carries values that fit the interior points.
            IEnumerable<double> nodeValues = regionLowDensity.Nodes().Select(n => CalculateBoundaryValue(positions, values, calcPointSpacing, n));
            return regionLowDensity.WithPolygonNodeValues(nodeValues).Triangulate(positions, values, null, null, settings).WhereNotNullValrefen();
        }

        /// <summary>
        /// Creates the spatial map.
        /// </summary>
        /// <param name="positions">The positions.</param>
        /// <param name="values">The values.</param>
        /// <param name="calcPointSpacing">The calc point spacing.</param>
        /// <param name="triangulationFactor">The triangulation factor [0, +inf[. A value of 2 equals standard triangulation.</param>
        public static IEnumerable<TriangleMesh3> CreateSpatialMap(IReadOnlyList<Vector3> positions, IReadOnlyList<double> values, double calcPointSpacing, double triangulationFactor)
        {
            TriangulationSettings settings = new TriangulationSettings().WithMaximumArea(calcPointSpacing * calcPointSpacing / (2 * Math.Max(triangulationFactor, 0.5)));
            TriangleMesh3 mesh = Triangulator.Triangulate(positions, values, null, null, settings);

            return [mesh];
        }

        /// <summary>
        /// Averages the values of the positions inside a box built from the node and the spacing,
        /// with fuzzy inclusive edges. If no position falls inside, the result is 0.
        /// </summary>
        private static double CalculateBoundaryValue(IEnumerable<Vector3> positions, IReadOnlyList<double> values, double calcPointSpacing, Vector3 node)
        {
            AxisAlignedBoundingBox3 box = new AxisAlignedBoundingBox3(node, calcPointSpacing);
            return positions.IndicesWhere(position => box.ContainsInclusiveFuzzy(position))
                .Select(i => values[i])
                .DefaultIfEmpty()
                .Average();
        }

        /// <summary>
        /// Merges all calc point patches.
        /// </summary>
        /// <param name="definition">The definition.</param>
        /// <param name="series">The series.</param>
        /// <param name="XYTransform">The XY transform.</param>
        public static Region3 MergePatches(SimpleDefinition definition, Series series, Transform3 XYTransform)
        {
            double halfSpacing = definition.Options.RegionOptions.PointSpacing.MaximumValue() / 2;

            // Each position gets a square patch one maximum spacing wide in the XY frame, with z
            // set to 0. The patches are merged there and mapped back with the inverse transform.
            return Region3.Merge(new Region3(series.Positions.Select(x => x.Transform(XYTransform)).Select(x => new Polygon3(new Vector3(x.X + halfSpacing, x.Y + halfSpacing, 0), new Vector3(x.X - halfSpacing, x.Y + halfSpacing, 0), new Vector3(x.X - halfSpacing, x.Y - halfSpacing, 0), new Vector3(x.X + halfSpacing, x.Y - halfSpacing, 0))).Select(x => new Surface3(x))), false).Transform(XYTransform.Inverse);
        }

        /// <summary>
        /// Merges all calc point patches.
        /// </summary>
        /// <param name="positions">The positions.</param>
        /// <param name="calcPointSpacing">The calc point spacing.</param>
        /// <param name="XYTransform">The XY transform.</param>
        public static Region3 MergePatches2D(IList<Vector3> positions, double calcPointSpacing, Transform3 XYTransform)
        {
            double halfSpacing = calcPointSpacing / 2;

            // Works like MergePatches, but takes the spacing directly and densifies the merged
            // outline at that spacing before mapping it back.
            return Region3.Merge(new Region3(positions.Select(x => x.Transform(XYTransform)).Select(x => new Polygon3(new Vector3(x.X + halfSpacing, x.Y + halfSpacing, 0), new Vector3(x.X - halfSpacing, x.Y + halfSpacing, 0), new Vector3(x.X - halfSpacing, x.Y - halfSpacing, 0), new Vector3(x.X + halfSpacing, x.Y - halfSpacing, 0))).Select(x => new Surface3(x))), false).Densify2D(calcPointSpacing).Transform(XYTransform.Inverse);
        }
    }
}
