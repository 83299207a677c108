using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.Photometry
{
    /// <summary>
    /// A light source: photometry as read, with the lamps, watts, size, proration, light loss
    /// factors and colour the user gave it.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class SourceDefinition
    {
        /// <summary>
        /// Takes every value from the photometry; the file's ballast factor is the only loss.
        /// </summary>
        public SourceDefinition(PhotometricData photometry)
            : this(photometry, new LightLossFactors(LightLossFactors.CreateSourceLightLossFactors(photometry.BallastFactor, 1)))
        {
        }

        public SourceDefinition(PhotometricData photometry, LightLossFactors lightLossFactors)
            : this(photometry, lightLossFactors, photometry.LampCount, photometry.LampLumens, 1, photometry.InputWatts, photometry.LuminousShapeSize, new Color4(1, 1, 1, 1), 1, 0)
        {
        }

        public SourceDefinition(PhotometricData photometry, LightLossFactors lightLossFactors, int lampCount, double lampLumens, double prorationFactor,
            double inputWatts, Vector3 luminousShapeSize, Color4 color, double colorFactor, double colorTemperature)
        {
            _OriginalPhotometry = photometry;
            _LightLossFactors = lightLossFactors;
            _LampCount = lampCount;
            _LampLumens = lampLumens;
            _ProrationFactor = prorationFactor;
            _InputWatts = inputWatts;
            _LuminousShapeSize = luminousShapeSize;
            _Color = color;
            _ColorFactor = colorFactor;
            _ColorTemperature = colorTemperature;
        }

        private SourceDefinition ShallowCopyWith(Action<SourceDefinition> action)
        {
            var copy = (SourceDefinition)MemberwiseClone();
            copy._ModifiedPhotometry = null;
            copy._FactoredPhotometry = null;
            action(copy);
            return copy;
        }

        public PhotometricData OriginalPhotometry => _OriginalPhotometry;

        /// <summary>
        /// The photometry with this source's lamps, watts and size.
        /// </summary>
        public PhotometricData ModifiedPhotometry => _ModifiedPhotometry ??= OriginalPhotometry.WithModifications(LampCount, LampLumens, InputWatts, LuminousShapeSize);

        /// <summary>
        /// The modified photometry scaled by the proration and the total light loss factor: the
        /// intensities a calculation uses.
        /// </summary>
        public PhotometricData FactoredPhotometry => _FactoredPhotometry ??= OriginalPhotometry.WithModifications(LampCount, LampLumens, InputWatts, LuminousShapeSize,
            TotalProrationFactor * LightLossFactors.TotalLightLossFactor.Value);

        public LightLossFactors LightLossFactors => _LightLossFactors;

        public SourceDefinition WithLightLossFactors(LightLossFactors value) => ShallowCopyWith(copy => copy._LightLossFactors = value);

        public int LampCount => _LampCount;

        public double LampLumens => _LampLumens;

        public double ProrationFactor => _ProrationFactor;

        public double TotalProrationFactor => ProrationFactor;

        public double InputWatts => _InputWatts;

        public Vector3 LuminousShapeSize => _LuminousShapeSize;

        public SourceDefinition WithLuminousShapeSize(Vector3 value) => ShallowCopyWith(copy => copy._LuminousShapeSize = value);

        /// <summary>
        /// The colour of the filter over the source.
        /// </summary>
        public Color4 Color => _Color;

        public SourceDefinition WithColor(Color4 value) => ShallowCopyWith(copy => copy._Color = value);

        /// <summary>
        /// The fraction of light the filter passes.
        /// </summary>
        public double ColorFactor => _ColorFactor;

        public SourceDefinition WithColorFactor(double value) => ShallowCopyWith(copy => copy._ColorFactor = value);

        /// <summary>
        /// Correlated colour temperature in kelvin; 0 or less for none.
        /// </summary>
        public double ColorTemperature => _ColorTemperature;

        public SourceDefinition WithColorTemperature(double value) => ShallowCopyWith(copy => copy._ColorTemperature = value);

        /// <summary>
        /// The colour the source emits: white, times the filter colour and its factor when
        /// filters are on, times the colour of a black body at the colour temperature when that
        /// is on.
        /// </summary>
        public Color4 CalculateSourceColor(bool enableColorFilters, bool enableColorTemperature)
        {
            double r = 1, g = 1, b = 1;
            if (enableColorFilters)
            {
                r *= Color.R * ColorFactor;
                g *= Color.G * ColorFactor;
                b *= Color.B * ColorFactor;
            }
            if (enableColorTemperature && ColorTemperature > 0)
            {
                // Curve fit of the Planckian locus in sRGB, for 1000 K to 40000 K.
                var t = ColorTemperature.Bound(1000, 40000) / 100;
                double Channel(double value) => value.Bound(0, 255) / 255;
                r *= Channel(t <= 66 ? 255 : 329.698727446 * Math.Pow(t - 60, -0.1332047592));
                g *= Channel(t <= 66 ? 99.4708025861 * Math.Log(t) - 161.1195681661 : 288.1221695283 * Math.Pow(t - 60, -0.0755148492));
                b *= Channel(t >= 66 ? 255 : t <= 19 ? 0 : 138.5177312231 * Math.Log(t - 10) - 305.0447927307);
            }
            return new Color4(r, g, b, 1);
        }

        [DataMember(Name = "OriginalPhotometry")]
        private PhotometricData _OriginalPhotometry;

        [DataMember(Name = "LightLossFactors")]
        private LightLossFactors _LightLossFactors;

        [DataMember(Name = "LampCount")]
        private int _LampCount;

        [DataMember(Name = "LampLumens")]
        private double _LampLumens;

        [DataMember(Name = "ProrationFactor")]
        private double _ProrationFactor;

        [DataMember(Name = "InputWatts")]
        private double _InputWatts;

        [DataMember(Name = "LuminousShapeSize")]
        private Vector3 _LuminousShapeSize;

        [DataMember(Name = "Color")]
        private Color4 _Color;

        [DataMember(Name = "ColorFactor")]
        private double _ColorFactor;

        [DataMember(Name = "ColorTemperature")]
        private double _ColorTemperature;

        private PhotometricData? _ModifiedPhotometry;

        private PhotometricData? _FactoredPhotometry;
    }
}
