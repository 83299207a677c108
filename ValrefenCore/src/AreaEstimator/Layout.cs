/*
 * Stores the settings for an area layout (pole arrangement and layout, luminaire offset, rotation,
 * tilt and height range, illuminance targets, grid spacing, resolution and display units) as a
 * value that callers do not change in place. Every field is private and is set only by the
 * constructor or on a fresh clone. Each With method clones the current object, overwrites one
 * field on the clone and returns it. Callers chain With calls to build a changed layout while the
 * original keeps its values. The fields are written and read by the data contract serializer.
 */
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.AreaEstimator
{
    /// <summary>
    /// The attribute enforces nothing by itself; the type stays unchanged because its fields have
    /// no public setters and every change goes through a clone.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class Layout
    {
        //* These base values must not be modified externally. They can be set while Layout is being built.
        [DataMember(Name = nameof(PoleArrangement))]
        private PoleArrangement _PoleArrangement;

        /// <summary>
        /// This and every other DataMember takes its name from the public property through nameof,
        /// so serialized element names match the properties rather than the underscore-prefixed
        /// fields, and renaming a property changes the serialized form.
        /// </summary>
        [DataMember(Name = nameof(LuminaireOffset))]
        private Vector3 _LuminaireOffset;

        [DataMember(Name = nameof(LuminaireRotation))]
        private double _LuminaireRotation;

        [DataMember(Name = nameof(LuminaireTilt))]
        private double _LuminaireTilt;

        [DataMember(Name = nameof(PoleRotation))]
        private double _PoleRotation;

        [DataMember(Name = nameof(PoleLayout))]
        private PoleLayout _PoleLayout;

        [DataMember(Name = nameof(PoleSpacing))]
        private Vector2 _PoleSpacing;

        [DataMember(Name = nameof(PoleSpacingMultiples))]
        private Vector2 _PoleSpacingMultiples;

        [DataMember(Name = nameof(AreaSize))]
        private Vector2 _AreaSize;

        [DataMember(Name = nameof(LuminaireHeightMinimum))]
        private double _LuminaireHeightMinimum;

        [DataMember(Name = nameof(LuminaireHeightMaximum))]
        private double _LuminaireHeightMaximum;

        [DataMember(Name = nameof(MinimumIlluminance))]
        private double _MinimumIlluminance;

        [DataMember(Name = nameof(AverageIlluminance))]
        private double _AverageIlluminance;

        [DataMember(Name = nameof(MaximumToMinimumRatio))]
        private double _MaximumToMinimumRatio;

        [DataMember(Name = nameof(CalculationPointSpacing))]
        private Vector2 _CalculationPointSpacing;

        [DataMember(Name = nameof(Resolution))]
        private Vector3 _Resolution;

        [DataMember(Name = nameof(DistanceDisplayUnits))]
        private Units _DistanceDisplayUnits;

        [DataMember(Name = nameof(IlluminanceDisplayUnits))]
        private Units _IlluminanceDisplayUnits;

        [DataMember(Name = nameof(TemplateMode))]
        private bool _TemplateMode;

        /// <summary>
        /// Delegates to the full constructor with these defaults: single arrangement, CoreMirrored4
        /// layout, heights 10 to 40, minimum illuminance 0.5, average 0, ratio 15, feet and
        /// footcandles, and template mode on. The null vectors are replaced by the full
        /// constructor's fallbacks, so a default layout has offset (1, 2, 0) and Origin for
        /// spacing, area and resolution.
        /// </summary>
        public Layout()
            : this(PoleArrangement.Single0, null, 0, 0, 0, PoleLayout.CoreMirrored4, null, null, null,
                10, 40,
                0.5, 0,
                15, null, null, null,
                Units.Feet, Units.Footcandles, true)
        { }

        public Layout(PoleArrangement poleArrangement, Vector3 luminaireOffset, double luminaireRotation,
            double luminaireTilt, double poleRotation, PoleLayout poleLayout, Vector2 poleSpacing,
            Vector2 poleSpacingMultiples, Vector2 areaSize, double luminaireHeightMinimum, double luminaireHeightMaximum,
            double minimumIlluminance, double averageIlluminance, double maximumToMinimumRatio,
            Vector2 calculationPointSpacing, Vector3 searchDistance, Vector3 resolution,
            Units distanceDisplayUnits, Units illuminanceDisplayUnits, bool templateMode)
        {
            _PoleArrangement = poleArrangement;
            // A null offset falls back to (1, 2, 0) rather than to Origin like the other vectors,
            // so passing null gives a nonzero offset.
            _LuminaireOffset = luminaireOffset ?? new Vector3(1, 2, 0);
            _LuminaireRotation = luminaireRotation;
            _LuminaireTilt = luminaireTilt;
            _PoleRotation = poleRotation;
            _PoleLayout = poleLayout;
            // Null vector arguments are replaced here, so the properties do not return null right
            // after construction; a With method, however, stores whatever it is given, including
            // null.
            _PoleSpacing = poleSpacing ?? Vector2.Origin;
            _PoleSpacingMultiples = poleSpacingMultiples ?? Vector2.Origin;
            _AreaSize = areaSize ?? Vector2.Origin;
            _LuminaireHeightMinimum = luminaireHeightMinimum;
            _LuminaireHeightMaximum = luminaireHeightMaximum;
            _MinimumIlluminance = minimumIlluminance;
            _AverageIlluminance = averageIlluminance;
            _MaximumToMinimumRatio = maximumToMinimumRatio;
            _CalculationPointSpacing = calculationPointSpacing ?? Vector2.Origin;
            _Resolution = resolution ?? Vector3.Origin;
            _TemplateMode = templateMode;
            _DistanceDisplayUnits = distanceDisplayUnits;
            _IlluminanceDisplayUnits = illuminanceDisplayUnits;
        }

        /// <summary>
        /// MemberwiseClone copies each field value into a new Layout, so the clone shares any
        /// reference-type field values with the original. The action then overwrites one private
        /// field on the clone only, which the lambda can do because it runs inside the class.
        /// </summary>
        private Layout ShallowCopyWith(Action<Layout> action)
        {
            var copy = (Layout)MemberwiseClone();
            action(copy);
            return copy;
        }

        public PoleArrangement PoleArrangement { get { return _PoleArrangement; } }

        /// <summary>
        /// This and each With method below store the value without checks, so a negative spacing or
        /// an out-of-range angle is accepted as given.
        /// </summary>
        public Layout WithPoleArrangement(PoleArrangement value)
            => ShallowCopyWith(copy => copy._PoleArrangement = value);

        public Vector3 LuminaireOffset { get { return _LuminaireOffset; } }

        public Layout WithLuminaireOffset(Vector3 value)
            => ShallowCopyWith(copy => copy._LuminaireOffset = value);

        public double LuminaireRotation { get { return _LuminaireRotation; } }

        public Layout WithLuminaireRotation(double value)
            => ShallowCopyWith(copy => copy._LuminaireRotation = value);

        public double LuminaireTilt { get { return _LuminaireTilt; } }

        public Layout WithLuminaireTilt(double value)
            => ShallowCopyWith(copy => copy._LuminaireTilt = value);

        public double PoleRotation { get { return _PoleRotation; } }

        public Layout WithPoleRotation(double value)
            => ShallowCopyWith(copy => copy._PoleRotation = value);

        public PoleLayout PoleLayout { get { return _PoleLayout; } }

        public Layout WithPoleLayout(PoleLayout value)
            => ShallowCopyWith(copy => copy._PoleLayout = value);

        public Vector2 PoleSpacing { get { return _PoleSpacing; } }

        public Layout WithPoleSpacing(Vector2 value)
            => ShallowCopyWith(copy => copy._PoleSpacing = value);

        public Vector2 PoleSpacingMultiples { get { return _PoleSpacingMultiples; } }

        public Layout WithPoleSpacingMultiples(Vector2 value)
            => ShallowCopyWith(copy => copy._PoleSpacingMultiples = value);

        public Vector2 AreaSize { get { return _AreaSize; } }

        public Layout WithAreaSize(Vector2 value)
            => ShallowCopyWith(copy => copy._AreaSize = value);

        public double LuminaireHeightMinimum { get { return _LuminaireHeightMinimum; } }

        /// <summary>
        /// Each height bound changes on its own: setting the minimum to 50 on a default layout
        /// leaves the maximum at 40, and the pair is then inverted.
        /// </summary>
        public Layout WithLuminaireHeightMinimum(double value)
            => ShallowCopyWith(copy => copy._LuminaireHeightMinimum = value);

        public double LuminaireHeightMaximum { get { return _LuminaireHeightMaximum; } }

        public Layout WithLuminaireHeightMaximum(double value)
            => ShallowCopyWith(copy => copy._LuminaireHeightMaximum = value);

        public double MinimumIlluminance { get { return _MinimumIlluminance; } }

        public Layout WithMinimumIlluminance(double value)
            => ShallowCopyWith(copy => copy._MinimumIlluminance = value);

        public double AverageIlluminance { get { return _AverageIlluminance; } }

        public Layout WithAverageIlluminance(double value)
            => ShallowCopyWith(copy => copy._AverageIlluminance = value);

        public double MaximumToMinimumRatio { get { return _MaximumToMinimumRatio; } }

        public Layout WithMaximumToMinimumRatio(double value)
            => ShallowCopyWith(copy => copy._MaximumToMinimumRatio = value);

        public Vector2 CalculationPointSpacing { get { return _CalculationPointSpacing; } }

        public Layout WithCalculationPointSpacing(Vector2 value)
            => ShallowCopyWith(copy => copy._CalculationPointSpacing = value);

        public Vector3 Resolution { get { return _Resolution; } }

        public Layout WithResolution(Vector3 value)
            => ShallowCopyWith(copy => copy._Resolution = value);

        public Units DistanceDisplayUnits { get { return _DistanceDisplayUnits; } }

        public Layout WithDistanceDisplayUnits(Units value)
            => ShallowCopyWith(copy => copy._DistanceDisplayUnits = value);

        public Units IlluminanceDisplayUnits { get { return _IlluminanceDisplayUnits; } }

        public Layout WithIlluminanceDisplayUnits(Units value)
            => ShallowCopyWith(copy => copy._IlluminanceDisplayUnits = value);

        public bool TemplateMode { get { return _TemplateMode; } }

        public Layout WithTemplateMode(bool value)
            => ShallowCopyWith(copy => copy._TemplateMode = value);
    }
}
