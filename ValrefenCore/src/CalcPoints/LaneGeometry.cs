/*
 * Derives a lane's left, center and right lines and its two end caps from one baseline, the
 * baseline's type and the lane width. Each derived value is computed on first access and kept in a
 * private field that is not serialized.
 */
using Valrefen.Core.Serialization;
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class LaneGeometry
    {
        public LaneGeometry(
            BaselineType baselineType,
            LineString3 baseline,
            Double width)
        {
            _BaselineType = baselineType;
            _BaseLine = baseline;
            _Width = width;
        }

        [DataMember(Name = "BaselineType")]
        private BaselineType _BaselineType;
        [DataMember(Name = "BaseLine")]
        private LineString3 _BaseLine;
        [DataMember(Name = "Width")]
        private Double _Width;

        private LineString3? _LeftLine;
        private LineString3? _CenterLine;
        private LineString3? _RightLine;
        private LineString3? _StartCap;
        private LineString3? _EndCap;

        public BaselineType BaselineType => _BaselineType;
        public LineString3 BaseLine => _BaseLine;

        public Double Width => _Width;

        private LineString3 CalculateBaseline(BaselineType type)
        {
            // Asking for the stored baseline type returns the baseline itself with no buffering.
            if(type == this.BaselineType)
            {
                return BaseLine;
            }

            // The offset is half the width times the difference of the two enum values, so a Width
            // of 3.5 with values one apart gives 1.75; the sign depends on the order of the
            // subtraction.
            var width = Width / 2 * (type - this.BaselineType);


            return BaseLine.BufferHorizontal(width);
        }

        public LineString3 LeftLine => _LeftLine ??= CalculateBaseline(BaselineType.Left);
        public LineString3 CenterLine => _CenterLine ??= CalculateBaseline(BaselineType.Center);
        public LineString3 RightLine => _RightLine ??= CalculateBaseline(BaselineType.Right);

        /// <summary>
        /// Each cap joins the first node (or, for EndCap, the last node) of the right, center and
        /// left lines in that order, and it fails if any of these lines has no nodes.
        /// </summary>
        public LineString3 StartCap => _StartCap ??= new LineString3(new[] { RightLine.Nodes.First(), CenterLine.Nodes.First(), LeftLine.Nodes.First() });
        public LineString3 EndCap => _EndCap ??= new LineString3(new[] { RightLine.Nodes.Last(), CenterLine.Nodes.Last(), LeftLine.Nodes.Last() });
    }
}
