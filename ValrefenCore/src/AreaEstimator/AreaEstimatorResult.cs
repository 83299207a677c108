/*
 * Wraps one area-estimator Result for display and serialization, exposing pole spacing, mounting
 * height, luminaires, calc-point data, power density and contour data as data-contract members.
 * Most members read straight from the Result. Calc-point series and results, calculation area,
 * contour style and spatial map are built on first read and cached in fields. Isolines, their
 * labels, luminaire copies and insertion transforms are rebuilt on every read. The layout's
 * PoleLayout picks the branch in several members: CoreTemplate1 trims calc points below the
 * minimum illuminance, sums surface areas for the area, and builds a thresholded spatial map.
 */
using System;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Runtime.Serialization;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Photometry;

namespace Valrefen.Core.AreaEstimator;

[DebuggerDisplay("{Result.Key} {Result.CalculationType} {Score}")]
[DataContract(Namespace = "")]
[ImmutableObject(true)]
public class AreaEstimatorResult
{
    /// <summary>
    /// Set once by the constructor; nearly every member below derives its value from it.
    /// </summary>
    readonly Result Result;

    [DataMember]
    public readonly int CalculationDuration;

    private AreaEstimatorResult ShallowCopyWith(Action<AreaEstimatorResult> action)
    {
        var copy = (AreaEstimatorResult) MemberwiseClone();
        action(copy);
        return copy;
    }

    public AreaEstimatorResult(Result result, TimeSpan duration)
    {
       Result = result;
       CalculationDuration = Convert.ToInt32(duration.TotalMilliseconds);
    }

    /// <summary>
    /// Four-pole layouts use both X and Y of the key, two-pole layouts keep only X, and all others
    /// give the origin; e.g. key (100, 80, 25) gives (100, 80) for CoreMirrored4 and (100, 0) for
    /// EdgeSymmetrical2.
    /// </summary>
    [DataMember]
    public Vector2 PoleSpacing
    {
        get
        {
            switch (Result.Estimator.Layout.PoleLayout)
            {
                case PoleLayout.CoreSymmetrical4:
                case PoleLayout.CoreMirrored4:
                    return Result.Key.ToVector2();
                case PoleLayout.CoreSymmetrical2:
                case PoleLayout.CoreMirrored2:
                case PoleLayout.EdgeSymmetrical2:
                case PoleLayout.EdgeMirrored2:
                    return Result.Key.ToVector2().WithY(0);
                case PoleLayout.None:
                case PoleLayout.CoreTemplate1:
                default:
                    return Vector2.Origin;
            }
        }
    }

    /// <summary>
    /// The Z of the same key that supplies PoleSpacing, so key (100, 80, 25) gives 25.
    /// </summary>
    [DataMember]
    public double LuminaireHeight =>
        Result.Key.Z;

    [DataMember]
    public AxisAlignedBoundingBox3 BoundingBox =>
        SpatialMap.BoundingBox;

    /// <summary>
    /// X and Y extents of the spatial map's bounding box; the first read builds and caches the
    /// spatial map.
    /// </summary>
    [DataMember]
    public Vector2 AreaSize =>
        SpatialMap.BoundingBox.Extents.ToVector2();

    /// <summary>
    /// Copies of the calculation's luminaires whose source definitions are set to null, so the
    /// serialized luminaires carry no per-source definition; the copies are rebuilt on each read.
    /// </summary>
    [DataMember]
    public ImmutableArray<LuminaireInstance> Luminaires
    {
        get
        {
            var luminaires = from l in Result.Calculation.Luminaires
                select l.WithDefinition(
                    l.Definition.WithSources(
                        (from s in l.Definition.Sources
                        select s.WithDefinition(null)).ToImmutableArray()));

            return luminaires.ToImmutableArray();
        }
    }

    /// <summary>
    /// Rebuilds the pole arrangement from the estimator's source and layout settings on each read
    /// and returns the transform of each arranged source in order.
    /// </summary>
    [DataMember]
    public ImmutableArray<Transform3> LuminaireInsertionPointTransforms
    {
        get
        {
            var transforms = from ls in AreaEstimator
                    .CreatePoleArrangement(Result.Estimator.Source, Result.Estimator.Layout.PoleArrangement, Result.Estimator.Layout.LuminaireOffset, Result.Estimator.Source.LuminousShapeSize, Result.Estimator.Layout.LuminaireRotation, Result.Estimator.Layout.LuminaireTilt)
                    .Sources
                select ls.Transform;

            return transforms.ToImmutableArray();
        }
    }

    [DataMember]
    public DefinitionGroup CalcPointsDefinitions =>
        Result.Calculation.CalcPointsDefinitions;

