/*
 * Maps each StatisticType to the units its values carry, given the units of the measured quantity,
 * once for stored values and once for display.
 */
namespace Valrefen.Core;

using System.Collections.Frozen;

public static class StisticTypeExtensions
{
    /// <summary>
    /// True for the six statistics expressed in the measured quantity's own units; Spatial and
    /// every other type give false.
    /// </summary>
    public static bool HasUnderlyingValueUnits(this StatisticType type)
    {
        if (type == StatisticType.Minimum || type == StatisticType.Maximum ||
            type == StatisticType.Average || type == StatisticType.RangeMinimum ||
             type == StatisticType.RangeMaximum || type == StatisticType.StandardDeviation)
        {
            return true;
        }
        return false;
    }

    public static Units ValueUnits(this StatisticType type, Units units)
    {
        if (type == StatisticType.Minimum || type == StatisticType.Maximum ||
            type == StatisticType.Average || type == StatisticType.RangeMinimum ||
             type == StatisticType.RangeMaximum || type == StatisticType.StandardDeviation)
        {
            return units;
        }
        // Spatial is a Fraction here but a Percent in DisplayUnits, so these two methods agree on
        // every type except Spatial; the three lists of six types must stay in step.
        if(type == StatisticType.Spatial)
        {
            return Units.Fraction;
        }
        return Units.None;
    }

    public static Units DisplayUnits(this StatisticType type, Units units)
    {
        if (type == StatisticType.Minimum || type == StatisticType.Maximum ||
            type == StatisticType.Average || type == StatisticType.RangeMinimum ||
             type == StatisticType.RangeMaximum || type == StatisticType.StandardDeviation)
        {
            return units;
        }
        if(type == StatisticType.Spatial)
        {
            return Units.Percent;
        }
        return Units.None;
    }
}
