/*
 * Models a roadway section as a baseline plus an ordered list of lane sections, and derives each
 * lane's centre line from them. The total width is the sum of the lane widths and feeds the
 * section geometry. Lanes are built lazily by offsetting the right edge line. When the driver's
 * side is on the left, the sections are laid out in reverse order, and opposite-direction lanes
 * get reversed lines.
 */
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class RoadwaySection
    {
        public RoadwaySection(BaselineType baselineType, LineSegment3 baseline, bool driversSideIsOnLeft, IEnumerable<LaneSection> laneSections)
        {
            _DriversSideIsOnLeft = driversSideIsOnLeft;
            // A null sequence becomes an empty array, so Width and Lanes still work with no
            // sections.
            _LaneSections = (laneSections ?? Enumerable.Empty<LaneSection>()).ToImmutableArray();
            // Width sums _LaneSections, so that field must be set first; the baseline becomes a
            // two-point line string.
            _Geometry = new LaneGeometry(baselineType, new LineString3(baseline.P1, baseline.P2), Width);
        }

        [DataMember(Name = "DriversSideIsOnLeft")]
        private bool _DriversSideIsOnLeft;

        [DataMember(Name = "Geometry")]
        private LaneGeometry _Geometry;

        [DataMember(Name = "LaneSections")]
        private ImmutableArray<LaneSection> _LaneSections;

        /// <summary>
        /// Lazy cache that is not serialized. An empty array counts as not cached, so with no
        /// sections the lanes are rebuilt on every read.
        /// </summary>
        private ImmutableArray<Lane> _Lanes;

        public bool DriversSideIsOnLeft => _DriversSideIsOnLeft;

        public LaneGeometry Geometry => _Geometry;

        public ImmutableArray<LaneSection> LaneSections => _LaneSections;

        public double Length => Geometry.CenterLine.Length;

        public double Width => LaneSections.Sum(lane => lane.Width);

        public ImmutableArray<Lane> Lanes
        {
            get
            {
                if (!_Lanes.IsDefaultOrEmpty)
                {
                    return _Lanes;
                }
                return _Lanes = CreateLanes();
            }
        }

        private ImmutableArray<Lane> CreateLanes()
        {
            var lanes = new List<Lane>();

            var d = 0d;
            // Each lane is offset from the right line to its centre. For example, widths 3 then 4
            // give offsets 1.5 and 3 + 2 = 5. Reversing the order changes which section lies
            // nearest the right line.
            foreach (var s in DriversSideIsOnLeft ? LaneSections.Reverse() : LaneSections)
            {
                var o = d + s.Width / 2;
                var ls = Geometry.RightLine.BufferHorizontal(o);

                if (s.LaneType == LaneType.OppositeDirection)
                {
                    // Reversed so the line runs opposite to the baseline direction.
                    ls = ls.Reverse();
                }


                // The line is already at the lane centre, hence the Center baseline type.
                var lane = new Lane(new LaneGeometry(BaselineType.Center, ls, s.Width), s.LaneType);
                lanes.Add(lane);

                d += s.Width;
            }

            return lanes.ToImmutableArray();
        }
    }
}
