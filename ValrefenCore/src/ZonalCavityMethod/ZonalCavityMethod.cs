/*
 * Sizes a rectangular luminaire layout for a room by the zonal cavity method and reports the
 * resulting illuminance, power density and spacing checks. The outer class is an immutable set of
 * inputs that changes only through With methods, each of which clones the object and clears every
 * cached result, so derived values are computed on first read and then reused. Reading FinalLayout
 * drives the chain: cavity ratios and effective reflectances feed the coefficient of utilization,
 * which for an illuminance criterion yields a starting luminaire count that RectangularLayout
 * turns into the final grid. The count, illuminance and density then follow from that grid. The
 * static helpers hold the cavity formulas and can be called on their own. The nested
 * PhotometricData copies the figures the calculation needs from a source's photometry, and
 * PhotometricDataLegacy does the same with extra lamp and proration fields whose ratios scale its
 * lumen values.
 */
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Photometry;

namespace Valrefen.Core.ZonalCavityMethod;

/// <summary>
/// Inputs live in private fields marked as data members, so serialization reads and writes them
/// directly. The nullable caches and the hash cache carry no data member attribute, so a
/// deserialized instance starts with them empty and recomputes on demand.
/// </summary>
[DataContract(Namespace = "")]
[ImmutableObject(true)]
public class ZonalCavityMethod : IEquatable<ZonalCavityMethod>
{
    /// <summary>
    /// Source supplies the luminous shape size, proration factor, light loss factors, input watts
    /// and lamp lumens that the calculations read.
    /// </summary>
    [DataMember(Name = "Source")]
    private SourceDefinition _Source;

    /// <summary>
    /// The field type is the nested PhotometricData snapshot declared below, not the type from the
    /// Photometry namespace.
    /// </summary>
    [DataMember(Name = "Photometry")]
    private PhotometricData _Photometry;

    /// <summary>
    /// X and Y are the plan dimensions and Z the room height: Area uses X times Y, and every cavity
    /// height is measured against Z.
    /// </summary>
    [DataMember(Name = "RoomSize")]
    private Vector3 _RoomSize;

    /// <summary>
    /// Height of the workplane above the floor; it is the floor cavity height and is also
    /// subtracted from RoomSize.Z for the room cavity.
    /// </summary>
    [DataMember(Name = "WorkplaneHeight")]
    private double _WorkplaneHeight;

    /// <summary>
    /// Distance from the ceiling down to the luminaires; it is the ceiling cavity height and also
    /// comes off the room cavity and the mounting height.
    /// </summary>
    [DataMember(Name = "LuminaireSuspensionLength")]
    private double _LuminaireSuspensionLength;

    /// <summary>
    /// Reflectances enter the formulas through terms such as 1 minus the reflectance, so they are
    /// expected as fractions; Validate rescales values strictly between 0 and 0.01.
    /// </summary>
    [DataMember(Name = "ReflectanceCeiling")]
    private double _ReflectanceCeiling;

    [DataMember(Name = "ReflectanceWalls")]
    private double _ReflectanceWalls;

    [DataMember(Name = "ReflectanceFloor")]
    private double _ReflectanceFloor;

    /// <summary>
    /// Among the calculations only Calculate reads the grid and continuity settings, passing them
    /// straight to RectangularLayout.
    /// </summary>
    [DataMember(Name = "GridSize")]
    private Vector2 _GridSize;

    [DataMember(Name = "ApplyGrid")]
    private bool _ApplyGrid;

    [DataMember(Name = "CenterGrid")]
    private bool _CenterGrid;

    [DataMember(Name = "ContinuousX")]
    private bool _ContinuousX;

    [DataMember(Name = "ContinuousY")]
    private bool _ContinuousY;

    /// <summary>
    /// Only a value almost equal to 90 changes the result, by swapping the luminous shape's X and Y
    /// in Calculate.
    /// </summary>
    [DataMember(Name = "LayoutRotation")]
    private double _LayoutRotation;

    /// <summary>
    /// Supplies the metric, target value, units and layout mode read by InitialLuminaireCount and
    /// Calculate.
    /// </summary>
    [DataMember(Name = "Criterion")]
    private Criterion _Criterion;

    [DataMember(Name = "InitialLayout")]
    private RectangularLayoutInfo _InitialLayout;

    /// <summary>
    /// Lazy caches: each calculated property fills its field with ??= on first read, and
    /// ShallowCopyWith clears them all so a copy never reports results of the old inputs.
    /// </summary>
    private RectangularLayoutInfo? _FinalLayout;
    private double? _LuminaireCount;
    private double? _AverageWorkplaneIlluminance;
    private double? _LightingPowerDensity;
    private double? _Area;
    private double? _RoomCavityRatio;
    private double? _CeilingCavityRatio;
    private double? _FloorCavityRatio;
    private double? _EffectiveCavityReflectanceCeiling;
    private double? _EffectiveCavityReflectanceFloor;
    private double? _CoefficientOfUtilization;

    private ZonalCavityMethod() { }

    /// <summary>
    /// Stores the inputs as given, without checks; call Validate to normalize heights and
    /// reflectances. The calculated values stay empty until first read.
    /// </summary>
    public ZonalCavityMethod(
        SourceDefinition? source,
        PhotometricData? photometry,
        Vector3 roomSize,
        double workplaneHeight,
        double luminaireSuspensionLength,
        double reflectanceCeiling,
        double reflectanceWalls,
        double reflectanceFloor,
        Vector2 gridSize,
        bool applyGrid,
        bool centerGrid,
        bool continuousX,
        bool continuousY,
        double layoutRotation,
        Criterion? criterion,
        RectangularLayoutInfo? initialLayout)
    {
        _Source = source;
        _Photometry = photometry;
        _RoomSize = roomSize;
        _WorkplaneHeight = workplaneHeight;
        _LuminaireSuspensionLength = luminaireSuspensionLength;
        _ReflectanceCeiling = reflectanceCeiling;
        _ReflectanceWalls = reflectanceWalls;
        _ReflectanceFloor = reflectanceFloor;
        _GridSize = gridSize;
        _ApplyGrid = applyGrid;
        _CenterGrid = centerGrid;
        _ContinuousX = continuousX;
        _ContinuousY = continuousY;
        _LayoutRotation = layoutRotation;
        _Criterion = criterion;
        _InitialLayout = initialLayout;
    }

