/*
 * Turns a roadway section and a roadway standard into calculation-point series with their
 * observers. CreateCalcPointSeriesInternal groups the standard's metrics by equal RoadwayOptions.
 * For each group and each lane it builds row lines across the lane, point positions along it, and
 * observers, then passes them to SeriesCreator. Every position list comes from one spacing
 * routine. That routine centres a regular grid between buffers, can move the first point within
 * set limits, and can shrink the spacing to reach a minimum point count.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class RoadwayDefinition : Definition
    {
        /// <summary>
        /// Set only by the constructor or by deserialization; Lanes and Geometry of this section
        /// drive all point and observer geometry.
        /// </summary>
        [DataMember(Name = "Roadway")]
        private RoadwaySection _Roadway;

        /// <summary>
        /// Supplies the metric-to-options map that CreateCalcPointSeriesInternal groups, and the
        /// calculation parameters passed through below.
        /// </summary>
        [DataMember(Name = "Standard")]
        private RoadwayStandard _Standard;

        public RoadwayDefinition(RoadwaySection roadway, RoadwayStandard standard)
        {
            _Roadway = roadway;
            _Standard = standard;
        }

        /// <summary>
        /// Narrows the base return type so chained calls keep a RoadwayDefinition; the cast throws
        /// InvalidCastException if the base returns an object of any other type.
        /// </summary>
        public new RoadwayDefinition WithName(string value)
        {
            return (RoadwayDefinition)base.WithName(value);
        }
        public new RoadwayDefinition WithId(string value)
        {
            return (RoadwayDefinition)base.WithId(value);
        }
        public new RoadwayDefinition WithLayers(IEnumerable<string> value)
        {
            return (RoadwayDefinition)base.WithLayers(value);
        }

        public RoadwaySection Roadway => _Roadway;

        public RoadwayStandard Standard => _Standard;

        protected override ImmutableArray<Series> CreateCalcPointSeriesInternal()
        {
            var seriess = new List<Series>();
            // Grouping relies on RoadwayOptions value equality, so metrics whose options are equal
            // but are separate instances still share one group and one set of series.
            foreach (var item in Standard.MetricOptions.GroupBy(kvp => kvp.Value))
            {
                var options = item.Key;
                // The group's metric keys go through SetEnumFlags to form the single metric value
                // for every series of this group.
                var metric = item.Select(item => item.Key).SetEnumFlags();

                // Declared per group, so observers never carry over from one options group to the
                // next; i likewise restarts at 0, so lane indices in observer ids repeat across
                // groups.
                var observers = new List<Observer>();
                var i = 0;
                foreach (var lane in Roadway.Lanes)
                {
                    // One line per across-lane row; the same lines feed the series and, in per-row
                    // mode, one observer each.
                    var lines = CreateLaneCalculationLines(lane, options.CalcPoints.AcrossRoadway);
                    // Along-lane positions are measured on this lane's own centre line, so lanes
                    // of different length get their own point lists.
                    var opt = CreateLaneCalculationOptions(lane.Geometry.CenterLine.Length, options.CalcPoints.AlongRoadway);


                    switch (options.Observer.LocationType)
                    {
                        case ObserverRoadwayLocationType.PerRoadway:
                            // Only the first lane creates the roadway-wide observer, placed from
                            // the roadway centre line's first segment and full roadway width;
                            // later lanes reuse the same list object, so every series of the group
                            // shares it.
                            if (observers.Count == 0)
                            {
                                observers.Add(CreateObserver("Roadway", Roadway.Geometry.CenterLine.Segments.First(), Roadway.Width, options.Observer));
                            }
                            break;
                        case ObserverRoadwayLocationType.PerLane:
                            observers = new List<Observer>();
                            observers.Add(CreateObserver($"Lane_{i}", lane.Geometry.CenterLine.Segments.First(), lane.Geometry.Width, options.Observer));
                            break;
                        case ObserverRoadwayLocationType.PerRow:
                            // Copied so the id lambda keeps this lane's index even if i has
                            // changed by the time the Select is enumerated.
                            var laneIndex = i;
                            observers = new List<Observer>();
                            // Width is left at 0 here, so across offsets are measured from the row
                            // line itself rather than from a lane edge.
                            observers.AddValrefen(lines.Select((line, j) => CreateObserver($"Lane_{laneIndex}_{j}", line.Segments.First(), parameters: options.Observer)));
                            break;
                        // No observers are added, so the series gets the still-empty list.
                        case ObserverRoadwayLocationType.None:
                        default:
                            break;
                    }

                    // In per-lane and per-row modes each lane starts a new observers list, so a
                    // lane's series carries only its own observers.
                    var series = SeriesCreator.Create("Id", Id, lines, opt, metric, observers);

                    seriess.Add(series);
                    i++;
                }
            }

            return seriess.ToImmutableArray();
        }
        /// <summary>
        /// Positions use distance mode along the lane, and meters aim perpendicular to the line
        /// above. The maximum spacing passed on is the fixed spacing in Specified mode and the
        /// per-cycle maximum otherwise, even when the routine shrank the spacing to meet a minimum
        /// count.
        /// </summary>
        private static LineOptions CreateLaneCalculationOptions(double laneLength, AlongRoadwayCalcPointsOptions options)
        {
            var positions = CalculateSpacingDistances(laneLength, options);
            var maxSpacing = options.Mode == AlongRoadwayPointsSpacingMode.Specified
                ? options.SpecifiedSpacingOptions.Spacing
                : options.PerLuminaireCycleSpacingOptions.MaximumSpacing;
            return new LineOptions(positions, LineEvaluationMode.Distance, new MeterAimingOptions(MeterAimingMode.PerpendicularToLineAbove), maxSpacing);
        }
        /// <summary>
        /// Each across distance offsets the lane's right line horizontally by that amount, giving
        /// one parallel row line per distance; with no distances the lane has no lines.
        /// </summary>
        private static List<LineString3> CreateLaneCalculationLines(Lane lane, AcrossRoadwayCalcPointsOptions options)
        {
            return CalculateSpacingDistances(lane.Geometry.Width, options)
                .Select(d => lane.Geometry.RightLine.BufferHorizontal(d)).ToList();
        }

        /// <summary>
        /// Dispatches on the along mode to the overload matching its option type; an unknown mode
        /// yields an empty list and so no points along the lane.
        /// </summary>
        private static List<double> CalculateSpacingDistances(double distance, AlongRoadwayCalcPointsOptions options)
        {
            switch (options.Mode)
            {
                case AlongRoadwayPointsSpacingMode.PerLuminaireCycle: return CalculateSpacingDistances(distance, options.PerLuminaireCycleSpacingOptions);
                case AlongRoadwayPointsSpacingMode.Specified: return CalculateSpacingDistances(distance, options.SpecifiedSpacingOptions);
                default: return new List<double>();
            }
        }
        private static List<double> CalculateSpacingDistances(double distance, AcrossRoadwayCalcPointsOptions options)
        {
            switch (options.Mode)
            {
                // PerLane and PerLaneCenter take the same path here; only PerLaneMode decides
                // between dynamic and static rows.
                case AcrossRoadwayPointsSpacingMode.PerLane:
                case AcrossRoadwayPointsSpacingMode.PerLaneCenter:
                    switch (options.PerLaneMode)
                    {
                        case AcrossRoadwayPointsSpacingPerLaneMode.Dynamic: return CalculateSpacingDistances(distance, options.PerLaneDynamicSpacingOptions);
                        case AcrossRoadwayPointsSpacingPerLaneMode.Specified: return CalculateSpacingDistances(distance, options.PerLaneStaticSpacingOptions);
                        default: return new List<double>();
                    }
                case AcrossRoadwayPointsSpacingMode.Specified:
                    return CalculateSpacingDistances(distance, options.SpecifiedSpacingOptions);
                default:
                    return new List<double>();
            }
        }
        /// <summary>
        /// Each row sits at a fraction of the lane width plus a fixed distance. For example, width
        /// 3.5 with factor 0.5 and distance 0 gives 1.75, the lane centre. Rows keep their listed
        /// order and are neither sorted nor clamped.
        /// </summary>
        private static List<double> CalculateSpacingDistances(double distance, AcrossRoadwayPerLaneStaticSpacingOptions options)
        {
            return options.Rows.Select(row => distance * row.OffsetFactor + row.OffsetDistance).ToList();
        }
        /// <summary>
        /// Spacing is treated as a maximum. The points are centred, the buffers are multiples of
        /// the spacing, no first-point limits apply, and the minimum count can shrink the spacing.
        /// </summary>
        private static List<double> CalculateSpacingDistances(double distance, RoadwayDynamicSpacingOptions options)
        {
            return CalculateSpacingDistances(
                spacing: options.MaximumSpacing,
                startDistance: 0,
                endDistance: distance,
                center: true,
                startOffset: 0,
                minimumStartSpacingOffsetFactor: 0,
                maximumStartSpacingOffsetFactor: 0,
                startBuffer: 0,
                endBuffer: 0,
                startSpacingBufferFactor: options.StartBufferSpacingFactor,
                endSpacingBufferFactor: options.EndBufferSpacingFactor,
                minimumPointsCount: options.MinimumPointsCount);
        }
        /// <summary>
        /// Fixed spacing with no buffers and no minimum count; only the first-column factors can
        /// move the centred first point.
        /// </summary>
        private static List<double> CalculateSpacingDistances(double distance, RoadwaySpecifiedSpacingOptions options)
        {
            return CalculateSpacingDistances(
                spacing: options.Spacing,
                startDistance: 0,
                endDistance: distance,
                center: true,
                startOffset: 0,
                minimumStartSpacingOffsetFactor: options.MinimumFirstColumnOffsetFactor,
                maximumStartSpacingOffsetFactor: options.MaximumFirstColumnOffsetFactor,
                startBuffer: 0,
                endBuffer: 0,
                startSpacingBufferFactor: 0,
                endSpacingBufferFactor: 0,
                minimumPointsCount: 0);
        }
        /// <summary>
        /// Returns positions from startDistance + offset in steps of spacing up to endDistance
        /// minus the end buffer. The offset is centring slack plus the start buffer and start
        /// offset, then nudged by half a spacing if it falls outside the limits.
        /// </summary>
        private static List<double> CalculateSpacingDistances(double spacing,
            double startDistance,
            double endDistance,
            bool center,
            double startOffset,
            double minimumStartSpacingOffsetFactor,
            double maximumStartSpacingOffsetFactor,
            double startBuffer,
            double endBuffer,
            double startSpacingBufferFactor,
            double endSpacingBufferFactor,
            int minimumPointsCount)
        {
            // Buffers
            var totalStartBuffer = startBuffer + startSpacingBufferFactor * spacing;
            var totalEndBuffer = endBuffer + endSpacingBufferFactor * spacing;
            // Prepare
            var totalDistance = endDistance - startDistance - totalStartBuffer - totalEndBuffer;
            // Slack left after whole spacings; with centring, half of it goes before the first
            // point so the grid sits in the middle.
            var remainderDistance = totalDistance % spacing;
            // Distances
            var offset = center ? remainderDistance * 0.5 : 0;
            offset += totalStartBuffer;
            offset += startOffset;
            // Offset limits are multiples of spacing; with both factors 0 no limits apply.
            var applyOffsetLimits = minimumStartSpacingOffsetFactor != 0 || maximumStartSpacingOffsetFactor != 0;
            // For example, distance 100, spacing 3, factors 0.2 and 0.8: the slack is 100 % 3 = 1,
            // so the offset is 0.5. That is below 0.6, so it becomes 2.0, which is not above 2.4.
            // The points then run 2, 5 … 98, which is 33 points.
            if (applyOffsetLimits && offset < minimumStartSpacingOffsetFactor * spacing)
            {
                offset += spacing * 0.5;
            }
            // Checked after the upward shift, so a shift of half a spacing that overshoots the
            // maximum is taken back here.
            if (applyOffsetLimits && offset > maximumStartSpacingOffsetFactor * spacing)
            {
                offset -= spacing * 0.5;
            }

            // Adjusted total distance
            var adjustedTotalDistance = endDistance - totalEndBuffer - offset;
            var adjustedTotalPointsCount = Math.Floor(adjustedTotalDistance / spacing) + 1;
            // For example, lane width 3.5, spacing 2 and both buffer factors 0.5 give an offset of
            // 1.75. Only floor(0.75 / 2) + 1 = 1 point fits, so a minimum of 3 retries with
            // spacing 3.5 / (3 + 0.5 + 0.5) = 0.875.
            if (adjustedTotalPointsCount < minimumPointsCount)
            {
                // Retries once with a minimum count of 0, which ends the recursion, and the spacing
                // whose span between the buffers holds the minimum count of spacings, so at least
                // that many points fit.
                return CalculateSpacingDistances((endDistance - startDistance - startBuffer - endBuffer - startOffset) / (minimumPointsCount + startSpacingBufferFactor + endSpacingBufferFactor), startDistance, endDistance, center, startOffset, minimumStartSpacingOffsetFactor, maximumStartSpacingOffsetFactor, startBuffer, endBuffer, startSpacingBufferFactor, endSpacingBufferFactor, 0);
            }

            // Results
            var results = new List<double>();
            // The start buffer is already included in the offset.
            for (double d = startDistance + offset; d <= endDistance - totalEndBuffer; d += spacing)
            {
                results.Add(d);
            }

            return results;
        }

        /// <summary>
        /// Builds a frame at the segment's first point. lVec runs along the segment, uVec is the
        /// horizontal perpendicular Z × lVec, and wVec = lVec × uVec points up. The observer sits l
        /// behind the point along lVec, w across and h above.
        /// </summary>
        private static Observer CreateObserver(string observerId, LineSegment3 line, double width = 0, RoadwayObserverOptions parameters = null)
        {
            var p = line.P1;
            var lVec = line.DirectionUnit;
            var uVec = Vector3.CrossProduct(Vector3.UnitZ, lVec).Unit();
            var wVec = Vector3.CrossProduct(lVec, uVec).Unit();

            double l = 0, w;
            string le = null;

            // Along-distance handling: Static uses the given distance. Both dynamic modes zero the
            // start point's X component, one with a distance and one with an equation string. Any
            // other value throws.
            switch (parameters.Along.Position)
            {
                case ObserverPositionAlongRoadway.Static:
                    l = parameters.Along.StaticDistance;
                    break;
                case ObserverPositionAlongRoadway.DynamicDistance:
                    l = parameters.Along.DynamicDistance;
                    p = p.WithX(0);
                    break;
                case ObserverPositionAlongRoadway.DynamicEquation:
                    le = parameters.Along.DynamicEquation;
                    p = p.WithX(0);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            switch (parameters.Across.Position)
            {
                case ObserverPositionAcrossRoadway.Dynamic:
                    // Across is measured from the edge at −width/2; for example, width 7 and a
                    // factor of 0.25 give w = −3.5 + 1.75 = −1.75.
                    w = -width / 2 + parameters.Across.DynamicDistance * width;
                    break;
                case ObserverPositionAcrossRoadway.Static:
                    // Static is an absolute distance from that same edge; with width 0, as in
                    // per-row mode, it is the distance from the row line.
                    w = -width / 2 + parameters.Across.StaticDistance;
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            double h = parameters.HeightAboveRoadway;

            var v = -l * lVec
                + w * uVec
                + h * wVec;
            v = v + p;

            // The along mode also picks the observer kind: Static gives Observer.DynamicDirection,
            // DynamicDistance gives Observer.Dynamic, and DynamicEquation gives Observer.Dynamic
            // with the equation.
            switch (parameters.Along.Position)
            {
                case ObserverPositionAlongRoadway.Static:
                    return Observer.DynamicDirection(observerId, v, lVec);
                case ObserverPositionAlongRoadway.DynamicDistance:
                    return Observer.Dynamic(observerId, v, lVec);
                case ObserverPositionAlongRoadway.DynamicEquation:
                    return Observer.Dynamic(observerId, v, le, lVec);
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Passes the standard's parameter map straight through.
        /// </summary>
        protected override ImmutableDictionary<CalculationParameter, string> CalculationParametersInternal => Standard.CalculationParameters;

        /// <summary>
        /// Returns a new default style for every series id.
        /// </summary>
        protected override CalcPointsDisplayStyle CalcPointsDisplayStyleInternal(string seriesId)
        {
            return new CalcPointsDisplayStyle();
        }
    }
}
