using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Threading;
using System.Windows.Forms;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;

namespace Valrefen.Helios
{
    /// <summary>
    /// Finds a luminaire layout for a room that meets a criterion: an illumination target, a
    /// luminaire count or a lighting power density. Layouts are estimated from calculated ones:
    /// the calc-point value grows by the same amount for each luminaire added to the light already
    /// there. A calculation places the layout's luminaires in a copy of the environment's world and
    /// runs it through Helios.
    /// </summary>
    [DataContract(Namespace = "")]
    public class LuminaireLayoutAssistant : IEquatable<LuminaireLayoutAssistant>
    {
        private const int EstimatedResultsCount = 3;

        [DataMember(Name = "Info")]
        private LuminaireLayoutAssistantInfo _Info;
        [DataMember(Name = "Criteria")]
        private LuminaireLayoutAssistantCriteria _Criteria;
        [DataMember(Name = "LayoutSettings")]
        private RegionLayout _LayoutSettings;
        [DataMember(Name = "SelectedResult")]
        private LuminaireLayoutAssistantResult _SelectedResult;
        [DataMember(Name = "CalculatedResults")]
        private ImmutableList<LuminaireLayoutAssistantResult> _CalculatedResults;
        [DataMember(Name = "SupplementalValue")]
        private double _SupplementalValue;
        // The estimates of this state, kept so that each read gives the same results, the selected one
        // among them; a copy drops them, unless only the selection changes.
        private IReadOnlyList<LuminaireLayoutAssistantResult> _EstimatedResults;

        /// <summary>
        /// The session that calculates layouts; the viewer sets it before the first calculation.
        /// </summary>
        public static HeliosStandalone Helios { get; set; }

        public LuminaireLayoutAssistant()
            : this(new LuminaireLayoutAssistantInfo(), new LuminaireLayoutAssistantCriteria(), new RegionLayout())
        {
        }

        public LuminaireLayoutAssistant(LuminaireLayoutAssistantInfo info, LuminaireLayoutAssistantCriteria criteria, RegionLayout layoutSettings)
        {
            _Info = info;
            _Criteria = criteria;
            _LayoutSettings = layoutSettings;
            _CalculatedResults = ImmutableList<LuminaireLayoutAssistantResult>.Empty;
        }

        /// <summary>
        /// A test assistant, for a viewer opened on an environment without a saved one: a 2 x 4
        /// luminaire laid out in the test region, with the criteria the add-in starts with.
        /// </summary>
        public static LuminaireLayoutAssistant Test(string environmentFilePath) => new LuminaireLayoutAssistant(
            new LuminaireLayoutAssistantInfo(environmentFilePath, null, null, null, null, null, false),
            new LuminaireLayoutAssistantCriteria(Metric.Illuminance),
            new RegionLayout(Region3.TestRegion(), new Region3(new Surface3(Polygon3.CreateRectangle(2, 4, Vector3.Origin))), Vector3.Origin, 0, null, new Criterion(6, CriterionMode.Target, StatisticType.Count, Metric.Quantity, Units.Unitless), new RectangularLayout(), 0, 0, 0, null, StaggerSpacing.None, RegionLayoutCalculationDepth.Default));

        private LuminaireLayoutAssistant ShallowCopyWith(Action<LuminaireLayoutAssistant> action)
        {
            var copy = (LuminaireLayoutAssistant)MemberwiseClone();
            copy._EstimatedResults = null;
            action(copy);
            return copy;
        }

        public LuminaireLayoutAssistantInfo Info => _Info;

        public LuminaireLayoutAssistantCriteria Criteria => _Criteria;
        public LuminaireLayoutAssistant WithCriteria(LuminaireLayoutAssistantCriteria value) => ShallowCopyWith(copy => copy._Criteria = value);

        public RegionLayout LayoutSettings => _LayoutSettings;
        public LuminaireLayoutAssistant WithLayoutSettings(RegionLayout value) => ShallowCopyWith(copy => copy._LayoutSettings = value);

        public LuminaireLayoutAssistantResult SelectedResult => _SelectedResult;
        public LuminaireLayoutAssistant WithSelectedResult(LuminaireLayoutAssistantResult value) => ShallowCopyWith(copy => (copy._SelectedResult, copy._EstimatedResults) = (value, _EstimatedResults));
        public LuminaireLayoutAssistant WithSelectedResultBestEstimate() => WithSelectedResult(BestEstimate);