    /// <summary>
    /// Clones the object, lets action set the changed input on the clone, then clears every cache.
    /// The clearing runs after action, so a cache cannot survive into the new copy. Reference
    /// fields such as Source, Photometry, Criterion and InitialLayout are shared with the original.
    /// </summary>
    private ZonalCavityMethod ShallowCopyWith(Action<ZonalCavityMethod> action)
    {
        // MemberwiseClone also copies _hashCodeCache, which is reset below. A copy with
        // changed inputs therefore computes its own hash.
        var copy = (ZonalCavityMethod)MemberwiseClone();
        action(copy);
        copy._FinalLayout = default;
        copy._LuminaireCount = default;
        copy._AverageWorkplaneIlluminance = default;
        copy._LightingPowerDensity = default;
        copy._Area = default;
        copy._RoomCavityRatio = default;
        copy._CeilingCavityRatio = default;
        copy._FloorCavityRatio = default;
        copy._EffectiveCavityReflectanceCeiling = default;
        copy._EffectiveCavityReflectanceFloor = default;
        copy._CoefficientOfUtilization = default;
        copy._hashCodeCache = default;
        return copy;
    }

    /// <summary>
    /// Returns a corrected copy, or this same instance when no rule applies; each With call along
    /// the way creates a fresh copy with empty caches.
    /// </summary>
    public ZonalCavityMethod Validate()
    {
        var value = this;
        // When workplane and suspension together exceed the room height, the room cavity would
        // have negative height, so both are reset to 0. Example: height 3, workplane 0.85 and
        // suspension 2.5 sum to 3.35 > 3, so both become 0 and the room cavity spans the full 3.
        value = value.WorkplaneHeight + value.LuminaireSuspensionLength > value.RoomSize.Z ? value.WithWorkplaneHeight(0).WithLuminaireSuspensionLength(0) : value;
        // A reflectance strictly between 0 and 0.01 is multiplied by 100, so 0.008 becomes 0.8.
        // Zero and values from 0.01 up stay as they are, and the same rule follows for walls and
        // floor.
        value = value.ReflectanceCeiling is > 0 and < 0.01 ? value.WithReflectanceCeiling(value.ReflectanceCeiling * 100) : value;
        value = value.ReflectanceWalls is > 0 and < 0.01 ? value.WithReflectanceWalls(value.ReflectanceWalls * 100) : value;
        value = value.ReflectanceFloor is > 0 and < 0.01 ? value.WithReflectanceFloor(value.ReflectanceFloor * 100) : value;
        return value;
    }

    /// <summary>
    /// Each property reads its field; its With partner returns a modified copy through
    /// ShallowCopyWith and leaves this instance unchanged.
    /// </summary>
    public SourceDefinition? Source => _Source;
    public ZonalCavityMethod WithSource(SourceDefinition? value) => ShallowCopyWith(copy => copy._Source = value);

    public PhotometricData? Photometry => _Photometry;
    public ZonalCavityMethod WithPhotometry(PhotometricData? value) => ShallowCopyWith(copy => copy._Photometry = value);

    public Vector3 RoomSize => _RoomSize;
    public ZonalCavityMethod WithRoomSize(Vector3 value) => ShallowCopyWith(copy => copy._RoomSize = value);

    public double WorkplaneHeight => _WorkplaneHeight;
    public ZonalCavityMethod WithWorkplaneHeight(double value) => ShallowCopyWith(copy => copy._WorkplaneHeight = value);

    public double LuminaireSuspensionLength => _LuminaireSuspensionLength;
    public ZonalCavityMethod WithLuminaireSuspensionLength(double value) => ShallowCopyWith(copy => copy._LuminaireSuspensionLength = value);

    public double ReflectanceCeiling => _ReflectanceCeiling;
    public ZonalCavityMethod WithReflectanceCeiling(double value) => ShallowCopyWith(copy => copy._ReflectanceCeiling = value);

    public double ReflectanceWalls => _ReflectanceWalls;
    public ZonalCavityMethod WithReflectanceWalls(double value) => ShallowCopyWith(copy => copy._ReflectanceWalls = value);

    public double ReflectanceFloor => _ReflectanceFloor;
    public ZonalCavityMethod WithReflectanceFloor(double value) => ShallowCopyWith(copy => copy._ReflectanceFloor = value);

    public Vector2 GridSize => _GridSize;
    public ZonalCavityMethod WithGridSize(Vector2 value) => ShallowCopyWith(copy => copy._GridSize = value);

    public bool ApplyGrid => _ApplyGrid;
    public ZonalCavityMethod WithApplyGrid(bool value) => ShallowCopyWith(copy => copy._ApplyGrid = value);

    public bool CenterGrid => _CenterGrid;
    public ZonalCavityMethod WithCenterGrid(bool value) => ShallowCopyWith(copy => copy._CenterGrid = value);

    public bool ContinuousX => _ContinuousX;
    public ZonalCavityMethod WithContinuousX(bool value) => ShallowCopyWith(copy => copy._ContinuousX = value);

    public bool ContinuousY => _ContinuousY;
    public ZonalCavityMethod WithContinuousY(bool value) => ShallowCopyWith(copy => copy._ContinuousY = value);

    public double LayoutRotation => _LayoutRotation;
    public ZonalCavityMethod WithLayoutRotation(double value) => ShallowCopyWith(copy => copy._LayoutRotation = value);

    public Criterion? Criterion => _Criterion;
    public ZonalCavityMethod WithCriterion(Criterion? value) => ShallowCopyWith(copy => copy._Criterion = value);

    public RectangularLayoutInfo? InitialLayout => _InitialLayout;
    public ZonalCavityMethod WithInitialLayout(RectangularLayoutInfo? value) => ShallowCopyWith(copy => copy._InitialLayout = value);

    //- Calculated -//
    [DataMember(Name = "FinalLayout")]
    public RectangularLayoutInfo FinalLayout => _FinalLayout ??= Calculate();

