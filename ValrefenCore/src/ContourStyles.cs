/*
 * Keeps one ContourStyle per Metric and builds default styles for calculation results. Results are
 * converted to display units and grouped by metric. Levels are first stepped up by doubling from
 * the 5% value of the finite values above 0.01. When that gives fewer than three levels, an evenly
 * spaced fallback is used. Each level set becomes a fixed or interpolated color map, and only
 * metrics without a style get one, while a separate preset covers daylight metrics. Unit
 * conversion rebuilds every style with converted levels.
 */
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;
using Valrefen.Properties;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Export.Interop;

#pragma warning disable IDE0090

namespace Valrefen.Core;

[DataContract(Namespace = "")]
[ImmutableObject(true)]
public class ContourStyles : IEquatable<ContourStyles>
{
    /// <summary>
    /// The serialized map from metric to style. The constructor and the copy methods do not
    /// duplicate it, so it can be shared with the caller and with shallow copies.
    /// </summary>
    [DataMember(Name = "Styles")]
    private Dictionary<Metric, ContourStyle> _Styles;

    private int? _hashCodeCache;

    public ContourStyles() : this(styles: new()) { }

    public ContourStyles(Dictionary<Metric, ContourStyle> styles)
    {
        _Styles = styles;
    }

    /// <summary>
    /// MemberwiseClone copies the reference, so the copy and the original share one dictionary;
    /// editing Styles on either changes both.
    /// </summary>
    public ContourStyles ShallowCopy()
    {
        ContourStyles copy = (ContourStyles)MemberwiseClone();
        return copy;
    }    

    private ContourStyles ShallowCopyWith(Action<ContourStyles> action)
    {
        ContourStyles copy = (ContourStyles)MemberwiseClone();
        action(copy);
        return copy;
    }

    #region Properties

    /// <summary>
    /// If the field is null, for example after deserializing data with no Styles entry, the first
    /// read creates and stores an empty dictionary.
    /// </summary>
    public Dictionary<Metric, ContourStyle> Styles => _Styles ??= new();

    public ContourStyles WithStyles(Dictionary<Metric, ContourStyle> value)
    {
        return ShallowCopyWith(copy => copy._Styles = value);
    }

    #endregion Properties

    /// <summary>
    /// Each level is converted from the metric's display units under fromIlluminanceUnits to its
    /// display units under toIlluminanceUnits. New styles go into a new dictionary, and the other
    /// style settings carry over through WithContourSettings.
    /// </summary>
    public ContourStyles ConvertUnitsFromDisplayUnits(Units fromIlluminanceUnits, Units toIlluminanceUnits)
    {
        var dict = Styles.Select(i => new KeyValuePair<Metric, ContourStyle>(
            key: i.Key,
            value: i.Value.WithContourSettings(
                    i.Value.ContourSettings.Select(
                        s => s.WithValue(
                            ValrefenUnitConversion.ConvertUnits(s.Value, i.Key.DisplayUnits(fromIlluminanceUnits), i.Key.DisplayUnits(toIlluminanceUnits)
                            ))).ToImmutableArray())));
        return WithStyles(dict.ToDictionary(kvp => kvp.Key, kvp => kvp.Value));
    }

    /// <summary>
    /// Converts from each metric's own value units to display units; the daylight preset uses this
    /// to convert its value-unit maps.
    /// </summary>
    public ContourStyles ConvertUnitsFromValueUnits(Units toIlluminanceUnits)
    {
        var dict = Styles.Select(i => new KeyValuePair<Metric, ContourStyle>(
            key: i.Key,
            value: i.Value.WithContourSettings(
                    i.Value.ContourSettings.Select(
                        s => s.WithValue(
                            ValrefenUnitConversion.ConvertUnits(s.Value, i.Key.ValueUnits(), i.Key.DisplayUnits(toIlluminanceUnits)
                            ))).ToImmutableArray())));
        return WithStyles(dict.ToDictionary(kvp => kvp.Key, kvp => kvp.Value));
    }

    #region Generate styles
    /// <summary>
    /// Child metrics and metrics that already have a style are skipped. Existing entries are then
    /// added back unchanged, and the result replaces the dictionary on a copy of existing.
    /// </summary>
    public static ContourStyles CreateContourStyles(ContourStyles existing,
                                                    IEnumerable<SeriesResult> results,
                                                    Units illuminanceUnits,
                                                    bool fixedColorScheme)
    {
        var dict = CreateContourStyles(results.Where(r => !r.Metric.IsChild()).Where(r => !existing.Styles.ContainsKey(r.Metric)), illuminanceUnits, fixedColorScheme).Styles.Union(existing.Styles).ToDictionary(kvp => kvp.Key, kvp => kvp.Value);
        return existing.WithStyles(dict);
    }

