/*
 * Holds the pixel layout and label options for a polar plot image, serialized through DataContract
 * via private fields and exposed as read-only properties. The chained constructors supply
 * defaults, and both PlotSize and the label font size are derived from ImageSize.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.Photometry
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class PolarPlotImageSettings
    {
        [DataMember(Name = nameof(ImageSize))]
        private Int32 _ImageSize;
        [DataMember(Name = nameof(Margin))]
        private Int32 _Margin;
        [DataMember(Name = nameof(BackgroundRingsCount))]
        private Int32 _BackgroundRingsCount;
        [DataMember(Name = nameof(BackgroundAngleIncrement))]
        private Double _BackgroundAngleIncrement;
        [DataMember(Name = nameof(ShowBackgroundLabels))]
        private Boolean _ShowBackgroundLabels;
        [DataMember(Name = nameof(ShowCurveLabels))]
        private Boolean _ShowCurveLabels;
        [DataMember(Name = nameof(LabelFont))]
        private FontSettings _LabelFont;

        public PolarPlotImageSettings() : this(400)
        { }

        /// <summary>
        /// Defaults: margin 4, 4 rings, radial lines every 10 degrees, ring labels shown, curve
        /// labels hidden, and a 10-point Arial font whose size the main constructor replaces.
        /// </summary>
        public PolarPlotImageSettings(Int32 imageSize) : this(imageSize, 4, 4, 10, true, false, new FontSettings("Arial", 10))
        { }

        public PolarPlotImageSettings(Int32 imageSize, Int32 margin, Int32 backgroundRingsCount, Double backgroundAngleIncrement, Boolean showBackgroundLabels, Boolean showCurveLabels, FontSettings labelFont)
        {
            this._ImageSize = imageSize;
            this._Margin = margin;
            this._BackgroundRingsCount = backgroundRingsCount;
            this._BackgroundAngleIncrement = backgroundAngleIncrement;
            this._ShowBackgroundLabels = showBackgroundLabels;
            this._ShowCurveLabels = showCurveLabels;
            // _ImageSize must already be set here, since GetFontSize reads it. The size given in
            // labelFont is replaced by ImageSize / 20, e.g. 20 for a 400-pixel image.
            // DataContractSerializer does not run constructors, so a deserialized object keeps
            // whatever font size was stored.
            this._LabelFont = labelFont.WithSize(GetFontSize());
        }

        public Int32 ImageSize => _ImageSize;

        /// <summary>
        /// Side of the square plot area inside the margins: 400 - 2 * 4 = 392 with the defaults.
        /// </summary>
        public Int32 PlotSize => ImageSize - (2 * Margin);

        public Int32 Margin => _Margin;

        public Int32 BackgroundRingsCount => _BackgroundRingsCount;

        public Double BackgroundAngleIncrement => _BackgroundAngleIncrement;

        public Boolean ShowBackgroundLabels => _ShowBackgroundLabels;

        public Boolean ShowCurveLabels => _ShowCurveLabels;

        public FontSettings LabelFont => _LabelFont;

        private float GetFontSize()
        {
            return (float)ImageSize / 20.0f;
        }
    }
}