    /// <summary>
    /// Runs the layout once per instance: the starting count comes from InitialLuminaireCount and
    /// the luminous shape size is taken from the source as absolute X and Y values.
    /// RectangularLayout then fits them into the room plan under the grid, continuity and criterion
    /// mode settings.
    /// </summary>
    private RectangularLayoutInfo Calculate()
    {
        var luminaireCount = InitialLuminaireCount();
        var luminousShapeSize = Source.LuminousShapeSize.ToVector2().AbsoluteValue();
        // At a rotation almost equal to 90 the shape's X and Y are swapped, so its length runs
        // along the other room axis; any other angle, 45 included, keeps the unrotated size.
        luminousShapeSize = NumericExtensions.AlmostEquals(LayoutRotation, 90) ? new Vector2(luminousShapeSize.Y, luminousShapeSize.X) : luminousShapeSize;
        var layout = new RectangularLayout(RoomSize.ToVector2(), luminousShapeSize, ApplyGrid, CenterGrid, GridSize, default, default, ContinuousX, ContinuousY, luminaireCount, Criterion.Mode, InitialLayout);
        return layout.Final;
    }

    /// <summary>
    /// Converts the criterion target into the metric's value units and solves for the luminaire
    /// count that would meet it. The result can be fractional and is not cached, but Calculate
    /// reads it only once per instance through FinalLayout.
    /// </summary>
    public double InitialLuminaireCount()
    {
        var targetValueConverted = ValrefenUnitConversion.ConvertUnits(Criterion.TargetValue, Criterion.Units, Criterion.Metric.ValueUnits());
        switch (Criterion.Metric)
        {
            //-- Simple --//
            case Metric.Illuminance:
            {
                // Inverts the average illuminance formula: count = target * area / (luminaire
                // lumens * proration * light loss * CU). Example: target 500, area 80, 4000
                // lumens, proration 1, loss factor 0.8 and CU 0.6 give 40000 / 1920 ≈ 20.8.
                // Reading CoefficientOfUtilization here triggers the cavity ratio and reflectance
                // calculations.
                return Photometry is null ? 0 : targetValueConverted * Area / (Photometry.LuminaireLumens * Source.TotalProrationFactor * Source.LightLossFactors.TotalLightLossFactor!.Value * CoefficientOfUtilization);
            }
            case Metric.LightingPowerDensity:
            {
                // Count = target density * area / input watts per luminaire, e.g. 8 * 80 / 40 =
                // 16. A null Photometry gives 0 here too, although only Source is read.
                return Photometry is null ? 0 : targetValueConverted * Area / Source.InputWatts;
            }

            case Metric.Quantity:
            {
                // A luminaire count target is passed on as it is; RectangularLayout reads it
                // together with Criterion.Mode.
                return targetValueConverted;
            }
            //-- Unsupported --//
            default:
            {
                // Any other metric yields a starting count of 0, which is still handed to
                // RectangularLayout.
                return 0;
            }
        }
    }

    /// <summary>
    /// Product of the final grid counts along X and Y, e.g. 5 by 4 gives 20; reading it computes
    /// FinalLayout if needed.
    /// </summary>
    [DataMember(Name = "LuminaireCount")]
    public double LuminaireCount => _LuminaireCount ??= FinalLayout.Count.X * FinalLayout.Count.Y;

    /// <summary>
    /// Forward form of the count formula, using the actual grid count. Example: 20 luminaires, 4000
    /// lumens, proration 1, loss 0.8, CU 0.6 and area 80 give 38400 / 80 = 480. Returns 0 when
    /// Source or Photometry is null.
    /// </summary>
    [DataMember(Name = "AverageWorkplaneIlluminance")]
    public double AverageWorkplaneIlluminance => _AverageWorkplaneIlluminance ??= Source is null || Photometry is null
        ? 0
        : LuminaireCount * Photometry.LuminaireLumens * Source.TotalProrationFactor * Source.LightLossFactors.TotalLightLossFactor!.Value * CoefficientOfUtilization / Area;

    /// <summary>
    /// Installed watts over area, e.g. 20 * 40 / 80 = 10; the result is 0 when Source is null.
    /// </summary>
    [DataMember(Name = "LightingPowerDensity")]
    public double LightingPowerDensity => _LightingPowerDensity ??= Source is null
        ? 0
        : LuminaireCount * Source.InputWatts / Area;

    /// <summary>
    /// Floor area from the plan dimensions; it is the divisor of every per-area result.
    /// </summary>
    [DataMember(Name = "Area")]
    public double Area => _Area ??= RoomSize.X * RoomSize.Y;

    /// <summary>
    /// The room cavity spans from the workplane up to the luminaires. Example: room 10 by 8 by 3,
    /// workplane 0.75 and suspension 0 give height 2.25 and ratio 5 * 2.25 * 18 / 80 ≈ 2.53.
    /// </summary>
    [DataMember(Name = "RoomCavityRatio")]
    public double RoomCavityRatio => _RoomCavityRatio ??= CalculateCavityRatio(RoomSize.X, RoomSize.Y, RoomSize.Z - WorkplaneHeight - LuminaireSuspensionLength);

    /// <summary>
    /// With zero suspension this ratio is 0 and the ceiling cavity has no height.
    /// </summary>
    [DataMember(Name = "CeilingCavityRatio")]
    public double CeilingCavityRatio => _CeilingCavityRatio ??= CalculateCavityRatio(RoomSize.X, RoomSize.Y, LuminaireSuspensionLength);

    [DataMember(Name = "FloorCavityRatio")]
    public double FloorCavityRatio => _FloorCavityRatio ??= CalculateCavityRatio(RoomSize.X, RoomSize.Y, WorkplaneHeight);

    /// <summary>
    /// When the cavity height is 0 or less, CalculateEffectiveCavityReflectance returns the base
    /// reflectance, so a zero suspension leaves this equal to ReflectanceCeiling.
    /// </summary>
    [DataMember(Name = "EffectiveCavityReflectanceCeiling")]
    public double EffectiveCavityReflectanceCeiling => _EffectiveCavityReflectanceCeiling ??= CalculateEffectiveCavityReflectance(RoomSize.X, RoomSize.Y, LuminaireSuspensionLength, ReflectanceCeiling, ReflectanceWalls);

