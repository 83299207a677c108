/*
 * Turns calculation modes, metrics, statistics and suffixes into SharedParameter values. Each
 * overload builds a name that starts with "CalcPoints" and parses it against the enum. All typed
 * overloads pass their concatenated text to the single-suffix overload, which adds the prefix and
 * calls ParseEnumOrDefault with SharedParameter.None as the fallback. Two helpers turn display
 * strings into CalculationMode and Metric values the same way. Empty input, unmatched names and
 * exceptions are logged or fall back to the None member instead of reaching the caller.
 */
using Valrefen.Core;
using CalcPoints = Valrefen.Core.CalcPoints;
using System;

namespace Valrefen.Revit
{
    public class CalcPointsFamilyParameterManager
    {
        private CalcPointsFamilyParameterManager() { }

        private const string Prefix = "CalcPoints";

        /// <summary>
        /// Count ignores mode and metric, so it always resolves to "CalcPointsCount". Any other
        /// statistic joins the enum names, so a mode printed as Default gives "CalcPointsDefault"
        /// followed by the metric and statistic names.
        /// </summary>
        public static SharedParameter GetCalcPointsSharedParameter(
            CalculationMode mode, CalcPoints.Metric metric,
            StatisticType statistic)
        {
            try
            {
                if (statistic == StatisticType.Count)
                {
                    return GetCalcPointsSharedParameter($"{statistic}");
                }
                else
                {
                    return GetCalcPointsSharedParameter($"{mode}{
                        metric}{statistic}");
                }
            }
            catch (Exception e)
            {
                e.Log($"CalcPointsFamilyParameterManager." +
                    $"GetCalcPointsSharedParameter: Exception for mode '{mode
                    }', metric '{metric}', statistic '{statistic}'");
                return SharedParameter.None;
            }
        }

        /// <summary>
        /// Used for parameter names whose last part is free text rather than a StatisticType. A
        /// null or empty suffix is logged and returns None before any name is built.
        /// </summary>
        public static SharedParameter GetCalcPointsSharedParameter(
            CalculationMode mode, CalcPoints.Metric metric,
            string suffix)
        {
            if (string.IsNullOrEmpty(suffix))
            {
                ($"CalcPointsFamilyParameterManager." +
                    $"GetCalcPointsSharedParameter: suffix is null or empty " +
                    $"for mode '{mode}', metric '{metric
                    }', returning None").Log();
                return SharedParameter.None;
            }

            try
            {
                return GetCalcPointsSharedParameter(
                    $"{mode}{metric}{suffix}");
            }
            catch (Exception e)
            {
                e.Log($"CalcPointsFamilyParameterManager." +
                    $"GetCalcPointsSharedParameter: Exception for mode " +
                    $"'{mode}', metric '{metric}', suffix '{suffix}'");
                return SharedParameter.None;
            }
        }

        /// <summary>
        /// Leaves the mode out, so the name is "CalcPoints" plus the metric name plus the suffix.
        /// It suits parameters that do not differ by mode.
        /// </summary>
        public static SharedParameter GetCalcPointsSharedParameter(
            CalcPoints.Metric metric, string suffix)
        {
            if (string.IsNullOrEmpty(suffix))
            {
                ($"CalcPointsFamilyParameterManager." +
                    $"GetCalcPointsSharedParameter: suffix is null or empty " +
                    $"for metric '{metric}', returning None").Log();
                return SharedParameter.None;
            }

            try
            {
                return GetCalcPointsSharedParameter($"{metric}{suffix}");
            }
            catch (Exception e)
            {
                e.Log($"CalcPointsFamilyParameterManager." +
                    $"GetCalcPointsSharedParameter: Exception for metric " +
                    $"'{metric}', suffix '{suffix}'");
                return SharedParameter.None;
            }
        }

