/*
 * Pairs a lane's geometry with its lane type, both fixed at construction and serialized through
 * the private DataMember fields. Unlike the option classes it defines no value equality, so
 * instances compare by reference.
 */
using Valrefen.Core.Serialization;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class Lane
    {
        public Lane(LaneGeometry geometry, LaneType laneType)
        {
            _Geometry = geometry;
            _LaneType = laneType;
        }

        [DataMember(Name = "Geometry")]
        private LaneGeometry _Geometry;
        [DataMember(Name = "LaneType")]
        private LaneType _LaneType;

        public LaneGeometry Geometry => _Geometry;
        public LaneType LaneType => _LaneType;
    }
}