    /// <summary>
    /// The floor cavity height is the workplane height, so a workplane at 0 gives ReflectanceFloor
    /// as it is.
    /// </summary>
    [DataMember(Name = "EffectiveCavityReflectanceFloor")]
    public double EffectiveCavityReflectanceFloor => _EffectiveCavityReflectanceFloor ??= CalculateEffectiveCavityReflectance(RoomSize.X, RoomSize.Y, WorkplaneHeight, ReflectanceFloor, ReflectanceWalls);

    /// <summary>
    /// Passes true for normalization, so the total lumens come from luminaire lumens; it uses the
    /// actual wall reflectance alongside the two effective cavity reflectances.
    /// </summary>
    [DataMember(Name = "CoefficientOfUtilization")]
    public double CoefficientOfUtilization => _CoefficientOfUtilization ??= CalculateCoefficientOfUtilization(Source, Photometry, true, RoomCavityRatio, EffectiveCavityReflectanceCeiling, EffectiveCavityReflectanceFloor, ReflectanceWalls);

    /// <summary>
    /// Computed on each read, not cached. It is true when the spacing between luminaires along X,
    /// or half the length left over at the ends, exceeds the photometric spacing criterion times
    /// the mounting height above the workplane.
    /// </summary>
    [DataMember(Name = "SpacingCriterionExceededX")]
    public bool SpacingCriterionExceededX
    {
        get
        {
            // A criterion of 0 or less disables the check, so the layout is not even read.
            if (Photometry!.SpacingCriterionX <= 0)
                return false;
            // Mounting height above the workplane is the room height less suspension less
            // workplane height, e.g. 3 - 0 - 0.75 = 2.25.
            var mountingHeight = (RoomSize.Z - LuminaireSuspensionLength) - WorkplaneHeight;
            var maxSpacingX = Photometry.SpacingCriterionX * mountingHeight;
            if (FinalLayout.Spacing.X > maxSpacingX)
                return true;
            // Edge gap: the length not covered by Count - 1 spacings, split over both ends.
            // Example: room 10, spacing 3 and count 3 leave 10 - 6 = 4, so 2 per end; with
            // criterion 1.4 and mounting height 2.25 the limit is 3.15, so neither test trips.
            if ((RoomSize.X - FinalLayout.Spacing.X * (FinalLayout.Count.X - 1)) / 2 > maxSpacingX)
                return true;
            return false;
        }
    }

    [DataMember(Name = "SpacingCriterionExceededY")]
    public bool SpacingCriterionExceededY
    {
        get
        {
            // Same tests as the X check, applied to RoomSize.Y and the layout's Y spacing and
            // count.
            if (Photometry!.SpacingCriterionY <= 0)
                return false;
            var mountingHeight = (RoomSize.Z - LuminaireSuspensionLength) - WorkplaneHeight;
            var maxSpacingY = Photometry.SpacingCriterionY * mountingHeight;
            if (FinalLayout.Spacing.Y > maxSpacingY)
                return true;
            if ((RoomSize.Y - FinalLayout.Spacing.Y * (FinalLayout.Count.Y - 1)) / 2 > maxSpacingY)
                return true;
            return false;
        }
    }

    /// <summary>
    /// Scales the photometric lumen values by the source's total proration factor and passes them
    /// to the numeric overload; a null data returns 0 before source is read.
    /// </summary>
    public static double CalculateCoefficientOfUtilization(
        SourceDefinition? source,
        PhotometricData? data,
        bool normalizeRelativeAndAbsolutePhotometry,
        double roomCavityRatio,
        double effectiveCavityReflectanceCeiling,
        double effectiveCavityReflectanceFloor,
        double wallReflectance)
    {
        if (data == null)
            return 0;
        // Luminaire lumens form the total whenever normalization is requested or the source's lamp
        // lumens are negative; otherwise lamp lumens are used. The single | evaluates both
        // operands, so source.LampLumens is read either way.
        var totalLumens = (source.LampLumens < 0 | normalizeRelativeAndAbsolutePhotometry) ? (data.LuminaireLumens * source.TotalProrationFactor) : (data.LampLumens * source.TotalProrationFactor);
        var downLuminaireLumens = data.LuminaireLumensDownward * source.TotalProrationFactor;
        var upLuminaireLumens = data.LuminaireLumensUpward * source.TotalProrationFactor;
        // Zonal values keep their order, since the numeric overload combines them with its
        // coefficient tables by position.
        var downZonalLumens = data.ZonalLumens.Select(q => q * source.TotalProrationFactor).ToImmutableArray();

        return CalculateCoefficientOfUtilization(totalLumens, downLuminaireLumens, upLuminaireLumens, downZonalLumens, roomCavityRatio, effectiveCavityReflectanceCeiling, effectiveCavityReflectanceFloor, wallReflectance);
    }

