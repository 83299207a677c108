/*
 * Holds one row of calculation points as an offset factor and an offset distance, both fixed in
 * the constructor and serialized through the private DataMember fields. The class has no value
 * equality of its own.
 */
using Valrefen.Core.Serialization;
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class RoadwayCalcPointRow
    {
        public RoadwayCalcPointRow(Double offsetFactor, Double offsetDistance)
        {
            _OffsetFactor = offsetFactor;
            _OffsetDistance = offsetDistance;
        }

        [DataMember(Name = "OffsetFactor")]
        private Double _OffsetFactor;
        [DataMember(Name = "OffsetDistance")]
        private Double _OffsetDistance;

        public Double OffsetFactor => _OffsetFactor;
        public Double OffsetDistance => _OffsetDistance;
    }
}