    /// <summary>
    /// Levels are generated after the display-unit conversion, so they are in display units. Each
    /// metric group yields one style, and metrics with no usable levels are dropped rather than
    /// stored as null.
    /// </summary>
    public static ContourStyles CreateContourStyles(IEnumerable<SeriesResult> results, Units illuminanceUnits, bool fixedColorScheme)
    {
        var resultsRounded = results.Select(r => r.ConvertToDisplayUnits(illuminanceUnits));
        var groups = resultsRounded.GroupBy(r => r.Metric).ToDictionary(g => g.Key, g => CreateContourSettings(g, fixedColorScheme)).Where(x => x.Value is not null);
        return new(groups.ToDictionary(kvp => kvp.Key, kvp => kvp.Value!));
    }

    /// <summary>
    /// Returns null when no levels can be derived. Otherwise the levels get either the fixed scheme
    /// or one interpolated in long HSL, with smart scheme 1, isolines shown and the spatial map
    /// hidden.
    /// </summary>
    private static ContourStyle? CreateContourSettings(IEnumerable<SeriesResult> results, bool fixedColorScheme)
    {
        var values = CalculateDefaultValuesEuro(results);
        if (values.IsNullOrEmptyValrefen())
        {
            return null;
        }
        var contourSettings = fixedColorScheme ? ValueColorMap.ContoursFixedColorScheme(values, transparency: 0d) : ValueColorMap.ContoursInterpolatedColorScheme(values, Color4.InterpolationMode.HslLong, transparency: 0d);
        return new(ContourSettings.CreateContourSettings(contourSettings), smartColorScheme: 1, isolineVisible: true, spatialMapVisible: false);
    }

    private static SortedSet<double> CalculateDefaultValuesEuro(IEnumerable<SeriesResult> results)
    {
        var values = new SortedSet<double>();
        // Non-finite values and values at or below 0.01 are dropped. Keeping only positive values
        // also ensures the doubling loop below grows and ends.
        var ordered = results.SelectMany(x => x.Values).Where(x => x.IsFiniteNumber() && x > 0.01).Select(x => x).OrderBy(x => x).ToList();
        if (ordered.IsNullOrEmptyValrefen()) { return values; }

        // With one to three usable values, those values themselves, rounded and deduplicated,
        // become the levels.
        if (ordered.Count <= 3)
        {
            return new(ordered.Select(x => x.Round(DisplayPrecisionMode.Automatic)).Distinct());
        }

        const double ML = 2;

        // use the 5% value
        double value = ordered[Convert.ToInt32(0.05 * ordered.Count)];
        // end at the 85% value
        double maxValue = ordered[Convert.ToInt32(0.85 * ordered.Count)];
        // With 100 values, indices 5 and 85 are used. If those hold 10 and 100, levels come from
        // 10, 20, 40 and 80, each rounded up by CeilingNearestEuro.
        for (double v = value; v < maxValue; v *= ML)
        {
            values.Add(v.CeilingNearestEuro());
        }

        // With fewer than three distinct levels, for example when the 5% and 85% values are close,
        // this falls back to the original, unfiltered results.
        if (values.Count >= 3)
        {
            return values;
        }

        // if we get here, we didn't get enough so just use the old way
        return CalculateDefaultValues(results);
    }

    /// <summary>
    /// The step starts at FloorMagnitude of the value 90% into the sorted list, and the limit is
    /// CeilingNearest of that value by the step. Up to ten passes rebuild the list, doubling the
    /// step above seven levels and halving it below three; the last list is returned whatever its
    /// size.
    /// </summary>
    private static SortedSet<double> CalculateDefaultValues(IEnumerable<SeriesResult> results)
    {
        var values = new SortedSet<double>();

        var ordered = results.SelectMany(x => x.Values).Select(x => x).OrderBy(x => x).ToList();

        if (ordered.Count <= 3)
        {
            return new(ordered.Select(x => x.Round(DisplayPrecisionMode.Automatic)).Distinct());
        }

        int index = Convert.ToInt32(0.90 * ordered.Count); // exclude outliers
        // Four values give 0.9 × 4 = 3.6, which rounds to 4 and is clamped to the last index, 3.
        index = index.Bound(0, ordered.Count - 1);
        var upperIndex = ordered[index];
        var max = upperIndex.CeilingNearest(upperIndex.FloorMagnitude());

        var floorMagnitude = upperIndex.FloorMagnitude();

        var iter = 0;
        while (iter++ < 10 && (values.Count < 3 || values.Count > 7))
        {
            var s = floorMagnitude;
            values = new();
            // Levels are step, 2·step and so on, strictly below max. A max of five steps gives
            // four levels, which is accepted. A max of two steps gives one level, so the step
            // halves and the next pass gives three.
            while (s < max)
            {
                values.Add(s);
                s += floorMagnitude;
            }

            if (values.Count > 7)
            {
                floorMagnitude *= 2;
            }
            if (values.Count < 3)
            {
                floorMagnitude *= 0.5;
            }
        }
        return values;
    }