    /// <summary>
    /// Evaluates the coefficient of utilization from the downward and upward lumen fractions, a
    /// fraction f derived from the zonal lumens, the room cavity ratio and the three reflectances.
    /// </summary>
    public static double CalculateCoefficientOfUtilization(
        double totalLumens,
        double downLuminaireLumens,
        double upLuminaireLumens,
        IEnumerable<double> downZonalLumens,
        double roomCavityRatio,
        double effectiveCavityReflectanceCeiling,
        double effectiveCavityReflectanceFloor,
        double wallReflectance)
    {
        double rcr = roomCavityRatio;
        double rho_cc = effectiveCavityReflectanceCeiling;
        double rho_fc = effectiveCavityReflectanceFloor;
        double rho_w = wallReflectance;
        // d and u are the downward and upward fractions of totalLumens, e.g. 3200 down and 800 up
        // out of 4000 give 0.8 and 0.2.
        var d = downLuminaireLumens / totalLumens;
        var u = upLuminaireLumens / totalLumens;
        // Coefficient tables for the zonal sum, passed to ZipValrefen after the zonal lumens, so
        // in the lambda a comes from zm and b from e. Both tables lead with 0, which makes the
        // first term's factor exp(0) = 1.
        var zm = new[]
        {
            0.0,
            0.041,
            0.070,
            0.100,
            0.136,
            0.190,
            0.315,
            0.640,
            2.1
        };
        var e = new[]
        {
            0.0,
            0.98,
            1.05,
            1.12,
            1.16,
            1.25,
            1.25,
            1.25,
            0.80
        };
        // f is the weighted zonal sum divided by the downward lumens: each zonal value z is scaled
        // by exp(-a * rcr^b), which is 1 at rcr 0 and shrinks as rcr grows for any positive a.
        // With d at 0 or below, f is 0 and the division by downLuminaireLumens is skipped.
        var f = d <= 0 ? 0 : downZonalLumens.ZipValrefen(zm, e, (z, a, b) => z * Math.Exp(-a * Math.Pow(rcr, b))).Sum() / downLuminaireLumens;

        // At rcr 0 the general form would divide by rcr in its first term, so a closed form is
        // used instead. Example: d 0.8, u 0.2, ceiling 0.7 and floor 0.2 give (0.8 + 0.14) / (1 -
        // 0.14) ≈ 1.093. Only an exact 0 takes this path.
        if (rcr == 0)
            return (d + rho_cc * u) / (1 - (rho_cc * rho_fc));

        // ms is the form factor for the room cavity ratio. k combines it with the wall
        // reflectance, l with the ceiling cavity and m with the floor cavity, and n is their sum,
        // used as the common denominator below.
        double ms = CalculateRectangularCavityFormFactor(rcr);
        double k = (1 - rho_w) * (1 - ms * ms) * rcr / (2.5 * rho_w * (1 - ms * ms) + rcr * ms * (1 - rho_w));
        double l = (1 - rho_cc) * (1 + ms) / (1 + rho_cc * ms);
        double m = (1 - rho_fc) * (1 + ms) / (1 + rho_fc * ms);
        double n = k + l + m;
        // Three terms are summed: downward light scaled by (1 - f) through the wall factor k,
        // upward light through the ceiling factor l, and downward light scaled by f, reduced by
        // the floor's share of the k and l exchange.
        return 2.5 * rho_w * k * m * (1 - f) * d / (rcr * (1 - rho_w) * (1 - rho_fc) * n)
               + rho_cc * l * m * u / ((1 - rho_cc) * (1 - rho_fc) * n)
               + (1 - rho_fc * m * (k + l) / ((1 - rho_fc) * n)) * (f * d / (1 - rho_fc));
    }

    /// <summary>
    /// Reduces a cavity with base reflectance p and wall reflectance w to a single effective
    /// reflectance, using the cavity's form factor and bl. Heights of 0 or below return the base
    /// reflectance unchanged, which also keeps height out of the divisor of bl.
    /// </summary>
    public static double CalculateEffectiveCavityReflectance(double length, double width, double height, double baseReflectance, double wallReflectance)
    {
        if (height <= 0)
            return baseReflectance;
        var p = baseReflectance;
        var w = wallReflectance;
        var rectangularCavityFormFactor = CalculateRectangularCavityFormFactor(CalculateCavityRatio(length, width, height));
        // bl equals 2.5 divided by the cavity ratio, since the ratio is 5h(L+W)/(LW); e.g. 10 by 8
        // with height 2.5 gives ratio 2.8125 and bl = 80 / 90 ≈ 0.889.
        var bl = length * width / (2 * height * (length + width));
        return (
            p * w * rectangularCavityFormFactor * (2 * bl * (1 - rectangularCavityFormFactor) - rectangularCavityFormFactor)
            + p * (rectangularCavityFormFactor * rectangularCavityFormFactor)
            + w * bl * (1 - rectangularCavityFormFactor) * (1 - rectangularCavityFormFactor)
        ) / (
            1
            - p * w * bl * (1 - rectangularCavityFormFactor) * (1 - rectangularCavityFormFactor)
            - w * (1 - 2 * bl * (1 - rectangularCavityFormFactor))
        );
    }

    /// <summary>
    /// A constant plus two decaying exponentials in the cavity ratio: at ratio 0 it gives 0.026 +
    /// 0.503 + 0.470 = 0.999, and it falls toward 0.026 as the ratio grows.
    /// </summary>
    public static double CalculateRectangularCavityFormFactor(double cavityRatio)
    {
        return 0.026 + 0.503 * Math.Exp(-0.27 * cavityRatio) + 0.470 * Math.Exp(-0.119 * cavityRatio);
    }

    /// <summary>
    /// Cavity ratio 5h(L+W)/(LW); e.g. 10 by 8 with height 2.5 gives 5 * 2.5 * 18 / 80 = 2.8125,
    /// and height 0 gives 0.
    /// </summary>
    public static double CalculateCavityRatio(double length, double width, double height)
    {
        return 5 * height * (length + width) / (length * width);
    }

    /// <summary>
    /// Requires the exact same runtime type, so an instance of a derived type never equals a base
    /// instance; it then compares inputs through the typed overload.
    /// </summary>
    public override bool Equals(object? other)
    {
        if (ReferenceEquals(this, other))
            return true;
        if (other is null)
            return false;
        if (GetType() != other.GetType())
            return false;
        return Equals((ZonalCavityMethod)other);
    }

    /// <summary>
    /// Compares only the input fields, one by one with MemberwiseSingleObjectComparer, and stops at
    /// the first difference. Calculated caches are not compared, so an instance with computed
    /// results equals a fresh one with the same inputs.
    /// </summary>
    public bool Equals(ZonalCavityMethod? other)
    {
        if (other is null)
            return false;
        var hashSet = new MemberwiseSingleObjectComparer();
        if (!hashSet.Equals(_Source, other._Source))
            return false;
        if (!hashSet.Equals(_Photometry, other._Photometry))
            return false;
        if (!hashSet.Equals(_RoomSize, other._RoomSize))
            return false;
        if (!hashSet.Equals(_WorkplaneHeight, other._WorkplaneHeight))
            return false;
        if (!hashSet.Equals(_LuminaireSuspensionLength, other._LuminaireSuspensionLength))
            return false;
        if (!hashSet.Equals(_ReflectanceCeiling, other._ReflectanceCeiling))
            return false;
        if (!hashSet.Equals(_ReflectanceWalls, other._ReflectanceWalls))
            return false;
        if (!hashSet.Equals(_ReflectanceFloor, other._ReflectanceFloor))
            return false;
        if (!hashSet.Equals(_GridSize, other._GridSize))
            return false;
        if (!hashSet.Equals(_ApplyGrid, other._ApplyGrid))
            return false;
        if (!hashSet.Equals(_CenterGrid, other._CenterGrid))
            return false;
        if (!hashSet.Equals(_ContinuousX, other._ContinuousX))
            return false;
        if (!hashSet.Equals(_ContinuousY, other._ContinuousY))
            return false;
        if (!hashSet.Equals(_LayoutRotation, other._LayoutRotation))
            return false;
        if (!hashSet.Equals(_Criterion, other._Criterion))
            return false;
        if (!hashSet.Equals(_InitialLayout, other._InitialLayout))
            return false;
        return true;
    }

