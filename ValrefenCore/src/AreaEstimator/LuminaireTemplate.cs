using System.Collections.Immutable;
using System.Runtime.Serialization;
using Valrefen.Core.Photometry;
using Math = System.Math;

namespace Valrefen.Core.AreaEstimator
{
    /// <summary>
    /// Precomputed illuminance grid for one luminaire mounted at Height above the origin, stored
    /// only for the part not covered by the chosen symmetry.
    /// </summary>
    public class LuminaireTemplate
    {
        //* Template creation may take some time, so it is delayed until actually needed.

        /// <summary>
        ///     I and J of the first position included in the Template. Points with indices less than these values are not
        ///     included in the Template.
        /// </summary>
        private int MinimumSymmetricalI;

        private int MinimumSymmetricalJ;

        /// <summary>
        ///     I and J of the first position with nonzero illuminance. A point must be between the Minimum and Maximum values to
        ///     have a nonzero illuminance.
        /// </summary>
        private int MinimumI;

        private int MinimumJ;

        /// <summary>
        ///     I and J of the last position with nonzero illuminance. A point must be between the Minimum and Maximum values to
        ///     have a nonzero illuminance.
        /// </summary>
        private int MaximumI;

        private int MaximumJ;

        [DataMember(Name = nameof(Luminaire))]
        private LuminaireDefinition _Luminaire;

        [DataMember(Name = nameof(Symmetry))]
        private CalculationSymmetry _Symmetry;

        [DataMember(Name = nameof(Height))]
        private double _Height;

        [DataMember(Name = nameof(MinimumIlluminance))]
        private double _MinimumIlluminance;

        [DataMember(Name = nameof(PointSpacing))]
        private Vector2 _PointSpacing;

        [DataMember(Name = nameof(PointOrigin))]
        private Vector2 _PointOrigin;

        private ImmutableArray<ImmutableArray<double>> _Template;

        public LuminaireTemplate(LuminaireDefinition luminaire, CalculationSymmetry symmetry, double height,
            double minimumIlluminance, Vector2 pointSpacing, Vector2 pointOrigin)
        {
            _Luminaire = luminaire;
            _Symmetry = symmetry;
            _Height = height;
            _MinimumIlluminance = minimumIlluminance;
            _PointSpacing = pointSpacing;
            _PointOrigin = pointOrigin;
            // Bounds are found eagerly here; the grid itself is built lazily on first access of
            // Template.
            Initialize();
        }

        private void Initialize()
        {
            ValrefenProfiler.Profiler.Toggle("LuminaireTemplate.Initialize");
            var instance = new LuminaireInstance(Luminaire, Transform3.CreateTranslation(new Vector3(0, 0, Height)));
            // The bounding box is where illuminance reaches MinimumIlluminance, so grid points
            // outside it are treated as zero.
            BoundingBox = ContourSizeFinder.Calculate(MinimumIlluminance, new[] { instance },
                15, PointSpacing.MinimumValue());

            // Determine the boundaries of non-zero values in the data set. Calculate proper array indices after symmetry
            // is considered.
            var min = BoundingBox.Minimum.ToVector2().Round(PointSpacing) / PointSpacing;
            var max = BoundingBox.Maximum.ToVector2().Round(PointSpacing) / PointSpacing;

            MinimumI = Convert.ToInt32(min.X);
            MinimumJ = Convert.ToInt32(min.Y);
            MaximumI = Convert.ToInt32(max.X);
            MaximumJ = Convert.ToInt32(max.Y);

            // Mirrored axes start the stored grid at index 0 because negative indices are read
            // back through Math.Abs; an axis without mirroring keeps its own minimum.
            switch(Symmetry)
            {
                case CalculationSymmetry.Quadrilateral:
                    MinimumSymmetricalI = 0;
                    MinimumSymmetricalJ = 0;
                    break;
                case CalculationSymmetry.BilateralX:
                    MinimumSymmetricalI = MinimumI;
                    MinimumSymmetricalJ = 0;
                    break;
                case CalculationSymmetry.BilateralY:
                    MinimumSymmetricalI = 0;
                    MinimumSymmetricalJ = MinimumJ;
                    break;
                case CalculationSymmetry.Asymmetric:
                case CalculationSymmetry.Antisymmetric:
                default:
                    MinimumSymmetricalI = MinimumI;
                    MinimumSymmetricalJ = MinimumJ;
                    break;
            }
            ValrefenProfiler.Profiler.Toggle("LuminaireTemplate.Initialize");
        }