    /// <summary>
    /// Fills both backing fields together, so the first read of either CalcPointsSeries or
    /// CalcPointsResults sets both.
    /// </summary>
    void CalculateSeriesAndResults()
    {
        SeriesGroup calcPointsSeries;

        // For each result try to intelligently remove data points below minimum illuminance.
        if (Result.Estimator.Layout.PoleLayout == PoleLayout.CoreTemplate1)
        {
            calcPointsSeries = Result.Calculation.CalcPointsSeries;
            // Each result is paired with the series FindSeries returns for it; the query is lazy
            // and is enumerated once by each of the two constructors below.
            var resultsAggre = from result in Result.Calculation.CalcPointsResults.Results
                select CalculateCalcPointsSeries(result, calcPointsSeries.FindSeries(result));

            _CalcPointsSeries = new SeriesGroup(resultsAggre.Select(m => m.Item1));
            _CalcPointsResults = new ResultGroup(resultsAggre.Select(m => m.Item2));
        }
        else
        {
            // Other layouts pass the calculation's series and results through untouched.
            _CalcPointsSeries = Result.Calculation.CalcPointsSeries;
            _CalcPointsResults = Result.Calculation.CalcPointsResults;
        }
    }

    (Series,SeriesResult) CalculateCalcPointsSeries(SeriesResult result, Series? series)
    {
        // The list holds indices whose value is at or above MinimumIlluminance, and those
        // positions and values are the ones kept; e.g. values 0.2, 1.5, 3 with minimum 1 keep
        // indices 1 and 2.
        var indicesToRemove = result.Values.IndicesWhere(v => v >= Result.Estimator.Layout.MinimumIlluminance).ToList();

        // When no value reaches the minimum, the series and result are returned as given rather
        // than emptied.
        var resultSeries = indicesToRemove.Count == 0 ? series : 
            series.WithPositions(
                indicesToRemove.Select(i => series.Positions[i]).ToImmutableArray());

        var optimizedResult = indicesToRemove.Count == 0 ? result :
            result.WithValues(
                indicesToRemove.Select(i => result.Values[i]).ToImmutableArray());

        return (resultSeries,optimizedResult);
    }

    [DataMember]
    public SeriesGroup CalcPointsSeries
    {
        get
        {
            // A null field means not yet computed.
            if (_CalcPointsSeries == null)
                CalculateSeriesAndResults();
            return _CalcPointsSeries;
        }
    }
    public SeriesGroup _CalcPointsSeries;

    [DataMember]
    public ResultGroup CalcPointsResults
    {
        get
        {
            if (_CalcPointsResults == null)
                CalculateSeriesAndResults();
            return _CalcPointsResults;
        }
    }
    public ResultGroup _CalcPointsResults;


    [DataMember]
    public Statistics IlluminanceStatistics =>
        Result.Statistics;

    [DataMember]
    public double LayoutWatts => Result.Calculation.Luminaires.Sum(l => l.TransformedSources.Sum(s => s.Definition.ModifiedPhotometry.InputWatts));

    /// <summary>
    /// Cached in a nullable field so the surface sum or bounding-box product runs once.
    /// </summary>
    [DataMember]
    public double CalculationArea => _CalculationArea ?? (_CalculationArea = CalculateCalculationArea()).Value;
    double? _CalculationArea;

    /// <summary>
    /// Non-template layouts use the bounding-box footprint, e.g. 200 by 100 gives 20000;
    /// CoreTemplate1 sums the areas of the spatial map's surfaces.
    /// </summary>
    double CalculateCalculationArea() => Result.Estimator.Layout.PoleLayout != PoleLayout.CoreTemplate1 ? (AreaSize.X * AreaSize.Y) : SpatialMap.Surfaces.Sum(s => s.Area);


    /// <summary>
    /// E.g. 4000 W over 20000 gives 0.2; a zero area gives infinity or NaN from double division.
    /// </summary>
    [DataMember]
    public double LightingPowerDensity => LayoutWatts / CalculationArea;

    [DataMember]
    public double Score =>
        Result.Score;

    public ContourStyle ContourStyle => _ContourStyle ?? (_ContourStyle = CreateContourStyle());
    ContourStyle _ContourStyle;

