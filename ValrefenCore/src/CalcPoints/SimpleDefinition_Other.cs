/*
 * Derives the numbers that size and lay out the calculation points: an estimated point count, the
 * smallest and largest configured spacing, and a recommended maximum spacing computed once and
 * cached. It also derives the spacing used for the point set. The series it builds are one per
 * region, one per line and one for all points, named Region_i, Line_i and Points. The
 * display-style and geometry lookups recover the kind and index from those names by splitting on
 * the underscore.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace Valrefen.Core.CalcPoints
{
    /// <summary>
    /// A simple definition with calcuation points derived from 
    /// geometric primitives points, lines, and regions.
    /// </summary>
    partial class SimpleDefinition
    {
        #region Members

        public double ApproximateCalcPointsCount()
        {
            // Area divided by the area of one grid cell; a region of area 100 with 2 × 2 spacing
            // counts as 25 points.
            double regionCalcPointsCount = Geometry.Regions.Sum((r) => r.Area / (Options.RegionOptions.PointSpacing.X *
                Options.RegionOptions.PointSpacing.Y));

            // Length divided by spacing; a line of length 30 at spacing 3 counts as 10 points.
            double lineCalcPointsCount = Geometry.Lines.Sum((l) => l.Length / Options.LineOptions.PointSpacing);

            int pointCalcPointsCount = Geometry.PointPositions.Count();

            // Each of the three totals is kept only if IsFiniteNumber accepts it, so one rejected
            // total does not discard the others. With the examples above and 4 points, the
            // estimate is 39.
            return new double[] { regionCalcPointsCount, lineCalcPointsCount, pointCalcPointsCount }.
                Where((x) => x.IsFiniteNumber()).Sum();
        }

        public double MinimumCalcPointsSpacing
        {
            get
            {
                // Null options, region options or spacing collapse to 0, which the checks below
                // treat as unset.
                double minimumRegionPointSpacing = Options?.RegionOptions?.PointSpacing?.MinimumValue() ?? 0.0;
                double minimumLinePointSpacing = Options?.LineOptions?.PointSpacing ?? 0.0;

                double spacing;

                // Takes the smaller of whichever spacings are positive; a region minimum of 2 and
                // a line spacing of 0.5 give 0.5.
                if (minimumRegionPointSpacing > 0 && minimumLinePointSpacing > 0)
                {
                    spacing = Math.Min(minimumRegionPointSpacing, minimumLinePointSpacing);
                }
                else if (minimumRegionPointSpacing > 0)
                {
                    spacing = minimumRegionPointSpacing;
                }
                else if (minimumLinePointSpacing > 0)
                {
                    spacing = minimumLinePointSpacing;
                }
                else
                {
                    // With no positive configured spacing, falls back to the size estimated from
                    // the point positions.
                    spacing = SimpleDefinition.ApproximatePointsPointSpacing(this.Geometry, this.Options);
                }

                // Zero or negative results become 1.0, so the property never returns zero or a
                // negative value.
                if (spacing <= 0)
                {
                    spacing = 1.0;
                }

                return spacing;
            }
        }

        public double MaximumCalcPointsSpacing
        {
            get
            {
                double maximumRegionPointSpacing = Options?.RegionOptions?.PointSpacing?.MaximumValue() ?? 0.0;
                double maximumLinePointSpacing = Options?.LineOptions?.PointSpacing ?? 0.0;

                double spacing;

                // Mirrors MinimumCalcPointsSpacing but keeps the larger positive value; a region
                // maximum of 3 and a line spacing of 0.5 give 3.
                if (maximumRegionPointSpacing > 0 && maximumLinePointSpacing > 0)
                {
                    spacing = Math.Max(maximumRegionPointSpacing, maximumLinePointSpacing);
                }
                else if (maximumRegionPointSpacing > 0)
                {
                    spacing = maximumRegionPointSpacing;
                }
                else if (maximumLinePointSpacing > 0)
                {
                    spacing = maximumLinePointSpacing;
                }
                else
                {
                    spacing = SimpleDefinition.ApproximatePointsPointSpacing(this.Geometry, this.Options);
                }

                if (spacing <= 0)
                {
                    spacing = 1.0;
                }

                return spacing;
            }
        }

        /// <summary>
        /// Zero means not yet computed; ShallowCopyWith resets it to zero on every copy.
        /// </summary>
        private double _MaximumRecommendedCalcPointSpacing;

        public double MaximumRecommendedCalcPointSpacing
        {
            get { return GetOrCalculateMaximumRecommendedCalcPointSpacing(); }
        }

        private double GetOrCalculateMaximumRecommendedCalcPointSpacing()
        {
            // A computed result of 0 is not cached. That happens when v is 0, because log10 gives
            // −∞ and 5 to that power is 0, so such a definition repeats the computation on every
            // call.
            if (_MaximumRecommendedCalcPointSpacing <= 0)
            {
                double v;

                if (IsRectangle())
                {
                    double longestRectangleEdgeLength = Geometry.Regions.First().Surfaces.First().
                        Polygons.First().LongestEdge().Length;

                    double shortestRectangleEdgeLength = Geometry.Regions.First().Surfaces.First().
                        Polygons.First().ShortestEdge().Length;

                    // For a rectangle, a side ratio under 2 selects the longest edge and anything
                    // else the shortest; 4 × 6 gives 6, while 2 × 10 gives 2.
                    if (longestRectangleEdgeLength / shortestRectangleEdgeLength < 2)
                    {
                        v = longestRectangleEdgeLength;
                    }
                    else
                    {
                        v = shortestRectangleEdgeLength;
                    }
                }
                else
                {
                    ImmutableArray<Region3> regions = Geometry.Regions;
                    ImmutableArray<LineString3> lines = Geometry.Lines;

                    IEnumerable<AxisAlignedBoundingBox3> regionBoundingBoxes = regions.Select((x) => x.BoundingBox);

                    double minimumDistanceOfRegionBoundingBoxes = 0.0;
                    double minimumDistanceOfLineStrings = 0.0;

                    if (!regions.IsNullOrEmptyValrefen())
                    {
                        // Holds the longest edge among all region bounding boxes; edges are
                        // compared by squared length, and the length is taken once at the end.
                        minimumDistanceOfRegionBoundingBoxes = regionBoundingBoxes.SelectMany((x) => x.Edges()).
                            MaxBy((y) => y.LengthSquared).Length;
                    }


                    if (!lines.IsNullOrEmptyValrefen())
                    {
                        minimumDistanceOfLineStrings = lines.MaxBy((x) => x.Length).Length;
                    }

                    // v is the larger of the two lengths; with no regions and no lines both stay
                    // 0.
                    if (minimumDistanceOfRegionBoundingBoxes < minimumDistanceOfLineStrings)
                    {
                        v = minimumDistanceOfLineStrings;
                    }
                    else
                    {
                        v = minimumDistanceOfRegionBoundingBoxes;
                    }

                }

                // 5^log10(v) equals v^log10(5), about v^0.7, so the spacing grows more slowly than
                // the size: v = 6 gives about 1.0, v = 10 gives 1.43, v = 100 gives 7.15.
                _MaximumRecommendedCalcPointSpacing = (0.286 * Math.Pow(5, Math.Log10(v)));
            }
            return _MaximumRecommendedCalcPointSpacing;
        }

        /// <summary>
        /// True only when the geometry has no lines and a single region with one surface holding
        /// one polygon that is itself a rectangle; points are not considered.
        /// </summary>
        private bool IsRectangle()
        {
            if (!Geometry.Lines.IsNullOrEmptyValrefen())
            {
                return false;
            }

            if (Geometry.Regions.Count() != 1)
            {
                return false;
            }

            if (Geometry.Regions.First().Surfaces.Count() != 1)
            {
                return false;
            }

            if (Geometry.Regions.First().Surfaces.First().Polygons.Count() != 1)
            {
                return false;
            }

            return Geometry.Regions.First().Surfaces.First().Polygons.First().IsRectangle();
        }

        private static double ApproximatePointsPointSpacing(SimpleGeometry geometry, SimpleOptions options)
        {
            // Bounding box of the point positions only; regions and lines are ignored.
            var boundingBox = new AxisAlignedBoundingBox3(geometry.PointPositions);

            // Sorted largest first, so extents[0] * extents[1] is the area of the box's largest
            // face; points spanning 9 × 4 × 0 give an area of 36 and a result of 6.
            var extents = boundingBox.Extents.Values().
                OrderByDescending((value) => value).
                ToList();

            var area = extents[0] * extents[1];

            // Points that all lie on one axis-parallel line or at a single spot give a near-zero
            // area. In that case a configured spacing is used instead: region spacing X first,
            // then line spacing, then 1.0.
            if (area.AlmostEquals(0.0))
            {
                if (options.RegionOptions != null)
                {
                    return options.RegionOptions.PointSpacing.X;
                }
                else if (options.LineOptions != null)
                {
                    return options.LineOptions.PointSpacing;
                }
                else
                {
                    return 1.0;
                }
            }
            else
            {
                return Math.Sqrt(area);
            }
        }

        protected override ImmutableArray<Series> CreateCalcPointSeriesInternal()
        {
            // The instance form always applies the Z offset to region points.
            return CreateCalcPointSeriesInternal(Geometry, Options, Id, Metrics, Observers, applyZPointsOffset: true);
        }

        public static ImmutableArray<Series> CreateCalcPointSeriesInternal(
            SimpleGeometry geometry, SimpleOptions options, string id, Metric metrics,
            ImmutableArray<Observer> observers, bool applyZPointsOffset)
        {
            var series = new List<Series>();

            // Region series are numbered by their position in Geometry.Regions, so Region_i maps
            // back to Regions[i] in the lookups below. Each series also carries the region's own
            // Id as its geometry id.
            var regionSeries = geometry.Regions.Select((region, i) =>
                SeriesCreator.Create($"Region_{i}", id, region, geometry.MaskRegion, options.RegionOptions, metrics, observers,
                    applyZPointsOffset).WithGeometryId(region.Id));
            series.AddValrefen(regionSeries);

            // Lines get their options and observers but, unlike regions, no mask region.
            var lineSeries = geometry.Lines.Select((line, i) =>
                SeriesCreator.Create($"Line_{i}", id, line, options.LineOptions, metrics, observers));
            series.AddValrefen(lineSeries);

            // All points form one series, so no point series is created when there are no
            // positions.
            if (geometry.PointPositions.Length > 0)
            {
                // Explicit directions take precedence over PointOptions whenever any are set;
                // IsDefaultOrEmpty also covers an uninitialized array.
                var pointSeries = geometry.PointDirections.IsDefaultOrEmpty ?
                    SeriesCreator.Create("Points", id, geometry.PointPositions,
                        options.PointOptions, metrics, observers) :
                    SeriesCreator.Create("Points", id, geometry.PointPositions,
                        geometry.PointDirections, metrics, observers);
                series.Add(pointSeries);
            }
            return series.ToImmutableArray();
        }

        protected override CalcPointsDisplayStyle CalcPointsDisplayStyleInternal(string seriesId)
        {
            return CalcPointsDisplayStyleInternal(Geometry, Options, seriesId);
        }

        public static CalcPointsDisplayStyle CalcPointsDisplayStyleInternal(SimpleGeometry geometry,
            SimpleOptions options, string seriesId)
        {
            var splits = seriesId.Split('_');
            var type = splits.First();
            switch (type)
            {
                case "Region":
                    // The index is the last token; Convert.ToInt32 throws FormatException if that
                    // token is not numeric.
                    var i = Convert.ToInt32(splits.Last());
                    if (i >= 0 && i < geometry.Regions.Count())
                    {
                        return new CalcPointsDisplayStyle(options.RegionOptions.PointSpacing.X,
                          geometry.Regions[i].UnitNormal, options.RegionOptions.CalculateTextDirection(geometry.Regions[i]));
                    }
                    // An index outside the region list leaves the switch and falls through to the
                    // style of region 0.
                    break;
                case "Line":
                    // Every line shares one style: line spacing, a normal along Z and text along
                    // X.
                    return new CalcPointsDisplayStyle(options.LineOptions.PointSpacing, Vector3.UnitZ, Vector3.UnitX);
                // This matches the id "Point" and the series created above, named "Points".
                case "Point":
                case "Points":
                    return new CalcPointsDisplayStyle(ApproximatePointsPointSpacing(geometry, options),
                        Vector3.UnitZ, Vector3.UnitX);
                default:
                    return new CalcPointsDisplayStyle();
            }

            return new CalcPointsDisplayStyle(options.RegionOptions.PointSpacing.X,
                geometry.Regions[0].UnitNormal, options.RegionOptions.CalculateTextDirection(geometry.Regions[0]));
        }

        public object GetSeriesGeometry(string seriesId)
        {
            var splits = seriesId.Split('_');
            var type = splits.First();
            // Only the second token is read as the index; when it is missing the index becomes −1,
            // which fails every range check.
            var index = splits.Length > 1 ? Convert.ToInt32(splits[1]) : -1;
            switch (type)
            {
                case "Region":
                    if (index >= 0 && index < Geometry.Regions.Count())
                    {
                        // Returns the region as modified by the region options and the mask
                        // region, not the stored region itself.
                        return Options.RegionOptions.CalculateModifiedRegion(Geometry.Regions[index], Geometry.MaskRegion, true);
                    }

                    return null;
                case "Line":
                    if (index >= 0 && index < Geometry.Lines.Count())
                    {
                        return Geometry.Lines[index];
                    }

                    return null;
                // The point series is named Points, which reaches the default branch; both
                // branches return null.
                case "Point":
                    return null; //Points don't have geometry
                default:
                    return null;
            }
        }

        #endregion Members

        /// <summary>
        /// Builds sample data: one test region, the same region converted with ToLineStrings and
        /// shifted 20 units along +Y, and its nodes shifted 20 units along −Y as points. It uses
        /// default options and the Illuminance metric.
        /// </summary>
        public static SimpleDefinition Test()
        {
            var regions = new Region3[] { Region3.TestRegion() };

            var lines = Region3.TestRegion().Transform(Transform3.CreateTranslation(new Vector3(0, 20, 0))).ToLineStrings();
            var points = Region3.TestRegion().Transform(Transform3.CreateTranslation(new Vector3(0, -20, 0))).Nodes();

            var geometry = new SimpleGeometry(regions, lines, points);
            var options = new SimpleOptions(new RegionOptions(), new LineOptions(), new PointOptions());

            return new SimpleDefinition(name: "Room 1 (Workplane)", id: "9876543210", layers: null, Metric.Illuminance, geometry, options);
        }
    }
}