        public ImmutableList<LuminaireLayoutAssistantResult> CalculatedResults => _CalculatedResults ?? ImmutableList<LuminaireLayoutAssistantResult>.Empty;

        /// <summary>
        /// The latest calculated layout.
        /// </summary>
        public LuminaireLayoutAssistantResult CalculatedResult => CalculatedResults.LastOrDefault();

        /// <summary>
        /// The calc-point value without any of the layout's luminaires.
        /// </summary>
        public double SupplementalValue => _SupplementalValue;

        /// <summary>
        /// What one luminaire adds to the calc-point value, from the latest calculated layout.
        /// </summary>
        public double ValuePerLuminaire
        {
            get
            {
                var calculated = CalculatedResults.LastOrDefault(r => r.LuminaireCount > 0);
                return calculated == null ? 0 : (calculated.Result - SupplementalValue) / calculated.LuminaireCount;
            }
        }

        private double LayoutArea => LayoutSettings?.Boundary?.Area ?? 0;

        /// <summary>
        /// The luminaire count that meets the chosen criterion.
        /// </summary>
        public double TargetLuminaireCount
        {
            get
            {
                switch (Criteria.Type)
                {
                    case LuminaireLayoutAssistantCriterionType.LuminaireCount:
                        return Criteria.LuminaireCount.TargetValue;
                    case LuminaireLayoutAssistantCriterionType.LightingPowerDensity:
                        return Info.Luminaire.InputWatts > 0 ? Criteria.LightingPowerDensity.TargetValue * LayoutArea / Info.Luminaire.InputWatts : 0;
                    default:
                        return ValuePerLuminaire > 0 ? Math.Max(0, (Criteria.Primary.TargetValue - SupplementalValue) / ValuePerLuminaire) : 0;
                }
            }
        }

        /// <summary>
        /// The layouts closest to the target count, best first, with their estimated results.
        /// </summary>
        public IReadOnlyList<LuminaireLayoutAssistantResult> EstimatedResults
        {
            get
            {
                if (LayoutSettings == null)
                    return new List<LuminaireLayoutAssistantResult>();
                var layout = LayoutSettings.WithItemCount((LayoutSettings.ItemCount ?? new Criterion()).WithTargetValue(Math.Round(TargetLuminaireCount)));
                return _EstimatedResults ??= layout.FindTheBestResults(EstimatedResultsCount).Select(Estimate).ToList();
            }
        }

        public LuminaireLayoutAssistantResult BestEstimate => EstimatedResults.FirstOrDefault();

        /// <summary>
        /// The estimated result of a layout. The confidence is 1 for as many luminaires as a
        /// calculated layout and falls with the relative difference from the nearest one.
        /// </summary>
        public LuminaireLayoutAssistantResult Estimate(RegionLayoutResult layout)
        {
            double count = layout.ValidItems.Count;
            double confidence = CalculatedResults.IsEmpty
                ? 0
                : CalculatedResults.Max(r => 1 / (1 + Math.Abs(count - r.LuminaireCount) / Math.Max(1, r.LuminaireCount)));
            return new LuminaireLayoutAssistantResult(confidence, SupplementalValue + count * ValuePerLuminaire, count, LightingPowerDensity(count), layout);
        }

        private double LightingPowerDensity(double count) => LayoutArea > 0 ? count * Info.Luminaire.InputWatts / LayoutArea : 0;

        /// <summary>
        /// Runs the first calculations: the room without the layout when other light is in it,
        /// then the initial layout. Selects the best estimate.
        /// </summary>
        public LuminaireLayoutAssistant InitializeCalculatedResults()
        {
            var assistant = this;
            if (Info.IncludesSupplementalLight)
            {
                var supplemental = assistant.Calculate(new RegionLayoutResult());
                assistant = supplemental.ShallowCopyWith(copy =>
                {
                    copy._SupplementalValue = supplemental.CalculatedResult?.Result ?? 0;
                    copy._CalculatedResults = ImmutableList<LuminaireLayoutAssistantResult>.Empty;
                });
            }
            assistant = assistant.Calculate(LayoutSettings.Result);
            return assistant.WithSelectedResultBestEstimate();
        }

