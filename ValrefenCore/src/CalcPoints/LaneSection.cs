/*
 * Holds a lane type and a width, both set in the constructor and exposed read-only. The values are
 * serialized through the private DataMember fields, and the class defines no value equality, so
 * instances compare by reference.
 */
using Valrefen.Core.Serialization;
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class LaneSection
    {
        public LaneSection(
            LaneType laneType,
            Double width
        )
        {
            _LaneType = laneType;
            _Width = width;
        }

        [DataMember(Name = "LaneType")]
        private LaneType _LaneType;
        [DataMember(Name = "Width")]
        private Double _Width;

        public LaneType LaneType => _LaneType;
        public Double Width => _Width;
    }
}