        /// <summary>
        /// With methods copy the stored fields. Bounds and BoundingBox are recomputed for the new
        /// values, and any cached grid is dropped so it is rebuilt on next access.
        /// </summary>
        private LuminaireTemplate ShallowCopyWith(Action<LuminaireTemplate> action)
        {
            var copy = (LuminaireTemplate)MemberwiseClone();
            action(copy);
            copy._Template = default;
            copy.Initialize();
            return copy;
        }

        public LuminaireDefinition Luminaire { get { return _Luminaire; } }

        public LuminaireTemplate WithLuminaire(LuminaireDefinition value)
            => ShallowCopyWith(copy => copy._Luminaire = value);

        public CalculationSymmetry Symmetry { get { return _Symmetry; } }

        public LuminaireTemplate WithSymmetry(CalculationSymmetry value)
            => ShallowCopyWith(copy => copy._Symmetry = value);

        public double Height { get { return _Height; } }

        public LuminaireTemplate WithHeight(double value)
            => ShallowCopyWith(copy => copy._Height = value);

        public double MinimumIlluminance { get { return _MinimumIlluminance; } }

        public LuminaireTemplate WithMinimumIlluminance(double value)
            => ShallowCopyWith(copy => copy._MinimumIlluminance = value);

        public Vector2 PointSpacing { get { return _PointSpacing; } }

        public LuminaireTemplate WithPointSpacing(Vector2 value)
            => ShallowCopyWith(copy => copy._PointSpacing = value);

        public Vector2 PointOrigin { get { return _PointOrigin; } }

        public LuminaireTemplate WithPointOrigin(Vector2 value)
            => ShallowCopyWith(copy => copy._PointOrigin = value);

        public AxisAlignedBoundingBox3 BoundingBox { get; private set; }

        public ImmutableArray<ImmutableArray<double>> Template
        {
            get
            {
                // A default or empty array means not yet built, so an empty result would be
                // rebuilt on every access.
                if(!_Template.IsDefaultOrEmpty)
                    return _Template;

                return _Template = CreateTemplate();
            }
        }

        private ImmutableArray<ImmutableArray<double>> CreateTemplate()
        {
            ValrefenProfiler.Profiler.Toggle("LuminaireTemplate.CreateTemplate");
            var instance = new LuminaireInstance(Luminaire, Transform3.CreateTranslation(new Vector3(0, 0, Height)));
            var instances = new[] { instance };

            Vector3 Normal = Vector3.UnitZ;

            // Make rectangular array for convenience. Calculate as if against a horizontal plane.
            int iMinimum = MinimumSymmetricalI;
            int jMinimum = MinimumSymmetricalJ;
            int iMaximum = MaximumI;
            int jMaximum = MaximumJ;
            // Size spans from the symmetrical start to the maximum inclusive. For BilateralX with
            // indices -2 to 5 on I, iSize is 8.
            var iSize = iMaximum - iMinimum + 1;
            var jSize = jMaximum - jMinimum + 1;
            var rows = ImmutableArray.CreateBuilder<ImmutableArray<double>>(iSize);
            for(int i = 0; i < iSize; i++)
            {
                // Row i maps back to grid index i + MinimumSymmetricalI, so row 0 is the lowest
                // stored index and not necessarily the origin.
                double x = PointOrigin.X + (i + MinimumSymmetricalI) * PointSpacing.X;
                var columns = ImmutableArray.CreateBuilder<double>(jSize);
                for(int j = 0; j < jSize; j++)
                {
                    var y = PointOrigin.Y + (j + MinimumSymmetricalJ) * PointSpacing.Y;
                    // Points in the mirrored half of an antisymmetric grid are stored as zero and
                    // skip the costly lighting calculation; lookups read them from the opposite
                    // side instead.
                    var illuminance = IsAntisymmetric(i, j)
                        ? 0
                        : DirectLightingCalculation.CalculateIlluminanceBasic(instances, new Vector3(x, y, 0), Normal);
                    columns.Add(illuminance);
                }
                rows.Add(columns.ToImmutable());
            }

            var result = rows.ToImmutable();
            ValrefenProfiler.Profiler.Toggle("LuminaireTemplate.CreateTemplate");
            return result;
        }

