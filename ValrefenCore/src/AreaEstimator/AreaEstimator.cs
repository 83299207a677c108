/*
 * Searches a grid of pole spacings (key X and Y) and mounting heights (key Z) for luminaire
 * layouts, scoring each key with a direct illuminance calculation over the area the poles enclose.
 * The With methods return copies with caches and run state cleared, and the luminaire, solution
 * space box and resolution are built lazily on first read. Calculate runs ContourFinder optimizers
 * over the solution space box; each pulls results through GetResult, which computes an estimate,
 * full or template-summed result, mirrors it by symmetry and stores it under a lock.
 * OptimizerResultsNodes then ranks the finders' nodes, topping up to a minimum count.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Photometry;
using MoreLinq;

namespace Valrefen.Core.AreaEstimator {
    /// <summary>
    /// Only the four DataMember fields are serialized; every other field is derived from them or
    /// belongs to a run, and OnDeserialized rebuilds those after loading. The inputs have no
    /// setters and change only through the With methods, which return a modified copy.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class AreaEstimator {
        [DataMember(Name = "Source")]
        private SourceDefinition _Source;

        [DataMember(Name = "Layout")]
        private Layout _Layout;

        [DataMember(Name = "Display")]
        private Display _Display;

        [DataMember(Name = "Options")]
        private AreaEstimatorOptions _Options;

        /// <summary>
        /// Luminaire templates keyed by mounting height, filled on demand by GetLuminaireTemplate
        /// and emptied whenever the calculation state is reset.
        /// </summary>
        private ImmutableDictionary<double, LuminaireTemplate> Templates = ImmutableDictionary<double, LuminaireTemplate>.Empty;

        /// <summary>
        /// Built from Source and Layout on first read of Luminaire; null means it has not been
        /// built since the last reset.
        /// </summary>
        private LuminaireDefinition _Luminaire;

        /// <summary>
        /// Null until SolutionSpaceBox is first read; CalculateSolutionSpaceBox fills it once per
        /// reset.
        /// </summary>
        private AxisAlignedBoundingBox3 _SolutionSpaceBox;

        /// <summary>
        /// Null until ValidatedResolution is first read, after which the filled-in resolution is
        /// reused.
        /// </summary>
        private Vector3 _ValidatedResolution;

        /// <summary>
        /// Set at the start of each Calculate call; ReportProgress does nothing while it is null.
        /// </summary>
        private IProgress<int> Progress;
        /// <summary>
        /// Created fresh in CalculationTask, so Cancel has no effect until a run has started.
        /// </summary>
        private CancellationTokenSource Cancellation;
        private Status _CalculationStatus;
        /// <summary>
        /// Full or template results counted so far, added to with Interlocked from worker threads
        /// through UpdateProgress.
        /// </summary>
        private int _FullCalculationsCount;
        /// <summary>
        /// Every CalculateValue call adds one here, whether it ended as an estimate, a full result
        /// or an invalid key; this is the number sent to Progress.
        /// </summary>
        private int _CalculationsCalculated;
        /// <summary>
        /// Sum of calculation point values produced by the calculations, added from worker threads.
        /// </summary>
        private int _InternalValuesCalculated;
        /// <summary>
        /// Ordering described at ResultComparison; also handed to every ContourFinder so the
        /// finders rank results the same way.
        /// </summary>
        private static readonly Comparer<Result> ResultComparer = Comparer<Result>.Create(ResultComparison);
        /// <summary>
        /// Orders by raw score ascending so the lowest score comes first; AddResult uses it to keep
        /// _Results sorted for binary search.
        /// </summary>
        private static readonly Comparer<Result> ResultComparerReverse = Comparer<Result>.Create((a, b) => a.Score.CompareTo(b.Score));
        /// <summary>
        /// Holds only Full results whose score is valid, kept in ResultComparerReverse order by
        /// AddResult under UpdatingResultsThreadLock.
        /// </summary>
        private ImmutableArray<Result> _Results = ImmutableArray<Result>.Empty;
        /// <summary>
        /// Cached projection of the node list; a default or empty array means it is recomputed on
        /// the next read.
        /// </summary>
        private ImmutableArray<Result> _OptimizerResults = ImmutableArray<Result>.Empty;
        private ImmutableArray<ContourFinder<Result>> _OptimizerResultsNodes = ImmutableArray<ContourFinder<Result>>.Empty;
        /// <summary>
        /// Every result calculated so far, keyed by (spacing X, spacing Y, height); shared by all
        /// optimizers so a key is normally calculated once.
        /// </summary>
        private ImmutableDictionary<Vector3, Result> _ResultsLookup = ImmutableDictionary<Vector3, Result>.Empty;
        /// <summary>
        /// Guards writes to _ResultsLookup and _Results; replaced on reset so a copy made by
        /// ShallowCopyWith never locks on the original's object.
        /// </summary>
        private object UpdatingResultsThreadLock = new object();

        // Stopwaches for progress reporting
        private Stopwatch Watch = new Stopwatch();
        /// <summary>
        /// Serializes the throttling check in ReportProgress so Reported is read and updated by one
        /// thread at a time.
        /// </summary>
        private object ReportingProgressThreadLock = new object();
        /// <summary>
        /// Elapsed time at the last report; ReportProgress compares the stopwatch against it to
        /// throttle updates.
        /// </summary>
        private TimeSpan Reported = TimeSpan.FromMilliseconds(0);

        public AreaEstimator(SourceDefinition source, Layout layout, Display display, AreaEstimatorOptions options) {
            _Source = source;
            _Layout = layout;
            _Display = display;
            // A null options argument is replaced by defaults, so Options is not null after
            // construction.
            _Options = options ?? new AreaEstimatorOptions();
        }

        /// <summary>
        /// MemberwiseClone also copies the cached and calculation fields, which are then reset on
        /// the copy.
        /// </summary>
        private AreaEstimator ShallowCopyWith(Action<AreaEstimator> action) {
            // MemberwiseClone copies every field, including caches, locks, the stopwatch and the
            // counters, so the copy starts out sharing the original's objects.
            AreaEstimator clone = (AreaEstimator)MemberwiseClone();
            // Clearing before the action runs gives the copy its own locks and stopwatch and drops
            // caches derived from the old inputs.
            clone.ResetCalculationState();
            // The action sets the one changed input on the copy; the original is left as it was.
            action(clone);
            return clone;
        }

        /// <summary>
        /// DataContractSerializer runs neither constructors nor field initializers, so without this
        /// the locks, stopwatch and immutable collections would be null or default after loading.
        /// </summary>
        [OnDeserialized]
        private void OnDeserialized(StreamingContext context) {
            ResetCalculationState();
        }

        private void ResetCalculationState() {
            Templates = ImmutableDictionary<double, LuminaireTemplate>.Empty;
            _Luminaire = null;
            _SolutionSpaceBox = null;
            _ValidatedResolution = null;
            _Results = ImmutableArray<Result>.Empty;
            _OptimizerResults = ImmutableArray<Result>.Empty;
            _OptimizerResultsNodes = ImmutableArray<ContourFinder<Result>>.Empty;
            _ResultsLookup = ImmutableDictionary<Vector3, Result>.Empty;
            // A default array makes CalculateInternal build new optimizers on the next run instead
            // of continuing old ones.
            Optimizers = default(ImmutableArray<ContourFinder<Result>>);
            Tree = null;
            // Fresh lock objects and a new stopwatch keep a clone from sharing synchronization or
            // timing with the instance it was copied from.
            UpdatingResultsThreadLock = new object();
            Watch = new Stopwatch();
            ReportingProgressThreadLock = new object();
            Reported = TimeSpan.FromMilliseconds(0);
        }

        public SourceDefinition Source {
            get => _Source;
        }

        /// <summary>
        /// Every With method goes through ShallowCopyWith, because the luminaire, box, resolution,
        /// templates and results all derive from the four inputs and would be stale on the copy.
        /// </summary>
        public AreaEstimator WithSource(SourceDefinition value) {
            return ShallowCopyWith(copy => copy._Source = value);
        }

        public Layout Layout {
            get => _Layout;
        }

        public AreaEstimator WithLayout(Layout value) {
            return ShallowCopyWith(copy => copy._Layout = value);
        }

        public Display Display {
            get => _Display;
        }

        public AreaEstimator WithDisplay(Display value) {
            return ShallowCopyWith(copy => copy._Display = value);
        }

        public AreaEstimatorOptions Options {
            get => _Options;
        }

        public AreaEstimator WithOptions(AreaEstimatorOptions value) {
            return ShallowCopyWith(copy => copy._Options = value);
        }

        // Computed

        public LuminaireDefinition Luminaire {
            // Built once from the current inputs and reused by every CreateLuminaires and template
            // call until the state is reset.
            get => _Luminaire ?? (_Luminaire = CreatePoleArrangement());
        }

        private LuminaireDefinition CreatePoleArrangement() {
            // Uses the source's luminous shape size for the source width and the layout's offset,
            // rotation and tilt.
            return CreatePoleArrangement(Source, Layout.PoleArrangement, Layout.LuminaireOffset, Source.LuminousShapeSize, Layout.LuminaireRotation, Layout.LuminaireTilt);
        }

        /// <summary>
        /// Places one to four copies of the source around the pole axis according to the
        /// arrangement; angles arrive in degrees and are converted to radians before use.
        /// </summary>
        public static LuminaireDefinition CreatePoleArrangement(SourceDefinition definition, PoleArrangement arrangement,
            Vector3 offset, Vector3 size, double rotationDegrees, double tiltDegrees) {
            // Absolute size, so a negative width still yields a positive half width.
            Vector3 sourceSize = size.AbsoluteValue();
            var offsetVector = new Vector3(offset.X, 0, 0);
            var sizeVector = new Vector3(sourceSize.X / 2, 0, 0);
            var tilt = ValrefenUnitConversion.ToRadians(tiltDegrees);
            var z = ValrefenUnitConversion.ToRadians(rotationDegrees);
            // Shared transform: moves the source out by half its X width, applies the tilt as the
            // middle rotation argument, then shifts it by offset.X only; the Y and Z offsets are
            // used only by Double0.
            var transform = Transform3.CreateTranslation(sizeVector).Rotate(0, tilt, 0).Translate(offsetVector);

            // Rotations are negative because our vector's back is pointing forwards in the negative x direction
            switch (arrangement) {
                // None and Poletop both give a single source with no transform, so offset, tilt
                // and rotation have no effect for them.
                case PoleArrangement.None:
                    return new LuminaireDefinition(new SourceInstance(definition));
                case PoleArrangement.Poletop:
                    return new LuminaireDefinition(new SourceInstance(definition));
                case PoleArrangement.Single0:
                    return new LuminaireDefinition(new SourceInstance(definition, transform));
                // The two sources get opposite rotation angles and opposite offset.Y, making a
                // pair that mirrors across the X axis; this is the only case that reads
                // rotationDegrees.
                case PoleArrangement.Double0:
                    return new LuminaireDefinition(
                        new SourceInstance(definition, Transform3.CreateTranslation(sizeVector).Rotate(z, tilt, 0).Translate(new Vector3(offset.X, offset.Y, offset.Z))),
                        new SourceInstance(definition, Transform3.CreateTranslation(sizeVector).Rotate(-z, tilt, 0).Translate(new Vector3(offset.X, -offset.Y, offset.Z))));
                // The shared transform is turned about the Z axis through the origin by 0 and 180
                // degrees, putting the sources on opposite sides of the pole.
                case PoleArrangement.Double180:
                    return new LuminaireDefinition(
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: ValrefenUnitConversion.ToRadians(0))),
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: ValrefenUnitConversion.ToRadians(180))));
                // Three sources at 0, +90 and -90 degrees about Z; the side at 180 degrees stays
                // empty.
                case PoleArrangement.Triple90:
                    return new LuminaireDefinition(
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: ValrefenUnitConversion.ToRadians(0))),
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: ValrefenUnitConversion.ToRadians(90))),
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: -ValrefenUnitConversion.ToRadians(90))));
                // Three sources at 0, +120 and -120 degrees about Z, spaced evenly around the
                // pole.
                case PoleArrangement.Triple120:
                    return new LuminaireDefinition(
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: ValrefenUnitConversion.ToRadians(0))),
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: ValrefenUnitConversion.ToRadians(120))),
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: -ValrefenUnitConversion.ToRadians(120))));
                // Four sources at each right angle about Z.
                case PoleArrangement.Quad90:
                    return new LuminaireDefinition(
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: ValrefenUnitConversion.ToRadians(0))),
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: ValrefenUnitConversion.ToRadians(90))),
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: ValrefenUnitConversion.ToRadians(180))),
                        new SourceInstance(definition, transform.Rotate(Vector3.Origin, Vector3.UnitZ, z: ValrefenUnitConversion.ToRadians(270))));
                default:
                    // Any other arrangement value is rejected.
                    throw new ArgumentOutOfRangeException(nameof(arrangement), arrangement, null);
            }
        }

        /// <summary>
        /// Cache lookup by exact height; a miss builds a template and stores it, so later keys at
        /// the same height reuse it.
        /// </summary>
        private LuminaireTemplate GetLuminaireTemplate(double height) {
            var template = Templates.GetValueOrDefaultValrefen(height);
            if (template == null) {
                template = CreateLuminaireTemplate(height);
                // Reading Template here makes the template evaluate its content before it is
                // stored and shared.
                _ = template.Template;
                // SetItem returns a new dictionary, so readers holding the previous one keep a
                // consistent view.
                Templates = Templates.SetItem(height, template);
            }
            return template;
        }

        /// <summary>
        /// Templates use half the validated point spacing, which is why CalculateResultFromTemplate
        /// steps its indices by two to land on the validated spacing; the symmetry comes from the
        /// pole arrangement alone and the illuminance argument is a hundredth of the layout
        /// minimum.
        /// </summary>
        private LuminaireTemplate CreateLuminaireTemplate(double height) {
            Vector2 spacing = ValidatedPointSpacing / 2;
            var luminaireSymmetries = PoleArrangementSymmetry(Source, Layout.PoleArrangement, Layout.LuminaireRotation, Layout.LuminaireTilt);
            return new LuminaireTemplate(
                luminaire: Luminaire, symmetry: luminaireSymmetries, height: height,
                minimumIlluminance: Layout.MinimumIlluminance / 100, pointSpacing: spacing, pointOrigin: Vector2.Origin);
        }

        public AxisAlignedBoundingBox3 SolutionSpaceBox {
            get => _SolutionSpaceBox ?? (_SolutionSpaceBox = CalculateSolutionSpaceBox());
        }

        /// <summary>
        /// Bounds the search: Z runs from the minimum to the maximum height, and X and Y reach a
        /// rounded, scaled size of the area a single pole lights above its share of the minimum
        /// illuminance at each sampled height.
        /// </summary>
        public AxisAlignedBoundingBox3 CalculateSolutionSpaceBox() {
            var minimum = Vector3.Origin.WithZ(Layout.LuminaireHeightMinimum);
            // A zero Z resolution in the layout falls back to a tenth of the height range snapped
            // to a preferred step.
            var resolutionZ = Layout.Resolution.Z.AlmostEquals(0) ? CalculateResolutionZ(10) : Layout.Resolution.Z;
            // Heights run from the maximum down to the minimum, both ends included.
            var heightSequence = GenerateSequence(Layout.LuminaireHeightMaximum, Layout.LuminaireHeightMinimum, resolutionZ, Layout.LuminaireHeightMaximum);
            // Edge layouts add 90 degrees so the single-pole contour is measured in the
            // orientation those poles face.
            var rotation = Layout.PoleRotation + SolutionSpaceRotation;
            // Each height contributes the contour box of one CoreTemplate1 luminaire at the layout
            // minimum divided by PoleCount; the boxes are combined into a single box.
            var contourBox = new AxisAlignedBoundingBox3(heightSequence.Select(h =>
                ContourSizeFinder.Calculate(Layout.MinimumIlluminance / PoleCount,
                    CreateLuminaires(PoleLayout.CoreTemplate1, Vector2.Origin, h, rotation), 15, ValrefenMath.FloorMagnitude(Layout.LuminaireHeightMinimum))));
            // Scaled by SolutionSpaceFactor so multi-pole spacings can reach past one pole's
            // contour.
            var maximum = contourBox.Maximum * SolutionSpaceFactor;
            // X and Y are rounded up to a step derived from a tenth of their value, never from
            // less than 10, so the box edge falls on a round number.
            maximum = maximum.WithX(ValrefenMath.CeilingNearest(maximum.X, ValrefenMath.FloorMagnitude(Math.Max(maximum.X / 10, 10))));
            maximum = maximum.WithY(ValrefenMath.CeilingNearest(maximum.Y, ValrefenMath.FloorMagnitude(Math.Max(maximum.Y / 10, 10))));
            // Z is set back to the maximum height because the contour sizes, not heights, drove
            // the scaled maximum.
            maximum = maximum.WithZ(Layout.LuminaireHeightMaximum);
            return new AxisAlignedBoundingBox3(minimum, maximum);
        }

        /// <summary>
        /// Degrees added to the pole rotation when measuring contour size; 90 for the edge layouts,
        /// 0 otherwise.
        /// </summary>
        public double SolutionSpaceRotation {
            get {
                switch (Layout.PoleLayout) {
                    case PoleLayout.EdgeMirrored2:
                    case PoleLayout.EdgeSymmetrical2:
                        return 90;
                    default:
                        return 0;
                }
            }
        }

        /// <summary>
        /// 1 for the single-pole template and 2.1 for every other layout, including the default
        /// branch.
        /// </summary>
        public double SolutionSpaceFactor {
            get {
                switch (Layout.PoleLayout) {
                    case PoleLayout.CoreTemplate1:
                        return 1;
                    case PoleLayout.CoreMirrored2:
                    case PoleLayout.CoreSymmetrical2:
                    case PoleLayout.EdgeMirrored2:
                    case PoleLayout.EdgeSymmetrical2:
                        return 2.1;
                    case PoleLayout.None:
                    default:
                        return 2.1;
                }
            }
        }

        /// <summary>
        /// Poles sharing the minimum illuminance in the solution space estimate; layouts not
        /// listed, such as the four-pole ones, fall to 4.
        /// </summary>
        public int PoleCount {
            get {
                switch (Layout.PoleLayout) {
                    case PoleLayout.CoreTemplate1:
                        return 1;
                    case PoleLayout.CoreMirrored2:
                    case PoleLayout.CoreSymmetrical2:
                    case PoleLayout.EdgeMirrored2:
                    case PoleLayout.EdgeSymmetrical2:
                        return 2;
                    case PoleLayout.None:
                    default:
                        return 4;
                }
            }
        }

        public Vector3 ValidatedResolution {
            get => _ValidatedResolution ?? (_ValidatedResolution = CalculateValidatedResolution());
        }

        /// <summary>
        /// Layout resolution components that are zero or negative are filled in: X and Y from the
        /// largest horizontal extent of the solution space box, Z from a tenth of the height range;
        /// positive components are kept.
        /// </summary>
        private Vector3 CalculateValidatedResolution() {
            var resolution = Layout.Resolution;
            // Reading SolutionSpaceBox here means the box is built before the resolution.
            var maxBoundingBoxSize = SolutionSpaceBox.Extents.ToVector2().MaximumValue();
            var resolutionXY = CalculateResolutionXY(maxBoundingBoxSize);
            var resolutionZ = CalculateResolutionZ(10);
            if (resolution.X <= 0) {
                resolution = resolution.WithX(resolutionXY);
            }
            if (resolution.Y <= 0) {
                resolution = resolution.WithY(resolutionXY);
            }
            if (resolution.Z <= 0) {
                resolution = resolution.WithZ(resolutionZ);
            }
            return resolution;
        }

        /// <summary>
        /// Converts the extent from feet to the display units, takes a hundredth, rounds that up
        /// with CeilingNearestEuro and converts back to feet, so the step is a rounded value in the
        /// units the user sees.
        /// </summary>
        private double CalculateResolutionXY(double extent) {
            var value = ValrefenUnitConversion.ConvertUnits(extent, Units.Feet, Layout.DistanceDisplayUnits) / 100;
            return ValrefenUnitConversion.ConvertUnits(ValrefenMath.CeilingNearestEuro(value), Layout.DistanceDisplayUnits, Units.Feet);
        }

        /// <summary>
        /// Splits the height range into count parts in display units and snaps the part to the
        /// nearest listed step; count 10 over a 20 unit range gives 2, which is listed and kept as
        /// is, before converting back to feet.
        /// </summary>
        private double CalculateResolutionZ(int count) {
            var preferences = ImmutableArray.ToImmutableArray(new[] {
                0, 0.1, 0.2, 0.3, 0.4, 0.5, 1, 2, 3, 4, 5, 10, 20, 30, 40, 50, 100
            });
            var heightResolution = ValrefenMath.RoundNearest(ValrefenUnitConversion.ConvertUnits(Layout.LuminaireHeightMaximum - Layout.LuminaireHeightMinimum, Units.Feet, Layout.DistanceDisplayUnits) / count, preferences);
            return ValrefenUnitConversion.ConvertUnits(heightResolution, Layout.DistanceDisplayUnits, Units.Feet);
        }

        /// <summary>
        /// Horizontal part of ValidatedResolution, used as the calculation point spacing.
        /// </summary>
        private Vector2 ValidatedPointSpacing {
            get {
                var spacing = ValidatedResolution.ToVector2();
                return spacing;
            }
        }

        /// <summary>
        /// Steps from a toward b by resolution on a grid offset to pass through origin, always
        /// including both ends. For a=42, b=20, resolution 5, origin 42: offset is 2 and the values
        /// are 42, 37, 32, 27, 22, then 20 is appended. When a equals b the result is just b.
        /// </summary>
        public static IEnumerable<double> GenerateSequence(double a, double b, double resolution, double origin) {
            // Distance of origin from the nearest resolution multiple; adding it to each rounded
            // step keeps the grid aligned to origin rather than to zero.
            var offset = origin - ValrefenMath.RoundNearest(origin, resolution);
            var step = b > a ? resolution : -resolution;
            // Each next value is rounded to the grid before the offset is added, so an off-grid a
            // snaps onto the grid after its first step.
            return MoreEnumerable.Generate(a, n => ValrefenMath.RoundNearest(n + step, resolution) + offset)
                .SkipWhile(n => b > a ? n < a : n > a)
                .TakeWhile(n => b > a ? n < b : n > b).Append(b);
        }

        /// <summary>
        /// Count evenly spaced values from a to b inclusive; a=0, b=10, count 5 gives 0, 2.5, 5,
        /// 7.5, 10. Count 1 gives only b, since the range is empty and the division by zero in
        /// double arithmetic yields a value that is never used; count 0 makes Enumerable.Range
        /// throw.
        /// </summary>
        public static IEnumerable<double> GenerateSequence(double a, double b, int count) {
            var step = (b - a) / (count - 1);
            return Enumerable.Range(0, count - 1).Select(x => a + x * step).Append(b);
        }

        /// <summary>
        /// Builds an uncalculated calculation for one key: luminaires placed by the pole layout,
        /// the area they enclose, and estimate or full calculation points over it.
        /// </summary>
        private DirectLightingCalculation CreateCalculation(Vector2 luminaireSpacing, double height, CalculationType type) {
            // The key text is used as the calculation name and is not parsed back.
            var calculationKey = $"({luminaireSpacing.X}, {luminaireSpacing.Y}) {height}";

            // Luminaires
            var luminaires = CreateLuminaires(Layout.PoleLayout, luminaireSpacing, height, Layout.PoleRotation);

            // Calculation area and points
            Vector2 size = AreaSize(luminaires, luminaireSpacing);
            var (calcPointsDefinition, calcPointsSeries) = CreateCalcPoints(size, type);

            // Calculation
            return new DirectLightingCalculation(calculationKey, luminaires, calcPointsDefinition, calcPointsSeries, null,
                null, options: Options.CalculationOptions, intersectorOptions: Options.IntersectorOptions);
        }

        /// <summary>
        /// Places the luminaire for each pole layout around the origin: four-pole layouts at the
        /// corners of the spacing rectangle, two-pole core layouts at plus and minus half spacing
        /// X, edge layouts along the bottom edge of the area, and the template at the origin.
        /// </summary>
        private ImmutableArray<LuminaireInstance> CreateLuminaires(PoleLayout layout, Vector2 spacing, double height, double rotation) {
            var spacingHalf = spacing / 2;
            var poleRotation = rotation;
            switch (layout) {
                // Mirrored layouts face the +X poles the other way (180 degrees) and flip the
                // rotation sign, so the poles face each other; symmetrical layouts give every pole
                // the same heading.
                case PoleLayout.CoreMirrored4:
                    return ImmutableArray.Create(
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(-spacingHalf.X, -spacingHalf.Y, height, 0 + poleRotation)),
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(spacingHalf.X, -spacingHalf.Y, height, 180 - poleRotation)),
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(-spacingHalf.X, spacingHalf.Y, height, 0 - poleRotation)),
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(spacingHalf.X, spacingHalf.Y, height, 180 + poleRotation)));
                case PoleLayout.CoreSymmetrical4:
                    return ImmutableArray.Create(
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(-spacingHalf.X, -spacingHalf.Y, height, 0 + poleRotation)),
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(spacingHalf.X, -spacingHalf.Y, height, 0 + poleRotation)),
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(-spacingHalf.X, spacingHalf.Y, height, 0 + poleRotation)),
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(spacingHalf.X, spacingHalf.Y, height, 0 + poleRotation)));
                case PoleLayout.CoreMirrored2:
                    return ImmutableArray.Create(
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(-spacingHalf.X, 0, height, 0 + poleRotation)),
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(spacingHalf.X, 0, height, 180 - poleRotation)));
                case PoleLayout.CoreSymmetrical2:
                    return ImmutableArray.Create(
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(-spacingHalf.X, 0, height, 0 + poleRotation)),
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(spacingHalf.X, 0, height, 0 + poleRotation)));
                // Edge poles sit at minus half the area depth and face 90 degrees into the area;
                // AreaSize here passes no luminaires, and the edge branch of AreaSize does not
                // read them.
                case PoleLayout.EdgeMirrored2:
                    var size = AreaSize(spacing) / 2;
                    return ImmutableArray.Create(
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(-spacingHalf.X, -size.Y, height, 90 + poleRotation)),
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(spacingHalf.X, -size.Y, height, 90 - poleRotation)));
                case PoleLayout.EdgeSymmetrical2:
                    var size2 = AreaSize(spacing) / 2;
                    return ImmutableArray.Create(
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(-spacingHalf.X, -size2.Y, height, 90 + poleRotation)),
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(spacingHalf.X, -size2.Y, height, 90 + poleRotation)));
                // Used alone by the solution space and template cases; the pole rotation still
                // applies.
                case PoleLayout.CoreTemplate1:
                    return ImmutableArray.Create(
                        new LuminaireInstance(Luminaire, Transform3.CreateTranslationOrientation(0, 0, height, 0 + poleRotation)));
                case PoleLayout.None:
                default:
                    throw new ArgumentOutOfRangeException(nameof(layout), layout, null);
            }
        }

        /// <summary>
        /// Point spacing defaults to the validated resolution, but the single-pole template uses
        /// about a hundredth of the area size because its area comes from a contour rather than
        /// from the spacing key.
        /// </summary>
        private (DefinitionGroup CalcPointsDefinition, SeriesGroup CalcPointsSeries) CreateCalcPoints(Vector2 size, CalculationType type) {
            var spacing = ValidatedPointSpacing;
            // The replacement spacing only affects Full calculations; Estimate points are placed
            // by fraction.
            if (Layout.PoleLayout == PoleLayout.CoreTemplate1) {
                var circularSpacing = CalculateResolutionXY(size.MaximumValue());
                spacing = new Vector2(circularSpacing, circularSpacing);
            }
            switch (type) {
                case CalculationType.Estimate:
                    // Estimates sample five lines of five fractional positions across the
                    // calculated part of the area, not the regular grid.
                    return CreateCalcPointsEstimate(size, 5);
                case CalculationType.Full:
                    return CreateCalcPoints(size, spacing);
                case CalculationType.Invalid:
                default:
                    throw new ArgumentOutOfRangeException(nameof(type), type, null);
            }
        }

        /// <summary>
        /// Places count horizontal lines across the symmetric part of the area, at evenly spaced
        /// fractions of its height, and evaluates each line at the same fractions. With count 5 the
        /// fractions are 0, 0.25, 0.5, 0.75 and 1, giving a 5 by 5 pattern whatever the area size.
        /// </summary>
        private (DefinitionGroup CalcPointsDefinition, SeriesGroup CalcPointsSeries) CreateCalcPointsEstimate(Vector2 size, int count) {
            // count - 1.0 forces floating-point division so the fractions are not truncated to
            // zero.
            var divisions = Enumerable.Range(0, count).Select(i => i / (count - 1.0)).ToList();
            // Only the part that symmetry says must be calculated is sampled; CalculateResult
            // later mirrors the values across the rest.
            var box = AreaSize(size, LayoutSymmetry(Source, Layout.PoleLayout, Layout.PoleRotation, Layout.PoleArrangement, Layout.LuminaireRotation, Layout.LuminaireTilt));
            // Bottom edge of that box, running in X at its minimum Y.
            var line = new LineString3(box.Minimum, box.Maximum.WithY(box.Minimum.Y));
            var geometry = new SimpleGeometry(divisions.Select(d =>
                line.Transform(Transform3.CreateTranslation(new Vector3(0, d * box.Extents.Y, 0)))));
            // The last argument is the smallest box extent divided by the gaps between lines, the
            // line spacing along the shorter side.
            var options = new SimpleOptions(new LineOptions(divisions, LineEvaluationMode.Parameter, new MeterAimingOptions(MeterAimingMode.HorizontalUp), (box.Extents.ToVector2().MinimumValue() / (count - 1))));
            var definition = new SimpleDefinition(null, null, null, Metric.DirectIlluminance, geometry, options);
            var calcPointsDefinition = new DefinitionGroup(new[] { definition });
            var calcPointsSeries = new SeriesGroup(calcPointsDefinition.Definitions);
            return (calcPointsDefinition, calcPointsSeries);
        }

        /// <summary>
        /// Builds a regular grid over the full rectangle with points on its boundaries included,
        /// then drops the points outside the part required by symmetry, so fewer points are
        /// calculated.
        /// </summary>
        private (DefinitionGroup CalcPointsDefinition, SeriesGroup CalcPointsSeries) CreateCalcPoints(Vector2 size, Vector2 spacing) {
            var geometry = new SimpleGeometry(new Region3(new Surface3(Polygon3.CreateRectangle(size.X, size.Y, Vector3.Origin))));
            var options = new RegionOptions(spacing, new MeterAimingOptions(MeterAimingMode.HorizontalUp));
            // Grid anchored at the origin with no center offset, so points fall on the axes and
            // the symmetry filter and mirroring see exact zeros.
            var regionOptions = new SimpleOptions(options.WithOrigin(Vector3.Origin).WithCenterPoints(false).WithIncludePointsOnBoundaries(true));
            var definition = new SimpleDefinition(null, null, null, Metric.DirectIlluminance, geometry, regionOptions);
            var calcPointsDefinition = new DefinitionGroup(new SimpleDefinition[] { definition });
            var calcPointsSeries = new SeriesGroup(calcPointsDefinition.Definitions);

            // Deal with symmetry by removing the points outside the calculated part of the area
            var quadrant = LayoutSymmetry(Source, Layout.PoleLayout, Layout.PoleRotation, Layout.PoleArrangement, Layout.LuminaireRotation, Layout.LuminaireTilt);
            var predicate = CalcPointsSymmetryPredicate(quadrant, size);
            // Only the series positions are filtered; the definition still describes the whole
            // rectangle.
            calcPointsSeries = new SeriesGroup(calcPointsSeries.Series.Select(s => s.WithPositions(s.Positions.Where(predicate).ToImmutableArray())));
            return (calcPointsDefinition, calcPointsSeries);
        }

        // PoleLayout Dependent

        private Vector2 AreaSize(Vector2 luminaireSpacing) {
            return AreaSize(null, luminaireSpacing);
        }

        /// <summary>
        /// Calculation area for a spacing key: four-pole layouts use the spacing itself, two-pole
        /// layouts take their depth from the layout area size when it is positive and otherwise
        /// from spacing Y, and the single-pole template derives it from the luminaires' contour.
        /// </summary>
        private Vector2 AreaSize(IReadOnlyList<LuminaireInstance> luminaires, Vector2 luminaireSpacing) {
            switch (Layout.PoleLayout) {
                case PoleLayout.CoreMirrored4:
                case PoleLayout.CoreSymmetrical4:
                    return luminaireSpacing;
                case PoleLayout.CoreMirrored2:
                case PoleLayout.CoreSymmetrical2:
                    // Spacing X still sets the width, so only the depth can be fixed by the
                    // layout.
                    return luminaireSpacing.WithY(Layout.AreaSize.Y > 0 ? Layout.AreaSize.Y : luminaireSpacing.Y);
                case PoleLayout.EdgeMirrored2:
                case PoleLayout.EdgeSymmetrical2:
                    return luminaireSpacing.WithY(Layout.AreaSize.Y > 0 ? Layout.AreaSize.Y : luminaireSpacing.Y);
                case PoleLayout.CoreTemplate1:
                    // Without luminaires to measure, a positive layout size is used per axis,
                    // otherwise 60.
                    if (luminaires.IsNullOrEmptyValrefen()) {
                        return luminaireSpacing.WithX(Layout.AreaSize.X > 0 ? Layout.AreaSize.X : 60).WithY(Layout.AreaSize.Y > 0 ? Layout.AreaSize.Y : 60);
                    }
                    // Contour of half the minimum illuminance, which gives a larger area than the
                    // minimum contour itself.
                    var contourBox = ContourSizeFinder.Calculate(Layout.MinimumIlluminance * 0.5, luminaires, 5, 1);
                    // Width is made symmetric about the pole: a contour from -12 to 30 in X gives
                    // 2 * 30 = 60, so the origin stays centered for the symmetry filters.
                    var width = 2 * Math.Max(Math.Abs(contourBox.Minimum.X), Math.Abs(contourBox.Maximum.X));
                    var height= 2 * Math.Max(Math.Abs(contourBox.Minimum.Y), Math.Abs(contourBox.Maximum.Y));
                    // A zero contour size falls back first to the layout area size, then to ten
                    // point spacings if that is also zero.
                    if (width == 0) {
                        width = Layout.AreaSize.X;
                    }
                    if (height == 0) {
                        height = Layout.AreaSize.Y;
                    }
                    if (width == 0) {
                        width = 10 * ValidatedPointSpacing.X;
                    }
                    if (height == 0) {
                        height = 10 * ValidatedPointSpacing.Y;
                    }
                    return new Vector2(width, height);
                case PoleLayout.None:
                default:
                    throw new ArgumentOutOfRangeException(nameof(PoleLayout), Layout.PoleLayout, null);
            }
        }

        /// <summary>
        /// Part of a rectangle of the given size, centered on the origin, that needs calculating:
        /// the positive quadrant, the y &gt;= 0 half, the x &gt;= 0 half, or all of it. A size of
        /// (40, 20) under Quadrilateral gives the box from (0, 0, 0) to (20, 10, 0).
        /// </summary>
        private static AxisAlignedBoundingBox3 AreaSize(Vector2 size, CalculationSymmetry symmetry) {
            var maximum = size.ToVector3(0) / 2;
            var minimum = -maximum;
            switch (symmetry) {
                case CalculationSymmetry.Quadrilateral:
                    return new AxisAlignedBoundingBox3(Vector3.Origin, maximum);
                case CalculationSymmetry.BilateralX:
                    return new AxisAlignedBoundingBox3(minimum.WithY(0), maximum);
                case CalculationSymmetry.BilateralY:
                    return new AxisAlignedBoundingBox3(minimum.WithX(0), maximum);
                case CalculationSymmetry.Asymmetric:
                case CalculationSymmetry.Antisymmetric:
                default:
                    return new AxisAlignedBoundingBox3(minimum, maximum);
            }
        }

        /// <summary>
        /// Keeps the grid points in the part chosen by the symmetry; points on the dividing axes
        /// are kept so mirroring can treat them separately.
        /// </summary>
        private static Func<Vector3, bool> CalcPointsSymmetryPredicate(CalculationSymmetry symmetry, Vector2 areaSize) {
            switch (symmetry) {
                case CalculationSymmetry.Quadrilateral:
                    return position => position.X >= 0 && position.Y >= 0;
                case CalculationSymmetry.BilateralX:
                    return position => position.Y >= 0;
                case CalculationSymmetry.BilateralY:
                    return position => position.X >= 0;
                case CalculationSymmetry.Antisymmetric:
                    // Keeps the half-plane on or above the diagonal through (-X/2, Y/2) and (X/2,
                    // -Y/2). For area (40, 20), point (10, -4) gives -160 >= -200 and is kept,
                    // while (10, -6) gives -240 and is dropped.
                    return position => position.Y * areaSize.X >= -position.X * areaSize.Y;
                case CalculationSymmetry.Asymmetric:
                    return position => true;
                default:
                    throw new ArgumentOutOfRangeException(nameof(symmetry), symmetry, null);
            }
        }

        /// <summary>
        /// Applies the point mirroring to every series result in the calculation and swaps in the
        /// expanded series and results together, so they keep matching indices.
        /// </summary>
        private static DirectLightingCalculation CalcPointsSymmetryPropogation(DirectLightingCalculation calculation, CalculationSymmetry symmetry, Vector2 areaSize) {
            var (list0, list1) = calculation.CalcPointsResults.Results.Select(r => CalcPointsSymmetryPropogation(symmetry, areaSize, calculation.CalcPointsSeries.FindSeries(r), r)).ToList().UnzipValrefen();
            var newGroup = new SeriesGroup(list0);
            var newResults = new ResultGroup(list1);
            return calculation.WithCalcPointsSeries(newGroup).WithCalcPointsResults(newResults);
        }

        /// <summary>
        /// Appends mirrored copies of calculated points and their values in the same order, so
        /// position i still belongs to value i. Points on a mirror axis are not copied, so none
        /// appear twice.
        /// </summary>
        private static (Series newSeries, SeriesResult newResult) CalcPointsSymmetryPropogation(CalculationSymmetry symmetry, Vector2 areaSize, Series series, SeriesResult result) {
            switch (symmetry) {
                case CalculationSymmetry.Quadrilateral:
                    // Points off both axes get three copies, one per other quadrant; points on the
                    // Y axis are copied only in Y and points on the X axis only in X, while the
                    // origin is not copied. A point (5, 3) with value 12 adds (-5, 3), (5, -3) and
                    // (-5, -3), each with 12.
                    var xy = series.Positions.IndicesWhere(p => !p.X.AlmostEquals(0) && !p.Y.AlmostEquals(0)).ToList();
                    var ny = series.Positions.IndicesWhere(p => p.X.AlmostEquals(0) && !p.Y.AlmostEquals(0)).ToList();
                    var xn = series.Positions.IndicesWhere(p => p.Y.AlmostEquals(0) && !p.X.AlmostEquals(0)).ToList();
                    // Positions and values are appended in identical group order; changing one
                    // sequence without the other misaligns every value.
                    var newPositions = (series.Positions)
                        .Concat(xy.Select(i => new Vector3(-series.Positions[i].X, series.Positions[i].Y, series.Positions[i].Z)))
                        .Concat(xy.Select(i => new Vector3(series.Positions[i].X, -series.Positions[i].Y, series.Positions[i].Z)))
                        .Concat(xy.Select(i => new Vector3(-series.Positions[i].X, -series.Positions[i].Y, series.Positions[i].Z)))
                        .Concat(ny.Select(i => new Vector3(series.Positions[i].X, -series.Positions[i].Y, series.Positions[i].Z)))
                        .Concat(xn.Select(i => new Vector3(-series.Positions[i].X, series.Positions[i].Y, series.Positions[i].Z)))
                        .ToImmutableArray();
                    var newResults = (result.Values)
                        .Concat(xy.Select(i => result.Values[i]))
                        .Concat(xy.Select(i => result.Values[i]))
                        .Concat(xy.Select(i => result.Values[i]))
                        .Concat(ny.Select(i => result.Values[i]))
                        .Concat(xn.Select(i => result.Values[i]))
                        .ToImmutableArray();
                    return (series.WithPositions(newPositions), result.WithValues(newResults));
                case CalculationSymmetry.BilateralX:
                    // Points on the X axis are skipped, since their reflection across it is
                    // themselves.
                    var xt = series.Positions.IndicesWhere(p => !p.Y.AlmostEquals(0)).ToList();
                    var newPositionsY = (series.Positions)
                        .Concat(xt.Select(i => new Vector3(series.Positions[i].X, -series.Positions[i].Y, series.Positions[i].Z)))
                        .ToImmutableArray();
                    var newResultsY = (result.Values)
                        .Concat(xt.Select(i => result.Values[i]))
                        .ToImmutableArray();
                    return (series.WithPositions(newPositionsY), result.WithValues(newResultsY));
                case CalculationSymmetry.BilateralY:
                    // Mirrors across the Y axis, skipping points already on it.
                    var vx = series.Positions.IndicesWhere(p => !p.X.AlmostEquals(0)).ToList();
                    var newPositionsX = (series.Positions)
                        .Concat(vx.Select(i => new Vector3(-series.Positions[i].X, series.Positions[i].Y, series.Positions[i].Z)))
                        .ToImmutableArray();
                    var newResultsX = (result.Values)
                        .Concat(vx.Select(i => result.Values[i]))
                        .ToImmutableArray();
                    return (series.WithPositions(newPositionsX), result.WithValues(newResultsX));
                case CalculationSymmetry.Antisymmetric:
                    // Reflects through the origin every point not lying on the diagonal kept by
                    // the antisymmetric filter.
                    var xj = series.Positions.IndicesWhere(p => !(p.Y * areaSize.X).AlmostEquals(-p.X * areaSize.Y)).ToList();
                    var newPositionsA = (series.Positions)
                        .Concat(xj.Select(i => new Vector3(-series.Positions[i].X, -series.Positions[i].Y, series.Positions[i].Z)))
                        .ToImmutableArray();
                    var newResultsA = (result.Values)
                        .Concat(xj.Select(i => result.Values[i]))
                        .ToImmutableArray();
                    return (series.WithPositions(newPositionsA), result.WithValues(newResultsA));
                case CalculationSymmetry.Asymmetric:
                default:
                    return (series, result);
            }
        }

        /// <summary>
        /// Chooses which part of a single pole's area must be calculated from the source's
        /// horizontal photometric symmetry, the arrangement and whether the luminaire is tilted;
        /// anything unmatched falls back to Asymmetric.
        /// </summary>
        private static CalculationSymmetry PoleArrangementSymmetry(SourceDefinition source, PoleArrangement arrangement, double rotation, double tilt) {
            bool evenQuadrant = Convert.ToInt32(1 - rotation / 90).IsEven();
            bool tilted = !tilt.AlmostEquals(0);
            switch (arrangement) {
                case PoleArrangement.Poletop:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Quadrilateral:
                            // A tilt breaks the mirror in one direction, so the fully symmetric
                            // cases drop from Quadrilateral to BilateralX.
                            return !tilted ? CalculationSymmetry.Quadrilateral : CalculationSymmetry.BilateralX;
                        case Photometry.Symmetry.Bilateral:
                            return CalculationSymmetry.BilateralX;
                        case Photometry.Symmetry.BilateralPerpendicular:
                            return !tilted ? CalculationSymmetry.BilateralY : CalculationSymmetry.Asymmetric;
                        case Photometry.Symmetry.Asymmetric:
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleArrangement.Single0:
                case PoleArrangement.Double0:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Bilateral:
                        case Photometry.Symmetry.Quadrilateral:
                            return CalculationSymmetry.BilateralX;
                        case Photometry.Symmetry.Asymmetric:
                        case Photometry.Symmetry.BilateralPerpendicular:
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleArrangement.Double180:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Bilateral:
                        case Photometry.Symmetry.Quadrilateral:
                            // Quadrilateral whether or not the luminaire is tilted.
                            return !tilted ? CalculationSymmetry.Quadrilateral : CalculationSymmetry.Quadrilateral;
                        case Photometry.Symmetry.Asymmetric:
                        case Photometry.Symmetry.BilateralPerpendicular:
                            return CalculationSymmetry.Antisymmetric;
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleArrangement.Triple90:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Bilateral:
                        case Photometry.Symmetry.Quadrilateral:
                            return CalculationSymmetry.BilateralX;
                        case Photometry.Symmetry.Asymmetric:
                        case Photometry.Symmetry.BilateralPerpendicular:
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleArrangement.Triple120:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Bilateral:
                        case Photometry.Symmetry.Quadrilateral:
                            return CalculationSymmetry.BilateralX;
                        case Photometry.Symmetry.Asymmetric:
                        case Photometry.Symmetry.BilateralPerpendicular:
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleArrangement.Quad90:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Bilateral:
                        case Photometry.Symmetry.Quadrilateral:
                            return !tilted ? CalculationSymmetry.Quadrilateral : CalculationSymmetry.Quadrilateral;
                        case Photometry.Symmetry.Asymmetric:
                        case Photometry.Symmetry.BilateralPerpendicular:
                            return CalculationSymmetry.Antisymmetric;
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleArrangement.None:
                default:
                    return CalculationSymmetry.Asymmetric;
            }
        }

        /// <summary>
        /// Same choice for the whole pole layout: mirrored and symmetrical layouts with symmetric
        /// photometry use a quadrant, and several cases switch between X and Y mirroring by pole
        /// rotation quadrant.
        /// </summary>
        private static CalculationSymmetry LayoutSymmetry(SourceDefinition source, PoleLayout layout, double poleRotation, PoleArrangement arrangement, double rotation, double tilt) {
            // Convert.ToInt32 rounds half to even: a pole rotation of 0 gives 1 (odd, false) and
            // 90 gives 0 (even, true), so these two headings pick opposite bilateral axes.
            bool evenQuadrant = Convert.ToInt32(1d - poleRotation / 90).IsEven();
            switch (layout) {
                case PoleLayout.CoreMirrored4:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Bilateral:
                        case Photometry.Symmetry.Quadrilateral:
                            return CalculationSymmetry.Quadrilateral;
                        case Photometry.Symmetry.Asymmetric:
                        case Photometry.Symmetry.BilateralPerpendicular:
                            return CalculationSymmetry.Antisymmetric;
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleLayout.CoreSymmetrical4:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Quadrilateral:
                            return CalculationSymmetry.Quadrilateral;
                        case Photometry.Symmetry.Bilateral:
                            // At rotation 0 a bilateral source mirrors in X; at 90 its plane of
                            // symmetry turns with the poles and the layout mirrors in Y.
                            return !evenQuadrant ? CalculationSymmetry.BilateralX : CalculationSymmetry.BilateralY;
                        case Photometry.Symmetry.BilateralPerpendicular:
                            return !evenQuadrant ? CalculationSymmetry.BilateralY : CalculationSymmetry.BilateralX;
                        case Photometry.Symmetry.Asymmetric:
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleLayout.CoreMirrored2:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Bilateral:
                        case Photometry.Symmetry.Quadrilateral:
                            return CalculationSymmetry.Quadrilateral;
                        case Photometry.Symmetry.BilateralPerpendicular:
                            return !evenQuadrant ? CalculationSymmetry.Antisymmetric : CalculationSymmetry.BilateralX;
                        case Photometry.Symmetry.Asymmetric:
                            return !evenQuadrant ? CalculationSymmetry.Antisymmetric : CalculationSymmetry.Asymmetric;
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleLayout.CoreSymmetrical2:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Quadrilateral:
                            return CalculationSymmetry.Quadrilateral;
                        case Photometry.Symmetry.Bilateral:
                            return !evenQuadrant ? CalculationSymmetry.BilateralX : CalculationSymmetry.BilateralY;
                        case Photometry.Symmetry.BilateralPerpendicular:
                            return !evenQuadrant ? CalculationSymmetry.BilateralY : CalculationSymmetry.BilateralX;
                        case Photometry.Symmetry.Asymmetric:
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleLayout.EdgeMirrored2:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Bilateral:
                        case Photometry.Symmetry.Quadrilateral:
                            return CalculationSymmetry.BilateralY;
                        case Photometry.Symmetry.BilateralPerpendicular:
                        case Photometry.Symmetry.Asymmetric:
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleLayout.EdgeSymmetrical2:
                    switch (source.ModifiedPhotometry.HorizontalSymmetry) {
                        case Photometry.Symmetry.Axial:
                        case Photometry.Symmetry.Quadrilateral:
                            return CalculationSymmetry.BilateralY;
                        case Photometry.Symmetry.Bilateral:
                            return !evenQuadrant ? CalculationSymmetry.BilateralY : CalculationSymmetry.Asymmetric;
                        case Photometry.Symmetry.BilateralPerpendicular:
                            return !evenQuadrant ? CalculationSymmetry.Asymmetric : CalculationSymmetry.BilateralY;
                        case Photometry.Symmetry.Asymmetric:
                        case Photometry.Symmetry.Invalid:
                        default:
                            return CalculationSymmetry.Asymmetric;
                    }
                case PoleLayout.CoreTemplate1:
                    // The single pole uses its arrangement's symmetry, turned by the pole rotation
                    // so the mirror axis follows the pole.
                    return RotateSymmetry(PoleArrangementSymmetry(source, arrangement, rotation, tilt), poleRotation);
                case PoleLayout.None:
                default:
                    return CalculationSymmetry.Asymmetric;
            }
        }

        /// <summary>
        /// Swaps BilateralX and BilateralY when the rotation falls in an even quadrant such as 90
        /// degrees; quadrant, antisymmetric and asymmetric symmetry are unchanged by the swap.
        /// </summary>
        private static CalculationSymmetry RotateSymmetry(CalculationSymmetry symmetry, double rotation) {
            bool evenQuadrant = Convert.ToInt32(1 - rotation / 90).IsEven();
            switch (symmetry) {
                case CalculationSymmetry.Quadrilateral:
                    return CalculationSymmetry.Quadrilateral;
                case CalculationSymmetry.BilateralX:
                    return !evenQuadrant ? CalculationSymmetry.BilateralX : CalculationSymmetry.BilateralY;
                case CalculationSymmetry.BilateralY:
                    return !evenQuadrant ? CalculationSymmetry.BilateralY : CalculationSymmetry.BilateralX;
                case CalculationSymmetry.Antisymmetric:
                    return CalculationSymmetry.Antisymmetric;
                case CalculationSymmetry.Asymmetric:
                default:
                    return CalculationSymmetry.Asymmetric;
            }
        }

        /// <summary>
        /// Set to int.MaxValue, so comparisons against the top list use its last entry.
        /// </summary>
        public int TopResultsCount {
            get => int.MaxValue;
        }

        public int MaximumResultsCount {
            get => int.MaxValue;
        }

        /// <summary>
        /// OptimizerResultsNodes tops its list up to this many nodes from weaker sources.
        /// </summary>
        public int MinimumResultsCount {
            get => 4;
        }

        /// <summary>
        /// Any non-negative score counts as greater than any negative one; two non-negative scores
        /// compare in reverse, so 3 is greater than 5; two negative scores compare failure
        /// magnitudes in reverse, so the smaller failure is greater. Sorted descending, this lists
        /// non-negative scores lowest first, then failures smallest first.
        /// </summary>
        private static int ResultComparison(Result a, Result b) {
            if (a.Score >= 0) {
                return b.Score >= 0 ? b.Score.CompareTo(a.Score) : 1;
            }
            else {
                return b.Score >= 0 ? -1 : Math.Abs(b.FailureScore.Value).CompareTo(Math.Abs(a.FailureScore.Value));
            }
        }

        public ImmutableArray<Result> Results {
            get => _Results;
        }

        public ImmutableArray<Result> OptimizerResults {
            // An empty computed list counts as not cached, so it is recalculated on every read
            // until it has entries.
            get => !_OptimizerResults.IsDefaultOrEmpty ? _OptimizerResults : _OptimizerResults = CalculateOptimizerResults();
        }

        public ImmutableArray<Result> CalculateOptimizerResults() {
            return OptimizerResultsNodes.Select(n => n.Result).ToImmutableArray();
        }

        public ImmutableArray<ContourFinder<Result>> OptimizerResultsNodes {
            get => !_OptimizerResultsNodes.IsDefaultOrEmpty ? _OptimizerResultsNodes : _OptimizerResultsNodes = CalculateOptimizerResultsNodes();
        }

        /// <summary>
        /// Ranks full, non-degenerate nodes from every optimizer: valid scores first, then nodes
        /// better than all their neighbors, then ResultComparer order. If fewer than
        /// MinimumResultsCount remain, invalid full nodes and then recalculated estimate nodes are
        /// added.
        /// </summary>
        public ImmutableArray<ContourFinder<Result>> CalculateOptimizerResultsNodes() {
            // Nodes from all optimizers are pooled, so the ranking crosses finder boundaries.
            var all = Optimizers.SelectMany(o => o.Data.Nodes.Values).ToImmutableArray();
            // Only these nodes count as neighbors in the local maximum test.
            var valid = all.Where(n => !n.IsDegenerate() && n.IsValid()).ToImmutableArray();
            // The first list already holds invalid full nodes, ranked after the valid ones.
            var results = all
                .Where(n => n.Result.CalculationType == CalculationType.Full)
                .Where(n => !n.IsDegenerate())
                .OrderByDescending(n => n.Result.ScoreIsValid)
                .ThenByDescending(n => IsLocalMaximum(n, valid))
                .ThenByDescending(n => n.Result, ResultComparer).ToList();
            // Invalid full nodes picked here may already be in the list; the DistinctBy at the end
            // drops such repeats by key.
            if (results.Count < MinimumResultsCount) {
                var degenerate = all
                    .Where(n => n.Result.CalculationType == CalculationType.Full)
                    .Where(n => !n.IsDegenerate() && !n.IsValid())
                    .OrderByDescending(n => n.Result, ResultComparer)
                    .Take(MinimumResultsCount - results.Count);
                results.AddRange(degenerate);
            }
            if (results.Count < MinimumResultsCount) {
                // Estimates that did not reach a valid score are recalculated as Full and stored
                // back into their node, so the node's result changes type as a side effect of
                // reading this list.
                var estimates = all
                    .Where(n => n.Result.CalculationType == CalculationType.Estimate)
                    .Where(n => !n.IsDegenerate() && !n.IsValid())
                    .OrderByDescending(n => n.Result, ResultComparer)
                    .Take(MinimumResultsCount - results.Count)
                    .Select(n => {
                        // Runs while AddRange enumerates; the second ordering needs every
                        // recalculation before it can sort.
                        n.Result = CalculateResult(n.Result.Key, CalculationType.Full);
                        return n;
                    })
                    .OrderByDescending(n => n.Result, ResultComparer);
                results.AddRange(estimates);
            }
            // Keeps the first node per key, so a node keeps its earliest and highest rank.
            return MoreEnumerable.DistinctBy(results, r => r.Key).ToImmutableArray();
        }

        /// <summary>
        /// True only for a valid node with at least one valid neighbor, all of which it beats.
        /// Neighbors are nodes within one resolution step on every axis, plus any node sharing two
        /// coordinates, however far away along the third axis.
        /// </summary>
        private bool IsLocalMaximum(ContourFinder<Result> node, IReadOnlyList<ContourFinder<Result>> validNodes) {
            if (!node.IsValid()) {
                return false;
            }
            var box = new AxisAlignedBoundingBox3(node.Key - node.Data.Resolution, node.Key + node.Data.Resolution);
            // The node itself is excluded by key, so equal keys never count as neighbors.
            var neighbors = validNodes.Where(n => n.Key != node.Key && (IsOrthogonal(n.Key, node.Key) || box.ContainsInclusiveFuzzy(n.Key)));
            return !neighbors.IsNullOrEmptyValrefen() && neighbors.All(n => node.IsBetter(n));
        }

        /// <summary>
        /// Exactly two coordinates equal within tolerance, meaning the points lie on one
        /// axis-parallel line; identical points match three times and return false.
        /// </summary>
        private bool IsOrthogonal(Vector3 a, Vector3 b) {
            var count = 0;
            if (a.X.AlmostEquals(b.X)) count++;
            if (a.Y.AlmostEquals(b.Y)) count++;
            if (a.Z.AlmostEquals(b.Z)) count++;
            return count == 2;
        }

        public ImmutableDictionary<Vector3, Result> ResultsLookup {
            get => _ResultsLookup;
        }

        public AxisAlignedBoundingBoxBinarySearch Tree { get; private set; }

        public ImmutableArray<ContourFinder<Result>> Optimizers { get; private set; }

        /// <summary>
        /// When positive, only the first optimizer runs and only this many steps, leaving the
        /// others untouched.
        /// </summary>
        public int StepCount { get; set; } = 0;

        /// <summary>
        /// Cancels the token of the current or last run; before any run the source is null and
        /// nothing happens.
        /// </summary>
        public void Cancel() {
            Cancellation?.Cancel();
        }

        public TimeSpan Duration => Watch.Elapsed;

        public Status CalculationStatus => _CalculationStatus;

        public int FullCalculationsCalculated => _FullCalculationsCount;

        public int CalculationsCalculated => _CalculationsCalculated;

        public int InternalValuesCalculated => _InternalValuesCalculated;

        /// <summary>
        /// Runs without progress reporting.
        /// </summary>
        public Task<Status> Calculate() {
            return Calculate(null);
        }

        /// <summary>
        /// Runs the search on a worker thread and returns the final status. Cancellation ends with
        /// Cancelled; any other exception sets Error and is rethrown wrapped, so the returned task
        /// faults rather than completing with Error.
        /// </summary>
        public async Task<Status> Calculate(IProgress<int> progress) {
            // Setup
            try {
                Progress = progress;
                InitializeCalculation();
                // Calculation
                await CalculationTask();

                // Complete
                FinalizeCalculation();
            }
            catch (OperationCanceledException) {
                // Raised by PLINQ's cancellation or a task cancelled before it starts.
                CancelCalculation();
            }
            catch (Exception e) {
                // This call throws, so the return below is not reached on this path.
                ErrorCalculation(e);
            }
            return CalculationStatus;
        }

        /// <summary>
        /// Only the calculations counter is zeroed; the full and internal counters carry over from
        /// earlier runs on this instance.
        /// </summary>
        private void InitializeCalculation() {
            _CalculationStatus = Status.Initializing;
            _CalculationsCalculated = 0;
            Watch.Restart();
        }

        /// <summary>
        /// A new token source per run, so a Cancel from a previous run does not affect this one;
        /// Task.Run observes the token only before the delegate starts.
        /// </summary>
        private async Task<bool> CalculationTask() {
            _CalculationStatus = Status.Calculating;
            Cancellation = new CancellationTokenSource();
            return await Task.Run(CalculateInternal, Cancellation.Token);
        }

        /// <summary>
        /// Runs every optimizer to completion, or the first for StepCount steps, and reports that
        /// each stored result is invalid or has a completed calculation.
        /// </summary>
        private bool CalculateInternal() {
            // Initialize
            ReportProgress(forceUpdate: true);

            // Create and validate region optimizers
            Optimizers = Optimizers.IsDefaultOrEmpty ? CreateOptimizers() : Optimizers;

            // Step mode processes a single optimizer sequentially, ignoring MultiThreaded.
            if (StepCount > 0) {
                Optimizers.First().ProcessSteps(StepCount);
            }
            else {
                if (Options.MultiThreaded) {
                    // Optimizers run in parallel and the token stops the query; a positive
                    // DegreeOfParallelism caps the threads.
                    var result = Optimizers.AsParallel().WithCancellation(Cancellation.Token);
                    if (Options.DegreeOfParallelism > 0) {
                        result = result.WithDegreeOfParallelism(Options.DegreeOfParallelism);
                    }
                    // ToList forces the lazy query to run every optimizer; the returned values are
                    // not kept.
                    result.Select(o => o.ProcessSteps(0)).ToList();
                }
                else {
                    Optimizers.Select(o => o.ProcessSteps(0)).ToList();
                }
            }
            ReportProgress(forceUpdate: true);
            // Forced reports bracket the run so the first and last counts always reach Progress.
            return _ResultsLookup.Values.All(r => r.IsInvalid || r.Calculation.CalculationStatus == DirectLightingCalculation.Status.Complete);
        }

        /// <summary>
        /// Turns the solution space box into a segment whose fixed axes are pinned by the layout:
        /// the template keeps X and Y at zero, and fixed pole spacings or area sizes collapse their
        /// axis to that value or step by it.
        /// </summary>
        private ImmutableArray<ContourFinder<Result>> CreateOptimizers() {
            var normal = Vector3.UnitZ;
            var resolution = ValidatedResolution;
            var origin = Vector3.Origin;
            var minimum = SolutionSpaceBox.Minimum;
            var maximum = SolutionSpaceBox.Maximum;

            switch (Layout.PoleLayout) {
                // The single pole has no spacing to search, so only height varies.
                case PoleLayout.CoreTemplate1:
                    minimum = minimum.WithX(0).WithY(0);
                    maximum = maximum.WithX(0).WithY(0);
                    break;
                case PoleLayout.CoreMirrored2:
                case PoleLayout.CoreSymmetrical2:
                case PoleLayout.EdgeMirrored2:
                case PoleLayout.EdgeSymmetrical2:
                    // With a multiple count the spacing becomes the X step, searching its
                    // multiples; otherwise X is pinned to exactly that spacing. Either way the
                    // normal becomes X, unless a later axis is also fixed.
                    if (Layout.PoleSpacing.X > 0) {
                        normal = Vector3.UnitX;
                        if (Layout.PoleSpacingMultiples.X > 0) {
                            resolution = resolution.WithX(Layout.PoleSpacing.X);
                        }
                        else {
                            minimum = minimum.WithX(Layout.PoleSpacing.X);
                            maximum = maximum.WithX(Layout.PoleSpacing.X);
                            resolution = resolution.WithX(Layout.PoleSpacing.X);
                        }
                    }
                    // A set area depth pins Y, since two-pole layouts take their depth from the
                    // layout rather than from spacing Y.
                    if (Layout.AreaSize.Y > 0) {
                        normal = Vector3.UnitY;
                        minimum = minimum.WithY(Layout.AreaSize.Y);
                        maximum = maximum.WithY(Layout.AreaSize.Y);
                        resolution = resolution.WithY(Layout.AreaSize.Y);
                    }
                    break;
                case PoleLayout.None:
                default:
                    // Four-pole layouts treat both X and Y spacing this way; a fixed Y overrides
                    // the X normal.
                    if (Layout.PoleSpacing.X > 0) {
                        normal = Vector3.UnitX;
                        if (Layout.PoleSpacingMultiples.X > 0) {
                            resolution = resolution.WithX(Layout.PoleSpacing.X);
                        }
                        else {
                            minimum = minimum.WithX(Layout.PoleSpacing.X);
                            maximum = maximum.WithX(Layout.PoleSpacing.X);
                            resolution = resolution.WithX(Layout.PoleSpacing.X);
                        }
                    }
                    if (Layout.PoleSpacing.Y > 0) {
                        normal = Vector3.UnitY;
                        if (Layout.PoleSpacingMultiples.Y > 0) {
                            resolution = resolution.WithY(Layout.PoleSpacing.Y);
                        }
                        else {
                            minimum = minimum.WithY(Layout.PoleSpacing.Y);
                            maximum = maximum.WithY(Layout.PoleSpacing.Y);
                            resolution = resolution.WithY(Layout.PoleSpacing.Y);
                        }
                    }
                    break;
            }

            // With one height, the Z step equals that height, which keeps the grid on that value.
            if (Layout.LuminaireHeightMinimum == Layout.LuminaireHeightMaximum) {
                resolution = resolution.WithZ(Layout.LuminaireHeightMaximum);
            }

            // Height grid aligned to the maximum height, so it is always a sampled key.
            origin = origin.WithZ(Layout.LuminaireHeightMaximum);
            return CreateOptimizers(new LineSegment3(minimum, maximum), normal, resolution, origin);
        }

        /// <summary>
        /// Number of varying axes decides the layout: a single finder on a point, one finder per
        /// point along a line, one finder over a plane, or one finder per slice along the normal.
        /// </summary>
        private ImmutableArray<ContourFinder<Result>> CreateOptimizers(LineSegment3 line, Vector3 normal, Vector3 resolution, Vector3 origin) {
            var directions = line.Direction.Values().Count(v => !v.AlmostEquals(0));
            switch (directions) {
                // Every axis is pinned, so one finder evaluates the single key.
                case 0:
                    return ImmutableArray.Create(new ContourFinder<Result>(line.P1, line.BoundingBox, Vector3.Origin, resolution, origin, GetResult, ResultIsValidSimple, ResultIsDegenerate, Result.Interpolate, ResultComparer));
                // One varying axis gives a finder per evenly spaced point, each with a box of just
                // that point. Heights 20 to 40 with step 5 give (40 - 20) / 5 + 1 = 5 finders at
                // 20, 25, 30, 35 and 40.
                case 1:
                    var limitIndex = line.Direction.MaximumComponent();
                    return GenerateSequence(line.P1[limitIndex], line.P2[limitIndex], Convert.ToInt32((line.P2[limitIndex] - line.P1[limitIndex]) / resolution[limitIndex]) + 1)
                        .Select(t => line.P1.With(limitIndex, t))
                        .Select(p => new ContourFinder<Result>(p, new AxisAlignedBoundingBox3(p, p), Vector3.Origin, resolution, origin,
                            GetResult, ResultIsValidSimple, ResultIsDegenerate, Result.Interpolate, ResultComparer)).ToImmutableArray();
                // Two varying axes give one finder over the whole plane, with its normal on the
                // axis of the smallest direction component.
                case 2:
                    return ImmutableArray.Create(new ContourFinder<Result>(line.P1, line.BoundingBox, Vector3.Origin.With(line.Direction.MinimumComponent(), 1), resolution, origin, GetResult, ResultIsValidSimple, ResultIsDegenerate, Result.Interpolate, ResultComparer));
                // All three axes vary: the box is cut into slices along the normal axis, using the
                // step and origin alignment, and each slice gets its own finder.
                case 3:
                default:
                    var limitIndex2 = normal.MaximumComponent();
                    var optimizers = GenerateSequence(line.P1[limitIndex2], line.P2[limitIndex2], resolution[limitIndex2], origin[limitIndex2])
                        .Select(t => line.P1.With(limitIndex2, t)).ToList();
                    // For a unit normal, (normal - 1) in absolute value is 1 on the other axes and
                    // 0 on the normal; with normal Z, (-1, -1, 0) becomes (1, 1, 0), so each slice
                    // spans X and Y at fixed height.
                    var direction = line.Direction * (normal - 1).AbsoluteValue();
                    return optimizers.Select(p => new LineSegment3(p, p + direction))
                        .Select(l => new ContourFinder<Result>(l.P1, l.BoundingBox, normal, resolution, origin, GetResult, ResultIsValidSimple, ResultIsDegenerate, Result.Interpolate, ResultComparer)).ToImmutableArray();
            }
        }

        /// <summary>
        /// Produces one result per key, choosing between template summation and direct calculation.
        /// Counters are updated in finally, so a key counts as calculated even when the calculation
        /// throws.
        /// </summary>
        private Result CalculateValue(Vector3 key) {
            var full0 = 0;
            var internals = 0;
            try {
                // Templates apply only when the key's spacing is a whole number of point spacings,
                // as the template grid has values only there.
                if (Layout.TemplateMode && Layout.PoleLayout != PoleLayout.CoreTemplate1 && TemplateCapable(key)) {
                    var initialResult = CalculateResultFromTemplate(key);
                    internals += initialResult.IsInvalid ? 0 : initialResult.Calculation.CalcPointsResults.Results.Sum(r => r.Values.Length);
                    full0++;
                    return initialResult;
                }
                else {
                    var estimate = CalculateResult(key, CalculationType.Estimate);
                    internals += estimate.IsInvalid ? 0 : estimate.Calculation.CalculationValuesCalculated;

                    // A cheap estimate that is neither valid nor almost valid ends the key there,
                    // so no full calculation is spent on it; the single-pole template always goes
                    // on to the full one.
                    if (!estimate.ScoreIsValid && !estimate.ScoreIsAlmostValid && Layout.PoleLayout != PoleLayout.CoreTemplate1) {
                        return estimate;
                    }
                    var initialResult = CalculateResult(key, CalculationType.Full);
                    internals += initialResult.IsInvalid ? 0 : initialResult.Calculation.CalculationValuesCalculated;
                    full0++;
                    return initialResult;
                }
            }
            finally {
                // One calculation, zero or one full result, and the values produced.
                UpdateProgress(1, full0, internals);
            }
        }

        /// <summary>
        /// Invalid keys get a result with no calculation. Otherwise the calculation runs on the
        /// symmetric part of the area and its values are mirrored to cover the whole area before
        /// scoring.
        /// </summary>
        private Result CalculateResult(Vector3 key, CalculationType type) {
            if (InvalidCalculation(key)) {
                return new Result(key, CalculationType.Invalid, null, this);
            }
            var calculation = CreateCalculation(key.ToVector2(), key.Z, type);
            // Reads the status only to force the calculation to run now, on this thread.
            _ = calculation.Calculate0().CalculationStatus;
            var quadrant = LayoutSymmetry(Source, Layout.PoleLayout, Layout.PoleRotation, Layout.PoleArrangement, Layout.LuminaireRotation, Layout.LuminaireTilt);
            var areaSize = AreaSize(calculation.Luminaires, key.ToVector2());
            // Uses the same symmetry as CreateCalcPoints, so mirrored points land where the
            // filtered ones were removed.
            var propogatedCalculation = CalcPointsSymmetryPropogation(calculation, quadrant, areaSize);
            return new Result(key, type, propogatedCalculation, this);
        }

        /// <summary>
        /// Builds a full result without a lighting calculation by adding each pole's precomputed
        /// template illuminance at each grid point. It covers the whole area directly, so no
        /// symmetry mirroring is needed, and the calculation object only carries the luminaires,
        /// definition and these results.
        /// </summary>
        private Result CalculateResultFromTemplate(Vector3 key) {
            var calculationKey = key.ToString();
            Vector2 spacing = key.ToVector2();
            double height = key.Z;
            var definitionSpacing = ValidatedPointSpacing;
            // The template for this height is fetched or built before the validity check.
            var template = GetLuminaireTemplate(height);
            if (InvalidCalculation(key)) {
                return new Result(key, CalculationType.Invalid, null, this);
            }
            var instances = CreateTemplateInstances(spacing, template);
            var luminaires = CreateLuminaires(Layout.PoleLayout, spacing, height, Layout.PoleRotation);
            Vector2 size = AreaSize(luminaires, spacing);
            var areaMax = size / 2;

            // Calc Points
            var indexXmin = template.CalculateIndexX(-areaMax.X);
            var indexXmax = template.CalculateIndexX(areaMax.X);
            var indexYmin = template.CalculateIndexY(-areaMax.Y);
            var indexYmax = template.CalculateIndexY(areaMax.Y);
            // All the calc templating only calculates at multiples of the point spacing (as only these values were calculated)
            // If the requested spacing was not a multiple, the loop is increased by one (to nearest multiple)
            if (indexXmin.IsOdd()) {
                indexXmin++;
            }
            if (indexYmin.IsOdd()) {
                indexYmin++;
            }

            var positions = new List<Vector3>();
            var values = new List<double>();

            // Loops include the maximum index, so points on the far boundary are kept, as in the
            // full grid.
            for (int x = indexXmin; x <= indexXmax; x += 2) {
                for (int y = indexYmin; y <= indexYmax; y += 2) {
                    Vector2 position = template.CalculatePosition(x, y);
                    positions.Add(position.ToVector3(0));
                    var total = 0.0;
                    for (int i = 0; i < instances.Length; i++) {
                        // Each pole instance reads its own shifted and rotated template at the
                        // same grid index.
                        var illuminance = instances[i].CalculateIlluminance(x, y);
                        total += illuminance;
                    }
                    values.Add(total);
                }
            }

            // One series holds every point in the order the loops produced them, matching the
            // value list index for index.
            var series = new SeriesGroup(new[] { new Series("Region_0", calculationKey, Metric.DirectIlluminance, positions, MeterAiming.Uniform, Vector3.UnitZ) });
            var results = new ResultGroup(new[] { new SeriesResult(values, calculationKey, "Region_0", calculationKey, Metric.DirectIlluminance) });

            var geometry = new SimpleGeometry(new Region3(new Surface3(Polygon3.CreateRectangle(size.X, size.Y, Vector3.Origin))));
            var options = new RegionOptions(definitionSpacing, new MeterAimingOptions(MeterAimingMode.HorizontalUp));
            var regionOptions = new SimpleOptions(options.WithOrigin(template.PointOrigin.ToVector3(0)).WithCenterPoints(false).WithIncludePointsOnBoundaries(true));
            var definition = new SimpleDefinition(calculationKey, calculationKey, null, Metric.DirectIlluminance, geometry, regionOptions);

            var definitions = new DefinitionGroup(new[] { definition });

            var calculation = new DirectLightingCalculation(calculationKey, luminaires, definitions, series, null,
                null, options: Options.CalculationOptions, intersectorOptions: Options.IntersectorOptions);
            // Values are attached directly, so the calculation is never run to produce them.
            calculation = calculation.WithCalcPointsResults(results);
            return new Result(key, CalculationType.Full, calculation, this);
        }

        /// <summary>
        /// Same pole positions and headings as CreateLuminaires, expressed as template offsets; the
        /// two must stay in step or template and direct results differ for the same key.
        /// </summary>
        private ImmutableArray<LuminaireTemplateInstance> CreateTemplateInstances(Vector2 spacing, LuminaireTemplate template) {
            var spacingHalf = spacing / 2;
            var poleRotation = Layout.PoleRotation;
            var layout = Layout.PoleLayout;
            switch (layout) {
                case PoleLayout.CoreMirrored4:
                    return ImmutableArray.Create(
                        new LuminaireTemplateInstance(template, new Vector2(-spacingHalf.X, -spacingHalf.Y), 0 + poleRotation),
                        new LuminaireTemplateInstance(template, new Vector2(spacingHalf.X, -spacingHalf.Y), 180 - poleRotation),
                        new LuminaireTemplateInstance(template, new Vector2(-spacingHalf.X, spacingHalf.Y), 0 - poleRotation),
                        new LuminaireTemplateInstance(template, new Vector2(spacingHalf.X, spacingHalf.Y), 180 + poleRotation));
                case PoleLayout.CoreSymmetrical4:
                    return ImmutableArray.Create(
                        new LuminaireTemplateInstance(template, new Vector2(-spacingHalf.X, -spacingHalf.Y), 0 + poleRotation),
                        new LuminaireTemplateInstance(template, new Vector2(spacingHalf.X, -spacingHalf.Y), 0 + poleRotation),
                        new LuminaireTemplateInstance(template, new Vector2(-spacingHalf.X, spacingHalf.Y), 0 + poleRotation),
                        new LuminaireTemplateInstance(template, new Vector2(spacingHalf.X, spacingHalf.Y), 0 + poleRotation));
                case PoleLayout.CoreMirrored2:
                    return ImmutableArray.Create(
                        new LuminaireTemplateInstance(template, new Vector2(-spacingHalf.X, 0), 0 + poleRotation),
                        new LuminaireTemplateInstance(template, new Vector2(spacingHalf.X, 0), 180 - poleRotation));
                case PoleLayout.CoreSymmetrical2:
                    return ImmutableArray.Create(
                        new LuminaireTemplateInstance(template, new Vector2(-spacingHalf.X, 0), 0 + poleRotation),
                        new LuminaireTemplateInstance(template, new Vector2(spacingHalf.X, 0), 0 + poleRotation));
                case PoleLayout.EdgeMirrored2:
                    var size = AreaSize(spacing) / 2;
                    return ImmutableArray.Create(
                        new LuminaireTemplateInstance(template, new Vector2(-spacingHalf.X, -size.Y), 90 + poleRotation),
                        new LuminaireTemplateInstance(template, new Vector2(spacingHalf.X, -size.Y), 90 - poleRotation));
                case PoleLayout.EdgeSymmetrical2:
                    var size2 = AreaSize(spacing) / 2;
                    return ImmutableArray.Create(
                        new LuminaireTemplateInstance(template, new Vector2(-spacingHalf.X, -size2.Y), 90 + poleRotation),
                        new LuminaireTemplateInstance(template, new Vector2(spacingHalf.X, -size2.Y), 90 + poleRotation));
                case PoleLayout.CoreTemplate1:
                    return ImmutableArray.Create(
                        new LuminaireTemplateInstance(template, new Vector2(0, 0), 0 + poleRotation));
                case PoleLayout.None:
                default:
                    throw new ArgumentOutOfRangeException(nameof(PoleLayout), Layout.PoleLayout, null);
            }
        }

        /// <summary>
        /// Exact test that spacing X and Y are whole multiples of the point spacing, with no
        /// tolerance. With spacing (5, 5), key (40, 25) gives (8, 5) and qualifies; (42, 25) does
        /// not.
        /// </summary>
        private bool TemplateCapable(Vector3 key) {
            var multiple = key.ToVector2() / ValidatedPointSpacing;
            return multiple == multiple.Round(0);
        }

        /// <summary>
        /// Rejects heights at or below zero, and for multi-pole layouts spacings too small to hold
        /// calculation points; the single-pole template is rejected only on height.
        /// </summary>
        private bool InvalidCalculation(Vector3 key) {
            if (key.Z <= 0) {
                return true;
            }
            switch (Layout.PoleLayout) {
                case PoleLayout.CoreMirrored4:
                case PoleLayout.CoreSymmetrical4:
                case PoleLayout.CoreMirrored2:
                case PoleLayout.CoreSymmetrical2:
                case PoleLayout.EdgeMirrored2:
                case PoleLayout.EdgeSymmetrical2:
                    // Spacing must exceed four resolution steps on both axes; with step 5, X = 20
                    // is rejected and 20.5 passes.
                    return key.X <= ValidatedResolution.X * 4 || key.Y <= ValidatedResolution.Y * 4;
                case PoleLayout.CoreTemplate1:
                    return false;
                case PoleLayout.None:
                default:
                    throw new ArgumentOutOfRangeException(nameof(PoleLayout), Layout.PoleLayout, null);
            }
        }

        /// <summary>
        /// Every result goes into the lookup, replacing any earlier one for the key; only full
        /// results with a valid score join the sorted list.
        /// </summary>
        private void AddResult(Vector3 key, Result result) {
            lock (UpdatingResultsThreadLock) {
                _ResultsLookup = _ResultsLookup.SetItem(key, result);
                if (result.CalculationType == CalculationType.Full && result.ScoreIsValid) {
                    // With MaximumResultsCount at int.MaxValue the length test passes, so every
                    // qualifying result is inserted.
                    if (_Results.Length < MaximumResultsCount || (ResultComparerReverse.Compare(result, _Results.Last()) <= 0)) {
                        // Binary search in ascending score order gives the insertion point; scores
                        // [2, 5, 9] and a new 6 give index 2 and [2, 5, 6, 9].
                        var index = _Results.BinarySearch(result, ResultComparerReverse).ToInsertionIndex();
                        _Results = _Results.Insert(index, result);
                        if (_Results.Length > MaximumResultsCount) {
                            _Results = _Results.RemoveAt(_Results.Length - 1);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Adapter for the ContourFinder delegate, turning its coordinate array into a key vector.
        /// </summary>
        private Result GetResult(ImmutableArray<double> key) {
            return GetResult(new Vector3(key));
        }

        /// <summary>
        /// Calculates only keys missing from the lookup; repeated requests for a key reuse the
        /// stored result.
        /// </summary>
        private Result GetResult(Vector3 key) {
            var result = ResultsLookup.GetValueOrDefaultValrefen(key);
            if (result == null) {
                result = CalculateValue(key);
                AddResult(key, result);
            }
            return result;
        }

        /// <summary>
        /// A valid score passes when no results exist yet; otherwise it must compare no greater
        /// than the entry at TopResultsCount, or the last entry when the list is shorter.
        /// </summary>
        private bool ResultIsValid(Result result) {
            if (!result.ScoreIsValid) {
                return false;
            }
            if (_Results.Length == 0) {
                return true;
            }
            var i = TopResultsCount;
            var worst = _Results.Length >= i ? _Results[i - 1] : _Results.Last();
            return ResultComparer.Compare(result, worst) <= 0;
        }

        private static bool ResultIsValidSimple(Result result) {
            return result.ScoreIsValid;
        }

        /// <summary>
        /// Null, invalid-type and degenerate-score results are all treated as degenerate by the
        /// finders.
        /// </summary>
        private bool ResultIsDegenerate(Result result) {
            return result == null || result.CalculationType == CalculationType.Invalid || result.ScoreIsDegenerate;
        }

        /// <summary>
        /// Stops timing so Duration holds the run's length.
        /// </summary>
        private void FinalizeCalculation() {
            Watch.Stop();
            _CalculationStatus = Status.Complete;
        }

        private void CancelCalculation() {
            Watch.Stop();
            _CalculationStatus = Status.Cancelled;
        }

        /// <summary>
        /// Status is set before the throw so it reads Error even though Calculate does not return
        /// normally.
        /// </summary>
        private void ErrorCalculation(Exception e) {
            Watch.Stop();
            _CalculationStatus = Status.Error;
            throw new Exception("Could not complete calculation.", e);
        }

        /// <summary>
        /// Counters are added atomically because optimizers call this from parallel threads.
        /// </summary>
        private void UpdateProgress(int valuesCalculated, int valuesCalculated0, int internalValuesCalculated) {
            Interlocked.Add(ref _CalculationsCalculated, valuesCalculated);
            Interlocked.Add(ref _FullCalculationsCount, valuesCalculated0);
            Interlocked.Add(ref _InternalValuesCalculated, internalValuesCalculated);
            ReportProgress();
        }

        /// <summary>
        /// Sends the calculation count at most once per ProgressUpdateInterval unless forced, so
        /// frequent updates from many threads do not flood the receiver.
        /// </summary>
        private void ReportProgress(bool forceUpdate = false) {
            if (Progress == null) {
                return;
            }
            lock (ReportingProgressThreadLock) {
                // Elapsed minus the last report time must exceed the interval; forced reports also
                // move the reference time forward.
                if (forceUpdate || Watch.Elapsed - Reported > Options.ProgressUpdateInterval) {
                    Progress.Report(CalculationsCalculated);
                    Reported = Watch.Elapsed;
                }
            }
        }


        /// <summary>
        /// Run state of the estimator; None is the default before any run.
        /// </summary>
        public enum Status {
            None,
            Initializing,
            Calculating,
            Error,
            Cancelled,
            Complete
        };
    }
}