    /// <summary>
    /// Illuminance metrics share one map with scheme 3, autonomy metrics share another with scheme
    /// 2, and all show the spatial map with isolines hidden. AnnualDaylightExposure takes the map
    /// built with 250_000, and AnnualSunlightExposure the one built with 250.
    /// </summary>
    public static ContourStyles CreateContourStylesDaylightMetrics(Units illuminanceUnits)
    {
        var fixedIlluminanceColorMap = ValueColorMap.DefaultPseudoColor(0, 1_000, 0).Remap(5);
        var fixedDaylightAutonomyColorMap = ValueColorMap.ContoursBlueYellowRedColorScheme(new[] { 0, 1d }, 0d).Remap(11);
        var annualSunlightExposureColorMap = ValueColorMap.DefaultPseudoColor(0, 250_000, 0).Remap(5);
        var annualAverageLuminanceColorMap = ValueColorMap.DefaultPseudoColor(0, 250, 0).Remap(5);

        var dict = new Dictionary<Metric, ContourStyle>();
        // spatial map metrics
        dict[Metric.Illuminance] = new(ContourSettings.CreateContourSettings(fixedIlluminanceColorMap), 3, false, true);
        dict[Metric.AverageDaylightIlluminance] = new(ContourSettings.CreateContourSettings(fixedIlluminanceColorMap), 3, false, true);
        dict[Metric.MinimumDaylightIlluminance] = new(ContourSettings.CreateContourSettings(fixedIlluminanceColorMap), 3, false, true);
        dict[Metric.MaximumDaylightIlluminance] = new(ContourSettings.CreateContourSettings(fixedIlluminanceColorMap), 3, false, true);
        dict[Metric.BasicDaylightAutonomy] = new(ContourSettings.CreateContourSettings(fixedDaylightAutonomyColorMap), 2, false, true);
        dict[Metric.ContinuousDaylightAutonomy] = new(ContourSettings.CreateContourSettings(fixedDaylightAutonomyColorMap), 2, false, true);
        dict[Metric.MinimumDaylightAutonomy] = new(ContourSettings.CreateContourSettings(fixedDaylightAutonomyColorMap), 2, false, true);
        dict[Metric.MaximumDaylightAutonomy] = new(ContourSettings.CreateContourSettings(fixedDaylightAutonomyColorMap), 2, false, true);
        dict[Metric.UsefulDaylightAutonomySupplementary] = new(ContourSettings.CreateContourSettings(fixedDaylightAutonomyColorMap), 2, false, true);
        dict[Metric.UsefulDaylightAutonomy] = new(ContourSettings.CreateContourSettings(fixedDaylightAutonomyColorMap), 2, false, true);
        dict[Metric.UsefulDaylightAutonomyExcessive] = new(ContourSettings.CreateContourSettings(fixedDaylightAutonomyColorMap), 2, false, true);
        dict[Metric.AnnualDaylightExposure] = new(ContourSettings.CreateContourSettings(annualSunlightExposureColorMap), 3, false, true);
        dict[Metric.AnnualSunlightExposure] = new(ContourSettings.CreateContourSettings(annualAverageLuminanceColorMap), 3, false, true);
        // The preset maps are in value units and are converted to the rounded form of
        // illuminanceUnits.
        return new ContourStyles(dict).ConvertUnitsFromValueUnits(illuminanceUnits.ToRoundedIlluminanceUnits());
    }
    #endregion Generate styles

    #region Equality

    public override bool Equals(object? other)
    {
        if (ReferenceEquals(this, other))
        {
            return true;
        }
        if (other is null)
        {
            return false;
        }
        if (GetType() != other.GetType())
        {
            return false;
        }
        return Equals((ContourStyles)other);
    }

    /// <summary>
    /// Equality rests only on the style dictionaries, compared through
    /// MemberwiseSingleObjectComparer.
    /// </summary>
    public bool Equals(ContourStyles? other)
    {
        if (other is null)
        {
            return false;
        }
        var objectComparer = new MemberwiseSingleObjectComparer();
        if (!objectComparer.Equals(_Styles, other._Styles))
        {
            return false;
        }
        return true;
    }

    /// <summary>
    /// Every instance hashes to the same value built from 0, so equal collections always share a
    /// hash, and hashed lookups rely on Equals to tell them apart.
    /// </summary>
    public override int GetHashCode()
    {
        if (_hashCodeCache is not null)
        {
            return (int)_hashCodeCache;
        }
        _hashCodeCache = HashCodeCreator.Create(0);
        return (int)_hashCodeCache;
    }

    #endregion Equality
}
