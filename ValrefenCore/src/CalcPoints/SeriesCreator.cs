/*
 * Builds Series of calculation points from one of three inputs: a planar region, one or more line
 * strings, or explicit positions. The region path asks the options for a modified region and its
 * transform. It lays a rectangular grid in that region's frame, keeps only the points the region
 * contains, and maps the survivors back. The line path walks each segment at a fixed spacing, or
 * evaluates each line at sorted specified values, and adds a per-segment direction and orientation
 * for line-relative aiming modes. The point path and the shared Simple helpers turn the aiming
 * options into direction and orientation lists of at most one entry, or derive orientations from
 * supplied directions.
 */
using Valrefen.Core.Exceptions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Valrefen.Core.CalcPoints
{
    public static class SeriesCreator
    {
        #region Region

        /// <summary>
        /// Handles masking and placement.
        /// </summary>
        public static Series Create(string id, string definitionId, Region3 region, RegionOptions options, Metric metrics, bool applyZOffset)
        {
            // Convenience overload with no mask region and no observers.
            return Create(id, definitionId, region, null, options, metrics, null, applyZOffset);
        }
        /// <summary>
        /// Handles masking and placement.
        /// </summary>
        public static Series Create(string id, string definitionId, Region3 region, Region3 maskRegion, RegionOptions options, Metric metrics, IEnumerable<Observer> observers, bool applyZOffset)
        {
            // The modified region may be null, in which case the position builder returns an empty
            // list.
            var modified = options.CalculateModifiedRegion(region, maskRegion, false);
            var transform = options.CalculateModifiedRegionTransform(region);
            // The inverse transform is passed as the builder's transform parameter, so inside it
            // the origin is mapped by that parameter's Inverse and the kept points by the
            // parameter itself.
            var positions = CreateRegionCalcPointPositions(modified, transform.Inverse, options, applyZOffset);
            // Normal and NormalReverse directions and orientations are rotated by the same inverse
            // transform used for the positions; other simple modes ignore the transform.
            var directions = GetSimpleCalcPointsDirection(options.MeterAiming, transform.Inverse);
            var orientations = GetSimpleCalcPointsOrientation(options.MeterAiming, transform.Inverse);
            var aiming = options.MeterAiming.Mode.ToSeriesAiming();

            return new Series(id, definitionId, metrics, positions, aiming, directions, orientations, observers);
        }
        /// <summary>
        /// No masking is handled and placement handling should be centering only.
        /// </summary>
        private static List<Vector3> CreateRegionCalcPointPositions(Region3 modified, Transform3 transform, RegionOptions options, bool applyZOffset)
        {
            // A null region yields no points rather than an exception.
            if (modified == null)
            {
                return new List<Vector3>();
            }

            var box = modified.BoundingBox;
            var spacing = options.PointSpacing;
            // A spacing of zero or less on either axis would loop forever, so no points are
            // produced.
            if (spacing.X <= 0 || spacing.Y <= 0)
            {
                return new List<Vector3>();
            }
            // A user origin is mapped into the grid frame; without one the grid is anchored at the
            // bounding box centre.
            var origin = options.Origin?.Transform(transform.Inverse);
            if (origin == null)
            {
                origin = box.Center;
            }
            // When a box side spans an even number of spacings, the origin moves half a spacing so
            // the grid sits symmetrically. For example, width 10 and spacing 2.5 give 4 cells, so
            // the points land at 1.25, 3.75, 6.25 and 8.75 with equal margins. Width 9 and spacing
            // 3 give 3 cells, so no shift is made and the points fall at 1.5, 4.5 and 7.5.
            if (options.CenterPoints)
            {
                if (Math.Ceiling(((box.Maximum.X - box.Minimum.X) / spacing.X).Round()).ToInt().IsEven())
                {
                    origin += Vector3.UnitX * (spacing.X / 2);
                }

                if (Math.Ceiling(((box.Maximum.Y - box.Minimum.Y) / spacing.Y).Round()).ToInt().IsEven())
                {
                    origin += Vector3.UnitY * (spacing.Y / 2);
                }
            }

            // The offset is applied after centring, so its X and Y slide the whole grid; its Z
            // only reaches the points through applyZOffset below.
            origin += options.PointsOffset;

            var startX = origin.X;
            var endX = origin.X;
            var startY = origin.Y;
            var endY = origin.Y;
            // Step outward from the origin in whole spacings until the box is covered on each
            // side, so the grid stays aligned to the origin rather than to the box corner.
            while (startX > box.Minimum.X)
            {
                startX -= spacing.X;
            }
            while (endX < box.Maximum.X)
            {
                endX += spacing.X;
            }
            while (startY > box.Minimum.Y)
            {
                startY -= spacing.Y;
            }
            while (endY < box.Maximum.Y)
            {
                endY += spacing.Y;
            }

            var positions = new List<Vector3>();
            // Both bounds are inclusive, so the grid can reach the box edges; points falling
            // outside the region are removed by the filter below.
            for (double x = startX; x <= endX; x += spacing.X)
            {
                for (double y = startY; y <= endY; y += spacing.Y)
                {
                    // The Z coordinate comes from the offset or is zero; the origin's own Z is
                    // never used.
                    var p = applyZOffset ? new Vector3(x, y, options.PointsOffset.Z) : new Vector3(x, y, 0);
                    positions.Add(p);
                }
            }

            // Containment is tested in the grid frame before the transform is applied, and the
            // negated IncludePointsInHoles flag is passed as the last argument to Contains2D.
            positions = positions.Where(p => modified.Contains2D(p, options.IncludePointsOnBoundaries, !options.IncludePointsInHoles)).Select(p => p.Transform(transform)).ToList();

            return positions;
        }

        #endregion

        #region Lines

        /// <summary>
        /// Handles defining directions and orientations.
        /// </summary>
        public static Series Create(string id, string definitionId, LineString3 line, LineOptions options, Metric metrics)
        {
            // Wraps the single line in an array and defers to the multi-line overload.
            return Create(id, definitionId, new[] { line }, options, metrics);
        }
        /// <summary>
        /// Handles defining directions and orientations.
        /// </summary>
        public static Series Create(string id, string definitionId, LineString3 line, LineOptions options, Metric metrics, IEnumerable<Observer> observers)
        {
            return Create(id, definitionId, new[] { line }, options, metrics, observers);
        }
        /// <summary>
        /// Handles defining directions and orientations.
        /// </summary>
        public static Series Create(string id, string definitionId, IEnumerable<LineString3> lines, LineOptions options, Metric metrics)
        {
            // Convenience overload with no observers.
            return Create(id, definitionId, lines, options, metrics, null);
        }
        /// <summary>
        /// Handles defining directions and orientations.
        /// </summary>
        public static Series Create(string id, string definitionId, IEnumerable<LineString3> lines, LineOptions options, Metric metrics, IEnumerable<Observer> observers)
        {
            // Offset lines come from the options; unless only they are wanted, the original lines
            // come first and the offsets follow.
            var offsetLines = options.CreateOffsetLines(lines);
            var pointLines = options.IncludePointsOnOffsetLinesOnly ? offsetLines : lines.Concat(offsetLines);
            var positions = new List<Vector3>();
            // For line-relative aiming modes these simple lists start empty and get one entry per
            // point from the builder. For modes such as Normal they hold one entry, and the
            // builder adds nothing to them.
            var directions = GetSimpleCalcPointsDirection(options.MeterAiming, Transform3.Identity);
            var orientations = GetSimpleCalcPointsOrientation(options.MeterAiming, Transform3.Identity);
            var aiming = options.MeterAiming.Mode.ToSeriesAiming();

            // The lists are passed by ref and appended to in place.
            CreateLinePositionsAndDirections(pointLines, options, ref positions, ref directions, ref orientations);

            return new Series(id, definitionId, metrics, positions, aiming, directions, orientations, observers);
        }
        private static void CreateLinePositionsAndDirections(IEnumerable<LineString3> lines, LineOptions options, ref List<Vector3> positions, ref List<Vector3> directions, ref List<Vector3> orientations)
        {
            // Mode None means points are spaced evenly; any other mode tells Evaluate how to read
            // each specified value.
            if (options.SpecifiedValuesMode == LineEvaluationMode.None)
            {
                CreateLinePositionsAndDirections(lines, options.CenterPointsWithinSegments, options.PointSpacing, options.MeterAiming.Mode, ref positions, ref directions, ref orientations);
            }
            else
            {
                CreateLinePositionsAndDirections(lines, options.SpecifiedValues, options.SpecifiedValuesMode, options.MeterAiming.Mode, ref positions, ref directions, ref orientations);
            }
        }
        private static void CreateLinePositionsAndDirections(IEnumerable<LineString3> lines, bool centerPointsWithinSegments, double pointSpacing, MeterAimingMode meterAimingMode, ref List<Vector3> positions, ref List<Vector3> directions, ref List<Vector3> orientations)
        {
            // A non-positive spacing would never advance the loop, so no points are added.
            if (pointSpacing <= 0)
            {
                return;
            }

            foreach (var line in lines)
            {
                // Distance restarts at zero for each line but carries across segments of the same
                // line.
                var distance = 0d;
                foreach (var seg in line.Segments)
                {
                    // Both results are null for modes that are not line-relative, in which case
                    // only positions are appended.
                    var direction = GetLineSegmentAimingDirection(seg, meterAimingMode);
                    var orientation = GetLineSegmentAimingOrientation(seg, meterAimingMode);
                    if (centerPointsWithinSegments)
                    {
                        // Centring replaces the carried distance with half the leftover length.
                        // For example, length 5 and spacing 2 give 0.5, so the points land at 0.5,
                        // 2.5 and 4.5. With no leftover, a point falls on both ends, so a shared
                        // vertex gets one point from each segment.
                        distance = (seg.Length % pointSpacing) / 2;
                    }
                    while (distance <= seg.Length)
                    {
                        var p = seg.EvaluateDistance(distance);
                        positions.Add(p);
                        if (direction != null)
                        {
                            directions.Add(direction);
                        }
                        if (orientation != null)
                        {
                            orientations.Add(orientation);
                        }

                        distance += pointSpacing;
                    }

                    // Carries the overshoot into the next segment so spacing runs on past corners.
                    // For example, length 5 and spacing 2 place points at 0, 2 and 4; the loop
                    // ends at 6, and the next segment starts at 1.
                    distance -= seg.Length;
                }
            }
        }
        private static void CreateLinePositionsAndDirections(IEnumerable<LineString3> lines, IEnumerable<double> values, LineEvaluationMode lineEvaluationMode, MeterAimingMode meterAimingMode, ref List<Vector3> positions, ref List<Vector3> directions, ref List<Vector3> orientations)
        {
            // Values are sorted ascending, so points follow the order of increasing value along
            // each line.
            var sortedValues = values.OrderBy(v => v);
            foreach (var line in lines)
            {
                foreach (var value in sortedValues)
                {
                    // Evaluate also returns the segment holding the point, which drives the aiming
                    // for that point.
                    var position = line.Evaluate(lineEvaluationMode, value, out var seg);
                    positions.Add(position);
                    var direction = GetLineSegmentAimingDirection(seg, meterAimingMode);
                    var orientation = GetLineSegmentAimingOrientation(seg, meterAimingMode);
                    if (direction != null)
                    {
                        directions.Add(direction);
                    }
                    if (orientation != null)
                    {
                        orientations.Add(orientation);
                    }
                }
            }
        }
        /// <summary>
        /// Returns a unit aiming vector relative to the segment, or null for modes that do not
        /// depend on the line. Segments within tolerance of vertical use fixed axes, because their
        /// horizontal projection has no length. For a segment along +X, the left perpendicular is
        /// UnitZ × X = +Y and the right is -Y. Above is X × Y = +Z and below is X × (-Y) = -Z.
        /// </summary>
        private static Vector3 GetLineSegmentAimingDirection(LineSegment3 line, MeterAimingMode mode)
        {
            switch (mode)
            {
                case MeterAimingMode.AlongLine:
                    return line.DirectionUnit;
                case MeterAimingMode.AlongLineReverse:
                    return -line.DirectionUnit;
                case MeterAimingMode.VerticalAlongLine:
                    return Math.Abs(line.DirectionUnit.Z).AlmostEquals(1) ? Vector3.UnitX : line.DirectionUnit.WithZ(0).Unit();
                case MeterAimingMode.VerticalAlongLineReverse:
                    return Math.Abs(line.DirectionUnit.Z).AlmostEquals(1) ? -Vector3.UnitX : -(line.DirectionUnit.WithZ(0).Unit());
                case MeterAimingMode.PerpendicularToLineLeft:
                    return Math.Abs(line.DirectionUnit.Z).AlmostEquals(1) ? Vector3.UnitY : Vector3.CrossProduct(Vector3.UnitZ, line.DirectionUnit).Unit();
                case MeterAimingMode.PerpendicularToLineRight:
                    return Math.Abs(line.DirectionUnit.Z).AlmostEquals(1) ? -Vector3.UnitY : Vector3.CrossProduct(Vector3.UnitZ, -line.DirectionUnit).Unit();
                case MeterAimingMode.PerpendicularToLineAbove:
                    return Math.Abs(line.DirectionUnit.Z).AlmostEquals(1) ? Vector3.UnitZ : Vector3.CrossProduct(line.DirectionUnit, GetLineSegmentAimingDirection(line, MeterAimingMode.PerpendicularToLineLeft)).Unit();
                case MeterAimingMode.PerpendicularToLineBelow:
                    return Math.Abs(line.DirectionUnit.Z).AlmostEquals(1) ? -Vector3.UnitZ : Vector3.CrossProduct(line.DirectionUnit, GetLineSegmentAimingDirection(line, MeterAimingMode.PerpendicularToLineRight)).Unit();
                case MeterAimingMode.None:
                case MeterAimingMode.Normal:
                case MeterAimingMode.NormalReverse:
                case MeterAimingMode.AtPoint:
                case MeterAimingMode.HorizontalUp:
                case MeterAimingMode.HorizontalDown:
                case MeterAimingMode.VerticalNorth:
                case MeterAimingMode.VerticalEast:
                case MeterAimingMode.VerticalSouth:
                case MeterAimingMode.VerticalWest:
                case MeterAimingMode.Specified:
                default:
                    return null;
            }
        }
        /// <summary>
        /// Returns the orientation paired with each line-relative mode, or null otherwise.
        /// Along-line aiming uses the below perpendicular, so a segment along +X gets -Z; the
        /// perpendicular modes use the segment's own direction.
        /// </summary>
        private static Vector3 GetLineSegmentAimingOrientation(LineSegment3 line, MeterAimingMode mode)
        {
            switch (mode)
            {
                case MeterAimingMode.AlongLine:
                    return GetLineSegmentAimingDirection(line, MeterAimingMode.PerpendicularToLineBelow);
                case MeterAimingMode.AlongLineReverse:
                    return GetLineSegmentAimingDirection(line, MeterAimingMode.PerpendicularToLineAbove);
                case MeterAimingMode.VerticalAlongLine:
                    return Vector3.UnitZ;
                case MeterAimingMode.VerticalAlongLineReverse:
                    return -Vector3.UnitZ;
                case MeterAimingMode.PerpendicularToLineLeft:
                    return GetLineSegmentAimingDirection(line, MeterAimingMode.AlongLine);
                case MeterAimingMode.PerpendicularToLineRight:
                    return GetLineSegmentAimingDirection(line, MeterAimingMode.AlongLine);
                case MeterAimingMode.PerpendicularToLineAbove:
                    return GetLineSegmentAimingDirection(line, MeterAimingMode.AlongLine);
                case MeterAimingMode.PerpendicularToLineBelow:
                    return GetLineSegmentAimingDirection(line, MeterAimingMode.AlongLine);
                case MeterAimingMode.None:
                case MeterAimingMode.Normal:
                case MeterAimingMode.NormalReverse:
                case MeterAimingMode.AtPoint:
                case MeterAimingMode.HorizontalUp:
                case MeterAimingMode.HorizontalDown:
                case MeterAimingMode.VerticalNorth:
                case MeterAimingMode.VerticalEast:
                case MeterAimingMode.VerticalSouth:
                case MeterAimingMode.VerticalWest:
                case MeterAimingMode.Specified:
                default:
                    return null;
            }
        }

        #endregion

        #region Points

        /// <summary>
        /// Handles defining directions and orientations.
        /// </summary>
        public static Series Create(string id, string definitionId, IEnumerable<Vector3> positions, PointOptions options, Metric metrics)
        {
            // Convenience overload with no observers.
            return Create(id, definitionId, positions, options, metrics, null);
        }
        /// <summary>
        /// Handles defining directions and orientations.
        /// </summary>
        public static Series Create(string id, string definitionId, IEnumerable<Vector3> positions, PointOptions options, Metric metrics, IEnumerable<Observer> observers)
        {
            // Only the simple aiming modes fill these lists; any other mode leaves them empty.
            var directions = GetSimpleCalcPointsDirection(options.MeterAiming, Transform3.Identity);
            var orientations = GetSimpleCalcPointsOrientation(options.MeterAiming, Transform3.Identity);
            var aiming = options.MeterAiming.Mode.ToSeriesAiming();
            return new Series(id, definitionId, metrics, positions, aiming, directions, orientations, observers);
        }
        /// <summary>
        /// Handles defining orientations if not specified.
        /// </summary>
        public static Series Create(string id, string definitionId, IEnumerable<Vector3> positions, IEnumerable<Vector3> directions, Metric metrics)
        {
            return Create(id, definitionId, positions, directions, null, metrics);
        }
        /// <summary>
        /// Handles defining orientations if not specified.
        /// </summary>
        public static Series Create(string id, string definitionId, IEnumerable<Vector3> positions, IEnumerable<Vector3> directions, IEnumerable<Vector3> orientations, Metric metrics)
        {
            return Create(id, definitionId, positions, directions, orientations, metrics, null);
        }
        /// <summary>
        /// Handles defining orientations if not specified.
        /// </summary>
        public static Series Create(string id, string definitionId, IEnumerable<Vector3> positions, IEnumerable<Vector3> directions, Metric metrics, IEnumerable<Observer> observers)
        {
            return Create(id, definitionId, positions, directions, null, metrics, observers);
        }
        /// <summary>
        /// Handles defining orientations if not specified.
        /// </summary>
        public static Series Create(string id, string definitionId, IEnumerable<Vector3> positions, IEnumerable<Vector3> directions, IEnumerable<Vector3> orientations, Metric metrics, IEnumerable<Observer> observers)
        {
            // Aiming is always Specified here, whatever the directions contain.
            var aiming = MeterAimingMode.Specified.ToSeriesAiming();

            // When orientations are null or empty, one is derived per direction; Select is lazy,
            // so they are computed when the sequence is enumerated.
            if (orientations.IsNullOrEmptyValrefen())
            {
                orientations = directions.Select(CalculateCalcPointOrientationFromNormalDirection);
            }

            return new Series(id, definitionId, metrics, positions, aiming, directions, orientations, observers);
        }

        #endregion

        #region Simple

        /// <summary>
        /// Returns a list of at most one direction. Normal uses UnitZ mapped by the transform and
        /// NormalReverse its negation. Directional and the horizontal and vertical modes use the
        /// normalised parameter. AtPoint keeps the parameter unnormalised. Every other mode yields
        /// an empty list.
        /// </summary>
        private static List<Vector3> GetSimpleCalcPointsDirection(MeterAimingOptions meterAiming, Transform3 transform)
        {
            var directions = new List<Vector3>();
            switch (meterAiming.Mode)
            {
                case MeterAimingMode.Normal:
                    directions.Add(Vector3.UnitZ.Transform(transform, true, false));
                    break;
                case MeterAimingMode.NormalReverse:
                    directions.Add(-Vector3.UnitZ.Transform(transform, true, false));
                    break;
                case MeterAimingMode.Directional:
                case MeterAimingMode.HorizontalUp:
                case MeterAimingMode.HorizontalDown:
                case MeterAimingMode.VerticalNorth:
                case MeterAimingMode.VerticalEast:
                case MeterAimingMode.VerticalSouth:
                case MeterAimingMode.VerticalWest:
                    directions.Add(meterAiming.Parameter.Unit());
                    break;
                case MeterAimingMode.AtPoint:
                    directions.Add(meterAiming.Parameter);
                    break;
            }

            return directions;
        }
        /// <summary>
        /// Mirrors the direction helper and returns at most one orientation. The normal and
        /// horizontal modes use ±UnitX mapped by the transform, and the vertical compass modes use
        /// mapped UnitZ. Directional derives it from the normalised parameter, and AtPoint repeats
        /// the parameter.
        /// </summary>
        private static List<Vector3> GetSimpleCalcPointsOrientation(MeterAimingOptions meterAiming, Transform3 transform)
        {
            var orientationNormals = new List<Vector3>();
            switch (meterAiming.Mode)
            {
                case MeterAimingMode.Normal:
                    orientationNormals.Add(Vector3.UnitX.Transform(transform, true, false));
                    break;
                case MeterAimingMode.NormalReverse:
                    orientationNormals.Add(-Vector3.UnitX.Transform(transform, true, false));
                    break;
                case MeterAimingMode.HorizontalUp:
                    orientationNormals.Add(Vector3.UnitX.Transform(transform, true, false));
                    break;
                case MeterAimingMode.HorizontalDown:
                    orientationNormals.Add(-Vector3.UnitX.Transform(transform, true, false));
                    break;
                case MeterAimingMode.VerticalNorth:
                case MeterAimingMode.VerticalEast:
                case MeterAimingMode.VerticalSouth:
                case MeterAimingMode.VerticalWest:
                    orientationNormals.Add(Vector3.UnitZ.Transform(transform, true, false));
                    break;
                case MeterAimingMode.Directional:
                    orientationNormals.Add(CalculateCalcPointOrientationFromNormalDirection(meterAiming.Parameter.Unit()));
                    break;
                case MeterAimingMode.AtPoint:
                    orientationNormals.Add(meterAiming.Parameter);
                    break;
            }

            return orientationNormals;
        }

        #endregion

        #region Common

        /// <summary>
        /// A direction within tolerance of straight up or down gets ±X matching its Z sign, and a
        /// horizontal direction gets +Z. Any other direction reuses the along-line orientation of a
        /// segment from the origin along it, so (1,0,1) gives (1,0,-1) normalised, perpendicular to
        /// the direction.
        /// </summary>
        internal static Vector3 CalculateCalcPointOrientationFromNormalDirection(Vector3 direction)
        {
            if (Math.Abs(direction.Z).AlmostEquals(1))
            {
                return new Vector3(Math.Sign(direction.Z), 0, 0);
            }
            else if (direction.Z.AlmostEquals(0))
            {
                return Vector3.UnitZ;
            }
            else
            {
                return GetLineSegmentAimingOrientation(new LineSegment3(Vector3.Origin, direction), MeterAimingMode.AlongLine);
            }
        }

        #endregion
    }
}