        /// <summary>
        /// Midpoint values round away from zero, so with spacing 5 an offset of 2.5 maps to index 1
        /// and -2.5 to index -1.
        /// </summary>
        public int CalculateIndexX(double x) => Convert.ToInt32(Math.Round((x - PointOrigin.X) / PointSpacing.X, 0, MidpointRounding.AwayFromZero));

        public int CalculateIndexY(double y) => Convert.ToInt32(Math.Round((y - PointOrigin.Y) / PointSpacing.Y, 0, MidpointRounding.AwayFromZero));

        public Vector2 CalculatePosition(int x, int y) => new Vector2(PointOrigin.X + x * PointSpacing.X, PointOrigin.Y + y * PointSpacing.Y);

        /// <summary>
        /// Calculates the illuminance of a luminaire represented as this Template at the given I and J indices.
        /// Positions outside the nonzero range return zero; symmetry of the Template is applied when looking up values.
        /// </summary>
        /// <param name="x">I index of the position to calculate illuminance for.</param>
        /// <param name="y">J index of the position to calculate illuminance for.</param>
        /// <returns>Horizontal illuminance at the given position. The value is zero if the position is a dark spot.</returns>
        public double CalculateIlluminance(int x, int y)
        {
            // Indices are relative to the luminaire at the origin; anything outside the nonzero
            // bounds is dark and never touches the grid.
            if(x < MinimumI || x > MaximumI)
                return 0;

            if(y < MinimumJ || y > MaximumJ)
                return 0;

            switch(Symmetry)
            {
                case CalculationSymmetry.Quadrilateral:
                    // Both axes are folded onto the stored non-negative quarter, so index -3 reads
                    // the same value as 3.
                    return Template[Math.Abs(x)][Math.Abs(y)];
                case CalculationSymmetry.BilateralX:
                    return Template[x - MinimumSymmetricalI][Math.Abs(y)];
                case CalculationSymmetry.BilateralY:
                    return Template[Math.Abs(x)][y - MinimumSymmetricalJ];
                case CalculationSymmetry.Asymmetric:
                    return Template[x - MinimumSymmetricalI][y - MinimumSymmetricalJ];
                case CalculationSymmetry.Antisymmetric:
                    if(IsAntisymmetric(x, y))
                        return Template[MaximumI - x][MaximumJ - y];

                    return Template[x - MinimumSymmetricalI][y - MinimumSymmetricalJ];
                default:
                    return Template[x - MinimumSymmetricalI][y - MinimumSymmetricalJ];
            }
        }

        /// <summary>
        ///     Determines whether the given indices fall in the mirrored half of an antisymmetric Template.
        /// </summary>
        private bool IsAntisymmetric(int i, int j)
        {
            if(Symmetry != CalculationSymmetry.Antisymmetric)
                return false;
            var width = MaximumI - MinimumI + 1;
            var height = MaximumJ - MinimumJ + 1;
            // Points are mirrored when they lie on one side of a line through the origin whose
            // slope is set by the grid proportions. For width 8 and height 4, point (2, -1) gives
            // -8 < -8, which is false, so it is stored directly.
            return j * width < -i * height;
        }
    }
}
