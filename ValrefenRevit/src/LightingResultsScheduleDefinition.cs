/*
 * Describes which calc point results a lighting schedule lists and builds its default name from
 * the chosen flags. The constructor stores the selections before naming, and WithName returns a
 * renamed copy, leaving the original unchanged.
 */
using Valrefen.Core;
using Metric = Valrefen.Core.CalcPoints.Metric;

namespace Valrefen.Revit;

/// <summary>
/// What a lighting results schedule lists: the calc points results of the modes, metrics and
/// statistics picked, with descriptive and room/space columns.
/// </summary>
public class LightingResultsScheduleDefinition
{
    public LightingResultsScheduleDefinition(CalculationMode calculationModes, Metric metrics, StatisticType statisticTypes, ScheduleDescriptiveFields descriptiveFields, RoomSpaceParameters roomSpaceParameters)
    {
        CalculationModes = calculationModes;
        Metrics = metrics;
        StatisticTypes = statisticTypes;
        DescriptiveFields = descriptiveFields;
        RoomSpaceParameters = roomSpaceParameters;
        // Runs last because the name is built from CalculationModes and Metrics, which must
        // already be set.
        Name = CreateScheduleName(this);
    }

    public string Name { get; private set; }

    public CalculationMode CalculationModes { get; }

    public Metric Metrics { get; }

    public StatisticType StatisticTypes { get; }

    public ScheduleDescriptiveFields DescriptiveFields { get; }

    public RoomSpaceParameters RoomSpaceParameters { get; }

    public LightingResultsScheduleDefinition WithName(string value)
    {
        var copy = (LightingResultsScheduleDefinition)MemberwiseClone();
        copy.Name = value;
        return copy;
    }

    /// <summary>
    /// "&lt;product&gt; Results - &lt;modes&gt; - &lt;metrics&gt;", from the flags picked.
    /// </summary>
    public static string CreateScheduleName(LightingResultsScheduleDefinition definition) =>
        string.Join(" - ", new[] { $"{ApplicationData.ProductNameId} Results", Flags(definition.CalculationModes), Flags(definition.Metrics) }.Where(s => s.Length > 0));

    /// <summary>
    /// Keeps only non-zero, single-bit members that are set in value, so combined members are
    /// skipped; names come in ascending value order.
    /// </summary>
    static string Flags<T>(T value) where T : Enum =>
        string.Join(", ", Enum.GetValues(typeof(T)).Cast<T>().Where(f => Convert.ToUInt64(f) != 0 && IsSingleBit(Convert.ToUInt64(f)) && value.HasFlag(f)).Select(f => f.ToString()));

    /// <summary>
    /// Clearing the lowest set bit leaves zero only for powers of two: 4 &amp; 3 is 0, but 6 &amp;
    /// 5 is 4.
    /// </summary>
    static bool IsSingleBit(ulong v) => (v & (v - 1)) == 0;
}