    /// <summary>
    /// Filled on the first GetHashCode call and reused afterwards; inputs change only by creating
    /// copies, so the cached value stays valid for this instance.
    /// </summary>
    private int? _hashCodeCache;

    public override int GetHashCode()
    {
        if (_hashCodeCache != null)
            return _hashCodeCache.Value;
        // Combines only some of the inputs that Equals compares, so instances that differ only in
        // suspension, grid, layout or rotation settings share a hash and are told apart by Equals.
        _hashCodeCache = HashCodeCreator.Create(
            _Source?.GetHashCode() ?? 0,
            _Photometry?.GetHashCode() ?? 0,
            _RoomSize.GetHashCode(),
            _WorkplaneHeight.GetHashCode(),
            _ReflectanceCeiling.GetHashCode(),
            _ReflectanceWalls.GetHashCode(),
            _ReflectanceFloor.GetHashCode(),
            _Criterion?.GetHashCode() ?? 0
        );
        return _hashCodeCache.Value;
    }

    /// <summary>
    /// Snapshot of the photometric figures the cavity calculation reads, taken from a source's
    /// modified photometry; every field is readonly and set once in the constructor.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class PhotometricData : IEquatable<PhotometricData>
    {
        [DataMember(Name = "Description")]
        private readonly string _Description;

        [DataMember(Name = "LuminousShapeType")]
        private readonly LuminousShape _LuminousShapeType;

        [DataMember(Name = "LampLumens")]
        private readonly double _LampLumens;

        [DataMember(Name = "LuminaireLumens")]
        private readonly double _LuminaireLumens;

        [DataMember(Name = "LuminaireLumensDownward")]
        private readonly double _LuminaireLumensDownward;

        [DataMember(Name = "LuminaireLumensUpward")]
        private readonly double _LuminaireLumensUpward;

        [DataMember(Name = "ZonalLumens")]
        private readonly ImmutableArray<double> _ZonalLumens;

        [DataMember(Name = "SpacingCriterionX")]
        private readonly double _SpacingCriterionX;

        [DataMember(Name = "SpacingCriterionY")]
        private readonly double _SpacingCriterionY;

        /// <summary>
        /// The constructors chain: no argument passes a null source, and a source passes its
        /// ModifiedPhotometry, so a missing source or photometry reaches the last constructor as
        /// null.
        /// </summary>
        public PhotometricData() : this(default(SourceDefinition)) { }

        public PhotometricData(SourceDefinition? source) : this(source?.ModifiedPhotometry) { }

        /// <summary>
        /// With null data every number is 0 and both the description and the zonal list are empty.
        /// Otherwise the zonal list keeps only cones whose Maximum.VerticalAngle is at most 90, in
        /// their original order.
        /// </summary>
        public PhotometricData(Photometry.PhotometricData? data)
        {
            // DescriptionCustom receives a fixed set of tag strings; a null result, like null
            // data, falls back to an empty string.
            _Description = data?.DescriptionCustom(new[] { "[LUMCAT]", "[LUMINAIRE]", "[LAMP]" }) ?? string.Empty;
            _LuminousShapeType = data?.LuminousShapeType ?? default;
            _LampLumens = data?.LampLumens ?? 0;
            _LuminaireLumens = data?.LuminaireLumens ?? 0;
            _LuminaireLumensDownward = data?.ZonalLumensDownward.Lumens ?? 0;
            _LuminaireLumensUpward = data?.ZonalLumensUpward.Lumens ?? 0;
            _ZonalLumens = data is null ? ImmutableArray.Create<double>() : data.ZonalLumensCones.EmptyIfNullValrefen().Where(x => x.Maximum.VerticalAngle <= 90).Select(x => x.Lumens).ToImmutableArray();
            _SpacingCriterionX = data?.SpacingCriterionX ?? 0;
            _SpacingCriterionY = data?.SpacingCriterionY ?? 0;
        }

        public string Description => _Description;

        public LuminousShape LuminousShapeType => _LuminousShapeType;

        public double LampLumens => _LampLumens;

        public double LuminaireLumens => _LuminaireLumens;

        public double LuminaireLumensDownward => _LuminaireLumensDownward;

        public double LuminaireLumensUpward => _LuminaireLumensUpward;

        public ImmutableArray<double> ZonalLumens => _ZonalLumens;

        public double SpacingCriterionX => _SpacingCriterionX;

        public double SpacingCriterionY => _SpacingCriterionY;

        public override bool Equals(object? other)
        {
            if (ReferenceEquals(this, other))
                return true;
            if (other is null)
                return false;
            if (GetType() != other.GetType())
                return false;
            return Equals((PhotometricData)other);
        }

        /// <summary>
        /// Compares all nine fields; the zonal array goes through the same comparer as the scalars.
        /// </summary>
        public bool Equals(PhotometricData? other)
        {
            if (other is null)
                return false;
            var hashSet = new MemberwiseSingleObjectComparer();
            if (!hashSet.Equals(_Description, other._Description))
                return false;
            if (!hashSet.Equals(_LuminousShapeType, other._LuminousShapeType))
                return false;
            if (!hashSet.Equals(_LampLumens, other._LampLumens))
                return false;
            if (!hashSet.Equals(_LuminaireLumens, other._LuminaireLumens))
                return false;
            if (!hashSet.Equals(_LuminaireLumensDownward, other._LuminaireLumensDownward))
                return false;
            if (!hashSet.Equals(_LuminaireLumensUpward, other._LuminaireLumensUpward))
                return false;
            if (!hashSet.Equals(_ZonalLumens, other._ZonalLumens))
                return false;
            if (!hashSet.Equals(_SpacingCriterionX, other._SpacingCriterionX))
                return false;
            if (!hashSet.Equals(_SpacingCriterionY, other._SpacingCriterionY))
                return false;
            return true;
        }

        private int? _hashCodeCache;

        public override int GetHashCode()
        {
            if (_hashCodeCache != null)
                return _hashCodeCache.Value;
            // Hashes six of the nine fields, leaving out the downward and upward lumens and the
            // zonal array, which Equals still checks.
            _hashCodeCache = HashCodeCreator.Create(
                _Description?.GetHashCode() ?? 0,
                _LuminousShapeType.GetHashCode(),
                _LampLumens.GetHashCode(),
                _LuminaireLumens.GetHashCode(),
                _SpacingCriterionX.GetHashCode(),
                _SpacingCriterionY.GetHashCode()
            );
            return _hashCodeCache.Value;
        }
    }