        /// <summary>
        /// Every other overload ends here, with the typed parts already flattened into one suffix.
        /// A name that matches no SharedParameter member gives whatever ParseEnumOrDefault returns
        /// for the None fallback.
        /// </summary>
        public static SharedParameter GetCalcPointsSharedParameter(
            string suffix)
        {
            if (string.IsNullOrEmpty(suffix))
            {
                ("CalcPointsFamilyParameterManager." +
                    "GetCalcPointsSharedParameter: suffix is null or empty, " +
                    "returning None").Log();
                return SharedParameter.None;
            }

            try
            {
                // Prefix is a non-empty constant, so the name always starts with "CalcPoints" no
                // matter which overload called.
                string name = Prefix + suffix;
                if (string.IsNullOrEmpty(name))
                {
                    ("CalcPointsFamilyParameterManager." +
                        "GetCalcPointsSharedParameter: name is null or empty " +
                        "for suffix '" + suffix + "', returning None").Log();
                    return SharedParameter.None;
                }
                SharedParameter param = SharedParameter.None;
                // The inner catch logs parse failures together with the full name. The outer catch
                // handles anything else, using the suffix in its log message.
                try
                {
                    param = name.ParseEnumOrDefault(SharedParameter.None);
                }
                catch (Exception e)
                {
                    e.Log($"{
                        "CalcPointsFamilyParameterManager." +
                        "GetCalcPointsSharedParameter: Exception parsing " +
                        "enum for name '" +
                        name}'");
                    return SharedParameter.None;
                }
                return param;
            }
            catch (Exception e)
            {
                e.Log("CalcPointsFamilyParameterManager." +
                    "GetCalcPointsSharedParameter: Exception for " +
                    "suffix '" + suffix + "'");
                return SharedParameter.None;
            }
        }

        /// <summary>
        /// "General Use" is a display label that maps to the member named Default. The null check
        /// with ?? applies only to that comparison. Every other value, null included, goes to
        /// ParseEnumOrDefault unchanged, with None as the fallback.
        /// </summary>
        public static CalculationMode ModeStringToEnum(string mode)
        {
            try
            {
                if ((mode ?? "") == "General Use")
                {
                    try
                    {
                        return "Default".ParseEnumOrDefault(
                            CalculationMode.None);
                    }
                    catch (Exception e)
                    {
                        e.Log("CalcPointsFamilyParameterManager." +
                            "ModeStringToEnum: Exception parsing " +
                            "'Default' enum");
                        return CalculationMode.None;
                    }
                }
                else
                {
                    try
                    {
                        return mode.ParseEnumOrDefault(CalculationMode.None);
                    }
                    catch (Exception e)
                    {
                        e.Log("CalcPointsFamilyParameterManager." +
                            "ModeStringToEnum: Exception parsing mode '" +
                            mode + "'");
                        return CalculationMode.None;
                    }
                }
            }
            catch (Exception e)
            {
                e.Log("CalcPointsFamilyParameterManager." +
                    "ModeStringToEnum: Unexpected exception for mode '" +
                    mode + "'");
                return CalculationMode.None;
            }
        }

        /// <summary>
        /// Removes spaces so that display text matches enum member names, for example "Daylight
        /// Factor" becomes "DaylightFactor" before it is parsed. Null or empty input is logged and
        /// returns None.
        /// </summary>
        public static CalcPoints.Metric MetricStringToEnum(string metric)
        {
            if (string.IsNullOrEmpty(metric))
            {
                ("CalcPointsFamilyParameterManager." +
                    "MetricStringToEnum: metric is null or empty, " +
                    "returning None").Log();
                return CalcPoints.Metric.None;
            }

            try
            {
                string cleanedMetric = null;
                try
                {
                    cleanedMetric = metric.Replace(" ", "");
                }
                catch (Exception e)
                {
                    e.Log("CalcPointsFamilyParameterManager." +
                        "MetricStringToEnum: Exception replacing spaces " +
                        "in metric '" + metric + "'");
                    return CalcPoints.Metric.None;
                }
                // Input made only of spaces, such as "   ", is empty after Replace, so it is
                // logged and returns None without being parsed.
                if (string.IsNullOrEmpty(cleanedMetric))
                {
                    ("CalcPointsFamilyParameterManager." +
                        "MetricStringToEnum: cleanedMetric is null or empty " +
                        "after Replace for metric '" + metric +
                         "', returning None").Log();
                    return CalcPoints.Metric.None;
                }
                try
                {
                    // Any text that does not match a Metric member gives whatever
                    // ParseEnumOrDefault returns for the None fallback.
                    return cleanedMetric.ParseEnumOrDefault(CalcPoints.Metric.None);
                }
                catch (Exception e)
                {
                    e.Log($"CalcPointsFamilyParameterManager." +
                        "MetricStringToEnum: Exception parsing enum for " +
                        "cleanedMetric '" + cleanedMetric + "'");
                    return CalcPoints.Metric.None;
                }
            }
            catch (Exception e)
            {
                e.Log("CalcPointsFamilyParameterManager." +
                    "MetricStringToEnum: Unexpected exception for metric '" +
                    metric + "'");
                return CalcPoints.Metric.None;
            }
        }
    }
}
