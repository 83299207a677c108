/*
 * Describes what a polar plot shows: the intensity mapped to the outer ring, the fixed horizontal
 * and vertical angles to draw curves for, and a colour for each curve. All values are stored in
 * private DataContract fields and exposed read-only.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.Photometry
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class PolarPlotSettings
    {
        [DataMember(Name = nameof(PlotExtents))]
        private Double _PlotExtents;
        [DataMember(Name = nameof(HorizontalAngles))]
        private ImmutableArray<Double> _HorizontalAngles;
        [DataMember(Name = nameof(VerticalAngles))]
        private ImmutableArray<Double> _VerticalAngles;
        [DataMember(Name = nameof(HorizontalAngleColors))]
        private ImmutableArray<Color4> _HorizontalAngleColors;
        [DataMember(Name = nameof(VerticalAngleColors))]
        private ImmutableArray<Color4> _VerticalAngleColors;

        /// <summary>
        /// PolarPlotBuilder reads each colour list with the same index as its angle list, so each
        /// colour list needs at least as many entries as the angles it pairs with.
        /// </summary>
        public PolarPlotSettings(Double plotExtents, IEnumerable<Double> horizontalAngles, IEnumerable<Double> verticalAngles, IEnumerable<Color4> horizontalAngleColors, IEnumerable<Color4> verticalAngleColors)
        {
            this._PlotExtents = plotExtents;
            // Each sequence goes through EmptyIfNullValrefen and is then copied into an
            // ImmutableArray, so later changes to the caller's collection do not reach these
            // settings.
            this._HorizontalAngles = horizontalAngles.EmptyIfNullValrefen().ToImmutableArray();
            this._VerticalAngles = verticalAngles.EmptyIfNullValrefen().ToImmutableArray();
            this._HorizontalAngleColors = horizontalAngleColors.EmptyIfNullValrefen().ToImmutableArray();
            this._VerticalAngleColors = verticalAngleColors.EmptyIfNullValrefen().ToImmutableArray();
        }

        /// <summary>
        /// Intensity drawn at the outermost ring and the basis of the ring labels; for example,
        /// 1000 with 4 rings labels them 250 to 1000.
        /// </summary>
        public Double PlotExtents => _PlotExtents;

        public ImmutableArray<Double> HorizontalAngles => _HorizontalAngles;

        public ImmutableArray<Double> VerticalAngles => _VerticalAngles;

        public ImmutableArray<Color4> HorizontalAngleColors => _HorizontalAngleColors;

        public ImmutableArray<Color4> VerticalAngleColors => _VerticalAngleColors;
    }
}
