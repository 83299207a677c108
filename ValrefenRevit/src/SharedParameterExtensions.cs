/*
 * Reports whether a SharedParameter value belongs to a fixed set of retired parameters, by
 * checking it against one hard-coded array of 46 entries.
 */
using System;
using System.Linq;

namespace Valrefen.Revit
{
    public static class SharedParameterExtensions
    {
        /// <summary>
        /// Returns true only for values listed in the array below; every other SharedParameter
        /// value returns false. For example, LuminairePhotometricOffsetX returns true even though
        /// its name lacks the Obsolete prefix.
        /// </summary>
        public static bool IsObsolete(this SharedParameter parameter)
        {
            // The array is rebuilt on each call. Blank lines split it into the project version
            // entry, eight photometric offsets, seven offset expressions, seventeen old calc point
            // settings, nine old calc point results, and four luminaire values. Adding or removing
            // a value here changes the answer for every caller at once.
            var obsoleteParameters = new[]
            {
                SharedParameter.ObsoleteElumToolsProjectVersion,

                SharedParameter.LuminairePhotometricOffsetFromOrigin,
                SharedParameter.LuminairePhotometricOffsetX,
                SharedParameter.LuminairePhotometricOffsetY,
                SharedParameter.LuminairePhotometricOffsetZ,
                SharedParameter.LuminairePhotometricOffsetOrient,
                SharedParameter.LuminairePhotometricOffsetTilt,
                SharedParameter.LuminairePhotometricOffsetRoll,
                SharedParameter.LuminairePhotometricOffsetSpin,

                SharedParameter.LuminairePhotometricOffsetExpressionX,
                SharedParameter.LuminairePhotometricOffsetExpressionY,
                SharedParameter.LuminairePhotometricOffsetExpressionZ,
                SharedParameter.LuminairePhotometricOffsetExpressionOrient,
                SharedParameter.LuminairePhotometricOffsetExpressionTilt,
                SharedParameter.LuminairePhotometricOffsetExpressionRoll,
                SharedParameter.LuminairePhotometricOffsetExpressionSpin,

                SharedParameter.ObsoleteCalcPointsEnabled,
                SharedParameter.ObsoleteCalcPointsStatus,
                SharedParameter.ObsoleteCalcPointsUpdated,
                SharedParameter.ObsoleteCalcPointsName,
                SharedParameter.ObsoleteCalcPointsMetric,
                SharedParameter.ObsoleteCalcPointsSpacingU,
                SharedParameter.ObsoleteCalcPointsSpacingV,
                SharedParameter.ObsoleteCalcPointsOffsetU,
                SharedParameter.ObsoleteCalcPointsOffsetV,
                SharedParameter.ObsoleteCalcPointsGridOffset,
                SharedParameter.ObsoleteCalcPointsWorkplaneHeight,
                SharedParameter.ObsoleteCalcPointsRotation,
                SharedParameter.ObsoleteCalcPointsCenter,
                SharedParameter.ObsoleteCalcPointsIncludePointsInHoles,
                SharedParameter.ObsoleteCalcPointsMeterAiming,
                SharedParameter.ObsoleteCalcPointsMeterOrient,
                SharedParameter.ObsoleteCalcPointsMeterTilt,

                SharedParameter.ObsoleteCalcPointsCount,
                SharedParameter.ObsoleteCalcPointsIlluminanceAverage,
                SharedParameter.ObsoleteCalcPointsIlluminanceMinimum,
                SharedParameter.ObsoleteCalcPointsIlluminanceMaximum,
                SharedParameter.ObsoleteCalcPointsIlluminanceRangeMinimum,
                SharedParameter.ObsoleteCalcPointsIlluminanceRangeMaximum,
                SharedParameter.ObsoleteCalcPointsPointsInRange,
                SharedParameter.ObsoleteCalcPointsDaylightingSite,
                SharedParameter.ObsoleteCalcPointsDaylightingCondition,

                // Luminaire
                SharedParameter.LuminaireInputWatts,
                SharedParameter.LuminaireLuminousBoxLength,
                SharedParameter.LuminaireLuminousBoxWidth,
                SharedParameter.LuminaireLuminousBoxHeight,
            };
            // LINQ Contains walks the array with the default equality comparer, so an unlisted
            // value is compared against all 46 entries before false is returned.
            return obsoleteParameters.Contains(parameter);
        }
    }
}