        /// <summary>
        /// Calculates a layout: writes the environment's world with a luminaire at each layout
        /// item, calculates it with Helios and keeps its calc-point statistics as the result, in
        /// the units the viewer's form holds its illumination values in (lux, or per square meter).
        /// </summary>
        public LuminaireLayoutAssistant Calculate(RegionLayoutResult layout)
        {
            var index = CalculatedResults.Count;
            var worldFilePath = WriteLayoutWorld(layout, index);
            if (worldFilePath == null || Helios == null || !Helios.OpenOrLoadEnvironment(Path.ChangeExtension(worldFilePath, ".env"), true))
                return this;

            Helios.Calculate();
            while (Helios.Calculation.ControlState == CalculationControlState.InProgress || Helios.Calculation.ControlState == CalculationControlState.Paused)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
            if (Helios.Calculation.ControlState == CalculationControlState.Canceled)
                return this;
            Helios.SaveEnvironment();

            var criterion = Criteria.Primary;
            var results = Helios.CalcPointsResults?.Results
                .Where(r => r.Metric == criterion.Metric)
                .Where(r => Info.CalcPointsIds == null || Info.CalcPointsIds.IsEmpty || Info.CalcPointsIds.Contains(r.DefinitionId))
                .Select(r => r.ConvertToDisplayUnits(Units.Lux))
                .ToList() ?? new List<SeriesResult>();
            var statistics = new Statistics(results);
            double count = layout.ValidItems.Count;
            var result = new LuminaireLayoutAssistantResult(1, statistics.Value(criterion.Statistic), count, LightingPowerDensity(count), layout, worldFilePath, statistics);
            return ShallowCopyWith(copy =>
            {
                copy._CalculatedResults = CalculatedResults.Add(result);
                copy._SelectedResult = result;
            });
        }

        /// <summary>
        /// Writes "&lt;environment&gt;.layout&lt;index&gt;.wld" and its .env beside the
        /// environment; null if the environment's world can't be read.
        /// </summary>
        private string WriteLayoutWorld(RegionLayoutResult layout, int index)
        {
            var environmentWorld = Path.ChangeExtension(Info.EnvironmentFilePath ?? "", ".wld");
            if (!File.Exists(environmentWorld))
                return null;
            var world = HeliosWorld.ParseFile(environmentWorld);
            // The sample luminaire's entity stands unrotated at the insertion point; each item
            // turns it about that point by the item's rotation (degrees) and moves it in plan.
            var insertion = LayoutSettings.ItemInsertionPoint;
            foreach (var item in layout.ValidItems)
            {
                var angle = item.Rotation * Math.PI / 180;
                var turned = new Vector3(insertion.X * Math.Cos(angle) - insertion.Y * Math.Sin(angle), insertion.X * Math.Sin(angle) + insertion.Y * Math.Cos(angle), insertion.Z);
                var entity = new HeliosEntity
                {
                    FileName = Info.LuminaireEntityFileName,
                    GroupId = "LayoutAssistant",
                    IsLuminaire = true,
                    RaytraceDirectIllumination = Info.Luminaire.RaytraceDirectIllumination,
                    SourceColorFactors = Info.Luminaire.SourceColorFactors.ToList()
                };
                entity.SetTransform(new Vector3(1.0, 1.0, 1.0), new Vector3(0.0, 0.0, item.Rotation), new Vector3(item.Position.X, item.Position.Y, insertion.Z) - turned);
                world.Entities.Add(entity);
            }
            var worldFilePath = Path.ChangeExtension(environmentWorld, $".layout{index}.wld");
            if (!world.WriteWorldFileOnly(worldFilePath))
                return null;
            File.WriteAllText(Path.ChangeExtension(worldFilePath, ".env"), Path.GetFileName(worldFilePath) + System.Environment.NewLine);
            return worldFilePath;
        }

        public bool Equals(LuminaireLayoutAssistant other)
        {
            if (ReferenceEquals(this, other))
                return true;
            if (other is null)
                return false;

            var comparer = new MemberwiseSingleObjectComparer();
            return comparer.Equals(_Info, other._Info)
                && comparer.Equals(_Criteria, other._Criteria)
                && comparer.Equals(_LayoutSettings, other._LayoutSettings)
                && comparer.Equals(_SelectedResult, other._SelectedResult)
                && CalculatedResults.SequenceEqual(other.CalculatedResults)
                && _SupplementalValue == other._SupplementalValue;
        }

        public override bool Equals(object obj) => Equals(obj as LuminaireLayoutAssistant);

        public override int GetHashCode() => HashCodeCreator.Create(new[] { _Info?.GetHashCode() ?? 0, _Criteria?.GetHashCode() ?? 0, _LayoutSettings?.GetHashCode() ?? 0 });
    }
}
