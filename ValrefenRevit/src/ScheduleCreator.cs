/*
 * Builds a Revit schedule view from a lighting results schedule definition. The constructor runs
 * one document transaction that creates a generic model schedule, names it, and adds a field for
 * each member that Members yields. Members yields descriptive columns first, then for each
 * calculation mode and metric the Calculated/Updated state columns and the statistic columns, then
 * room or space columns. SharedParameterId turns each shared parameter into an element id, and
 * AddField skips any member whose id is null or invalid.
 */
using Autodesk.Revit.DB;
using System.Runtime.Versioning;
using Valrefen.Core;
using Metric = Valrefen.Core.CalcPoints.Metric;

namespace Valrefen.Revit;

/// <summary>
/// Creates the schedule of a lighting results definition: a generic model schedule with a column
/// per shared parameter that holds a picked result, and the descriptive and room/space columns.
/// </summary>
[SupportedOSPlatform("windows")]
public class ScheduleCreator
{
    public ScheduleCreator(Document doc, LightingResultsScheduleDefinition definition)
    {
        Schedule = doc.InvokeTransaction(() =>
        {
            var schedule = ViewSchedule.CreateSchedule(doc, new ElementId(BuiltInCategory.OST_GenericModel));
            schedule.Name = definition.Name;
            // Fields are added in the order Members yields them, and that order becomes the column
            // order.
            foreach (var member in Members(doc, definition)) AddField(schedule, member);
            return schedule;
        }, $"Create schedule {definition.Name}", "Could not create schedule");
    }

    public ViewSchedule Schedule { get; }

    static void AddField(ViewSchedule schedule, ScheduleMemberDefinition member)
    {
        // A shared parameter not found in the document resolves to the invalid id, so its column
        // is dropped instead of failing the transaction.
        if (member.ParameterId == null || member.ParameterId == ElementId.InvalidElementId) return;
        var field = schedule.Definition.AddField(member.FieldType, member.ParameterId);
        if (!string.IsNullOrEmpty(member.Name)) field.ColumnHeading = member.Name;
        field.IsHidden = member.IsHidden;
    }

    static IEnumerable<ScheduleMemberDefinition> Members(Document doc, LightingResultsScheduleDefinition definition)
    {
        // Calculated and Updated are not columns of their own here; they become per-mode and
        // per-metric suffixes in the loop below.
        foreach (var field in SetFlags(definition.DescriptiveFields).Where(f => f is not (ScheduleDescriptiveFields.Calculated or ScheduleDescriptiveFields.Updated)))
        {
            var parameter = field switch
            {
                ScheduleDescriptiveFields.CalculationPointsName => SharedParameter.CalcPointsName,
                ScheduleDescriptiveFields.CalculationModes => SharedParameter.CalcPointsCalculationModes,
                ScheduleDescriptiveFields.Metrics => SharedParameter.CalcPointsMetrics,
                ScheduleDescriptiveFields.PointsCount => SharedParameter.CalcPointsCount,
                _ => SharedParameter.Undefined,
            };
            yield return new ScheduleMemberDefinition(field.ResourceDescription(), SharedParameterId(doc, parameter));
        }
        foreach (var mode in SetFlags(definition.CalculationModes))
            foreach (var metric in SetFlags(definition.Metrics))
            {
                // Example: with both state flags set, mode A and metric B give "A B Calculated"
                // and "A B Updated", ahead of that pair's statistic columns.
                foreach (var state in new[] { ScheduleDescriptiveFields.Calculated, ScheduleDescriptiveFields.Updated }.Where(f => definition.DescriptiveFields.HasFlag(f)))
                    yield return new ScheduleMemberDefinition($"{mode} {metric} {state}", SharedParameterId(doc, CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, state.ToString())));
                foreach (var statistic in SetFlags(definition.StatisticTypes))
                    yield return new ScheduleMemberDefinition($"{mode} {metric} {statistic}", SharedParameterId(doc, CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, statistic)));
            }
        foreach (var parameter in SetFlags(definition.RoomSpaceParameters))
        {
            var id = parameter switch
            {
                RoomSpaceParameters.RoomName or RoomSpaceParameters.SpaceName => new ElementId(BuiltInParameter.ROOM_NAME),
                RoomSpaceParameters.RoomNumber or RoomSpaceParameters.SpaceNumber => new ElementId(BuiltInParameter.ROOM_NUMBER),
                _ => ElementId.InvalidElementId,
            };
            // The room and space name and number flags share the same built-in parameters, and the
            // field type decides whether the room or the space value is read.
            var fieldType = parameter is RoomSpaceParameters.RoomName or RoomSpaceParameters.RoomNumber ? ScheduleFieldType.Room : ScheduleFieldType.Space;
            yield return new ScheduleMemberDefinition(parameter.ResourceDescription(), id, null, false, HorizontalAlignmentStyle.Left, null, fieldType);
        }
    }

    static ElementId SharedParameterId(Document doc, SharedParameter parameter)
    {
        try
        {
            return SharedParameterElement.Lookup(doc, SharedParameterGuids.Guid(parameter))?.Id ?? ElementId.InvalidElementId;
        }
        catch (KeyNotFoundException)
        {
            // Parameters with no GUID entry, such as Undefined, land here and their columns are
            // skipped.
            return ElementId.InvalidElementId;
        }
    }

    /// <summary>
    /// v &amp; (v - 1) == 0 keeps only single-bit values. For a flags type with 1, 2 and 3, a value
    /// of 3 yields 1 and 2 but not the combined 3, and 0 never counts as set.
    /// </summary>
    static IEnumerable<T> SetFlags<T>(T value) where T : struct, Enum =>
        Enum.GetValues(typeof(T)).Cast<T>().Where(f => { var v = Convert.ToUInt64(f); return v != 0 && (v & (v - 1)) == 0 && value.HasFlag(f); }).Distinct();
}