    /// <summary>
    /// Wider snapshot that also keeps input watts, lamp data and ballast factor with a modified
    /// copy of each, plus a proration factor; its derived properties scale lumen values by ratios
    /// of modified to original lamp figures.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class PhotometricDataLegacy : IEquatable<PhotometricDataLegacy>
    {
        [DataMember(Name = "Description")]
        private readonly string _Description;

        [DataMember(Name = "LuminousShapeSize")]
        private readonly Vector3 _LuminousShapeSize;

        [DataMember(Name = "LuminousShapeType")]
        private readonly LuminousShape _LuminousShapeType;

        [DataMember(Name = "LuminousShapeRotation")]
        private readonly double _LuminousShapeRotation;

        [DataMember(Name = "InputWatts")]
        private readonly double _InputWatts;

        [DataMember(Name = "LampCount")]
        private readonly double _LampCount;

        [DataMember(Name = "LampLumens")]
        private readonly double _LampLumens;

        [DataMember(Name = "TotalLampLumens")]
        private readonly double _TotalLampLumens;

        [DataMember(Name = "LuminaireLumens")]
        private readonly double _LuminaireLumens;

        [DataMember(Name = "LuminaireLumensDownward")]
        private readonly double _LuminaireLumensDownward;

        [DataMember(Name = "LuminaireLumensUpward")]
        private readonly double _LuminaireLumensUpward;

        [DataMember(Name = "ZonalLumens")]
        private readonly ImmutableArray<double> _ZonalLumens;

        [DataMember(Name = "SpacingCriterionX")]
        private readonly double _SpacingCriterionX;

        [DataMember(Name = "SpacingCriterionY")]
        private readonly double _SpacingCriterionY;

        [DataMember(Name = "BallastFactor")]
        private readonly double _BallastFactor;

        [DataMember(Name = "ModifiedInputWatts")]
        private readonly double _ModifiedInputWatts;

        [DataMember(Name = "ModifiedLampCount")]
        private readonly double _ModifiedLampCount;

        [DataMember(Name = "ModifiedLampLumens")]
        private readonly double _ModifiedLampLumens;

        [DataMember(Name = "ModifiedBallastFactor")]
        private readonly double _ModifiedBallastFactor;

        [DataMember(Name = "ProrationFactor")]
        private readonly double _ProrationFactor;

        public PhotometricDataLegacy() : this(default(SourceDefinition)) { }

        public PhotometricDataLegacy(SourceDefinition? source) : this(source?.ModifiedPhotometry) { }

        /// <summary>
        /// The Modified fields start equal to their originals and the proration factor at 1. A
        /// freshly built instance therefore has every proration ratio at 1 whenever LampCount and
        /// LampLumens are nonzero; only values set otherwise, such as private fields restored by
        /// deserialization, make them differ.
        /// </summary>
        public PhotometricDataLegacy(Photometry.PhotometricData? data)
        {
            _Description = data?.DescriptionCustom(new[] { "[LUMCAT]", "[LUMINAIRE]", "[LAMP]" }) ?? string.Empty;
            // Shape size is stored as absolute values, or as the origin vector when data or its
            // size is null.
            _LuminousShapeSize = data?.LuminousShapeSize?.AbsoluteValue() ?? Vector3.Origin;
            _LuminousShapeType = data?.LuminousShapeType ?? default;
            _LuminousShapeRotation = 0;
            _InputWatts = data?.InputWatts ?? 0;
            _LampCount = data?.LampCount ?? 0;
            _LampLumens = data?.LampLumens ?? 0;
            _TotalLampLumens = data?.TotalLampLumens ?? 0;
            _LuminaireLumens = data?.LuminaireLumens ?? 0;
            _LuminaireLumensDownward = data?.ZonalLumensDownward.Lumens ?? 0;
            _LuminaireLumensUpward = data?.ZonalLumensUpward.Lumens ?? 0;
            _ZonalLumens = data is null ? ImmutableArray.Create<double>() : data.ZonalLumensCones.EmptyIfNullValrefen().Where(x => x.Maximum.VerticalAngle <= 90).Select(x => x.Lumens).ToImmutableArray();
            _SpacingCriterionX = data?.SpacingCriterionX ?? 0;
            _SpacingCriterionY = data?.SpacingCriterionY ?? 0;
            _BallastFactor = data?.BallastFactor ?? 0;
            _ModifiedInputWatts = data?.InputWatts ?? 0;
            _ModifiedLampCount = data?.LampCount ?? 0;
            _ModifiedLampLumens = data?.LampLumens ?? 0;
            _ModifiedBallastFactor = data?.BallastFactor ?? 0;
            _ProrationFactor = 1;
        }

        public string Description => _Description;

        public Vector3 LuminousShapeSize => _LuminousShapeSize;

        public LuminousShape LuminousShapeType => _LuminousShapeType;

        public double LuminousShapeRotation => _LuminousShapeRotation;

        public double InputWatts => _InputWatts;

        public double LampCount => _LampCount;

        public double LampLumens => _LampLumens;

        public double TotalLampLumens => _TotalLampLumens;

        public double LuminaireLumens => _LuminaireLumens;

        public double LuminaireLumensDownward => _LuminaireLumensDownward;

        public double LuminaireLumensUpward => _LuminaireLumensUpward;

        public ImmutableArray<double> ZonalLumens => _ZonalLumens;

        public double SpacingCriterionX => _SpacingCriterionX;

        public double SpacingCriterionY => _SpacingCriterionY;

        public double BallastFactor => _BallastFactor;

        public double ModifiedInputWatts => _ModifiedInputWatts;

        public double ModifiedLampCount => _ModifiedLampCount;

        public double ModifiedLampLumens => _ModifiedLampLumens;

        public double ModifiedBallastFactor => _ModifiedBallastFactor;

        public double ProrationFactor => _ProrationFactor;

        /// <summary>
        /// Ratio of the modified to the original lamp count, e.g. 3 over 2 lamps gives 1.5.
        /// </summary>
        [DataMember(Name = "LampCountProrationFactor")]
        public double LampCountProrationFactor => ModifiedLampCount / LampCount;

        /// <summary>
        /// A negative LampLumens gives a factor of 1; otherwise the result is modified over
        /// original, e.g. 2700 over 3000 gives 0.9.
        /// </summary>
        [DataMember(Name = "LampLumensProrationFactor")]
        public double LampLumensProrationFactor => LampLumens < 0 ? 1 : ModifiedLampLumens / LampLumens;

        /// <summary>
        /// Product of the fixed proration factor and both lamp ratios, e.g. 1 * 0.9 * 1.5 = 1.35;
        /// it scales every Modified lumen value below.
        /// </summary>
        [DataMember(Name = "TotalProrationFactor")]
        public double TotalProrationFactor => ProrationFactor * LampLumensProrationFactor * LampCountProrationFactor;

        /// <summary>
        /// Negative LampLumens pass through unchanged; otherwise LampLumens is multiplied by both
        /// lamp ratios without ProrationFactor, e.g. 3000 * 1.5 * 0.9 = 4050.
        /// </summary>
        [DataMember(Name = "ModifiedTotalLampLumens")]
        public double ModifiedTotalLampLumens => LampLumens < 0 ? LampLumens : LampLumens * LampCountProrationFactor * LampLumensProrationFactor;

        [DataMember(Name = "ModifiedLuminaireLumens")]
        public double ModifiedLuminaireLumens => LuminaireLumens * TotalProrationFactor;

        [DataMember(Name = "ModifiedLuminaireLumensDownward")]
        public double ModifiedLuminaireLumensDownward => LuminaireLumensDownward * TotalProrationFactor;

        [DataMember(Name = "ModifiedLuminaireLumensUpward")]
        public double ModifiedLuminaireLumensUpward => LuminaireLumensUpward * TotalProrationFactor;

        /// <summary>
        /// Recomputed on every read, building a new array in which each zonal value is scaled by
        /// TotalProrationFactor.
        /// </summary>
        [DataMember(Name = "ModifiedZonalLumens")]
        public ImmutableArray<double> ModifiedZonalLumens => ZonalLumens.Select(z => z * TotalProrationFactor).ToImmutableArray();

        public override bool Equals(object? other)
        {
            if (ReferenceEquals(this, other))
                return true;
            if (other is null)
                return false;
            if (GetType() != other.GetType())
                return false;
            return Equals((PhotometricDataLegacy)other);
        }

        /// <summary>
        /// Compares all twenty stored fields; the derived proration properties follow from these
        /// and are not compared.
        /// </summary>
        public bool Equals(PhotometricDataLegacy? other)
        {
            if (other is null)
                return false;
            var hashSet = new MemberwiseSingleObjectComparer();
            if (!hashSet.Equals(_Description, other._Description))
                return false;
            if (!hashSet.Equals(_LuminousShapeSize, other._LuminousShapeSize))
                return false;
            if (!hashSet.Equals(_LuminousShapeType, other._LuminousShapeType))
                return false;
            if (!hashSet.Equals(_LuminousShapeRotation, other._LuminousShapeRotation))
                return false;
            if (!hashSet.Equals(_InputWatts, other._InputWatts))
                return false;
            if (!hashSet.Equals(_LampCount, other._LampCount))
                return false;
            if (!hashSet.Equals(_LampLumens, other._LampLumens))
                return false;
            if (!hashSet.Equals(_TotalLampLumens, other._TotalLampLumens))
                return false;
            if (!hashSet.Equals(_LuminaireLumens, other._LuminaireLumens))
                return false;
            if (!hashSet.Equals(_LuminaireLumensDownward, other._LuminaireLumensDownward))
                return false;
            if (!hashSet.Equals(_LuminaireLumensUpward, other._LuminaireLumensUpward))
                return false;
            if (!hashSet.Equals(_ZonalLumens, other._ZonalLumens))
                return false;
            if (!hashSet.Equals(_SpacingCriterionX, other._SpacingCriterionX))
                return false;
            if (!hashSet.Equals(_SpacingCriterionY, other._SpacingCriterionY))
                return false;
            if (!hashSet.Equals(_BallastFactor, other._BallastFactor))
                return false;
            if (!hashSet.Equals(_ModifiedInputWatts, other._ModifiedInputWatts))
                return false;
            if (!hashSet.Equals(_ModifiedLampCount, other._ModifiedLampCount))
                return false;
            if (!hashSet.Equals(_ModifiedLampLumens, other._ModifiedLampLumens))
                return false;
            if (!hashSet.Equals(_ModifiedBallastFactor, other._ModifiedBallastFactor))
                return false;
            if (!hashSet.Equals(_ProrationFactor, other._ProrationFactor))
                return false;
            return true;
        }

        private int? _hashCodeCache;

        public override int GetHashCode()
        {
            if (_hashCodeCache != null)
                return _hashCodeCache.Value;
            // Hashes seven of the twenty fields and none of the Modified ones, so instances
            // differing only in those share a hash and are told apart by Equals.
            _hashCodeCache = HashCodeCreator.Create(
                _Description?.GetHashCode() ?? 0,
                _LuminousShapeType.GetHashCode(),
                _LampCount.GetHashCode(),
                _LampLumens.GetHashCode(),
                _LuminaireLumens.GetHashCode(),
                _BallastFactor.GetHashCode(),
                _ProrationFactor.GetHashCode()
            );
            return _hashCodeCache.Value;
        }
    }
}