    /// <summary>
    /// Without configured contour values, builds a default style from the single result and then
    /// moves its levels to start at the minimum illuminance; otherwise uses the configured values.
    /// </summary>
    ContourStyle CreateContourStyle()
    {
        if (Result.Estimator.Display.ContourValues.IsNullOrEmptyValrefen())
        {
            // Single throws unless the calculation holds exactly one series and one result.
            var metric = Result.Calculation.CalcPointsSeries.Series.Single();
            var result = Result.Calculation.CalcPointsResults.Results.Single();

            // Try to intelligently remove data points way below minimum illuminance.
            var indicesToRemove = result.Values.IndicesWhere(v => v >= Result.Estimator.Layout.MinimumIlluminance * 0.5).ToList();

            var tweakedResult = indicesToRemove.Count == 0 ? result :
                result.WithValues(
                    indicesToRemove.Select(i => result.Values[i]).ToImmutableArray());

            var defaultCss = ContourStyles.CreateContourStyles(new[] {tweakedResult}, Result.Estimator.Layout.IlluminanceDisplayUnits, true);
            var defaultCs = defaultCss.Styles[Metric.DirectIlluminance];

            // MinimumIlluminance is held in footcandles and converted to display units to compare
            // with the contour levels.
            var minimum = ValrefenUnitConversion.ConvertUnits(Result.Estimator.Layout.MinimumIlluminance, Units.Footcandles,
                Result.Estimator.Layout.IlluminanceDisplayUnits);

            // If every default level is below the minimum there is nothing above it to keep, so
            // the default style is returned.
            if (defaultCs.ContourSettings.All(
                    s => s.Value < minimum))
            {
                return defaultCs;
            }

            // Levels above the minimum are kept, the minimum is added once, and all are converted
            // back to footcandles and sorted; e.g. display levels 0.5, 1, 2, 5 in footcandles with
            // minimum 1 become 1, 2, 5.
            var newContourSettings = 
                ContourSettings.CreateContourSettings(
                    ValueColorMap.ContoursFixedColorScheme(
                        defaultCs.ContourSettings
                            .Select(setting => setting.Value)
                            .Where(v => v > minimum)
                            .Append(minimum)
                            .Select(v => ValrefenUnitConversion.ConvertUnits(v, Result.Estimator.Layout.IlluminanceDisplayUnits, Units.Footcandles))
                            .OrderBy(v => v), 0d));

            return defaultCs.WithContourSettings(newContourSettings.ToImmutableArray());
        }

        // Each configured value becomes an enabled level with colour Color4(0, 0, 0, 1).
        return new ContourStyle(Result.Estimator.Display.ContourValues.Select(v => new ContourSettings(true, v, new Color4(0, 0, 0, 1))));
    }

    public SurfaceGeometry3 SpatialMap => _SpatialMap ?? (_SpatialMap = CreateSpatialMap());

    /// <summary>
    /// The backing field, not the property, is the data member, serialized under the name
    /// SpatialMap.
    /// </summary>
    [DataMember(Name = "SpatialMap")]
    SurfaceGeometry3 _SpatialMap;
    
    SurfaceGeometry3 CreateSpatialMap()
    {
        var definition = Result.Calculation.CalcPointsDefinitions.Definitions.Single();
        var series = Result.Calculation.CalcPointsSeries.Series.Single();
        var result = Result.Calculation.CalcPointsResults.Results.Single();

        // Only CoreTemplate1 passes the minimum illuminance, double.MaxValue and 2 to the creator;
        // other layouts use its shorter overload.
        if (Result.Estimator.Layout.PoleLayout == PoleLayout.CoreTemplate1)
        {
            return SpatialMapCreator.CreateSpatialMap(definition, series, result, Result.Estimator.Layout.MinimumIlluminance, double.MaxValue, 2);
        }
        else
        {
            return SpatialMapCreator.CreateSpatialMap(definition, series, result);
        }
    }

    /// <summary>
    /// Not cached: each read rebuilds the isolines from the contour style and spatial map.
    /// </summary>
    [DataMember]
    public ImmutableDictionary<double,ImmutableArray<LineString3>> Isolines =>
        CreateIsolines();

    ImmutableDictionary<double, ImmutableArray<LineString3>> CreateIsolines()
    {
        // The isoline levels are the values of the colour map built from ContourStyle at its
        // spatial-map opacity.
        ValueColorMap valueColors = ContourStyle.CreateColorMap(ContourStyle.SpatialMapOpacity);
        var isolineCreator = new IsolineCreator(SpatialMap);

        return isolineCreator.CreateIsolines(valueColors.Values);
    }

    [DataMember]
    public ImmutableDictionary<double, ImmutableArray<Vector3>> IsolineLabels =>
        CreateIsolineLabels();

    /// <summary>
    /// Reading Isolines here rebuilds them before the label positions are placed at the style's
    /// label density.
    /// </summary>
    ImmutableDictionary<double, ImmutableArray<Vector3>> CreateIsolineLabels()
    {
        return IsolineCreator.CreateLabelPositions(Isolines, ContourStyle.LabelDensity);
    }
}
