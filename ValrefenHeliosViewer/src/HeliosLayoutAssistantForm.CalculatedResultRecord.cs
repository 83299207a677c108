/*
 * Holds one layout assistant result together with the unit and precision settings it was created
 * with, and renders its figures as display strings. Only the constructor sets these settings, so
 * every string from one record uses the same choices. Each illuminance text converts the stored
 * value from its value units to its display units, formats it and appends the display unit's
 * abbreviation. The history lookup's columns bind to these text properties by name, so renaming
 * one breaks its column.
 */
using Valrefen.Core;

namespace Valrefen.HeliosViewer;

public partial class HeliosLayoutAssistantForm : Valrefen.UI.ValrefenForm
{

    private class CalculatedResultRecord
    {

        /// <summary>
        /// The value units name the units that the result's numbers are stored in; the display
        /// units are what the text shows.
        /// </summary>
        public CalculatedResultRecord(Helios.LuminaireLayoutAssistantResult result, Core.Units illuminationDisplayUnits, Core.Units illuminationValueUnits, Core.Units powerDensityDisplayUnits, Core.DisplayPrecisionMode illuminanceDisplayPrecisionMode, int illuminanceDisplayPrecision)
        {
            Result = result;
            IlluminationDisplayUnits = illuminationDisplayUnits;
            IlluminationValueUnits = illuminationValueUnits;
            PowerDensityDisplayUnits = powerDensityDisplayUnits;
            IlluminanceDisplayPrecisionMode = illuminanceDisplayPrecisionMode;
            IlluminanceDisplayPrecision = illuminanceDisplayPrecision;
        }

        public Helios.LuminaireLayoutAssistantResult Result { get; private set; }
        public Core.Units IlluminationDisplayUnits { get; private set; }
        public Core.Units IlluminationValueUnits { get; private set; }
        public Core.Units PowerDensityDisplayUnits { get; private set; }
        /// <summary>
        /// The constructor does not set this, so the result's power density is always read as watts
        /// per square foot.
        /// </summary>
        public Core.Units PowerDensityValueUnits { get; private set; } = Core.Units.WattsPerSquareFoot;

        public Core.DisplayPrecisionMode IlluminanceDisplayPrecisionMode { get; private set; }
        public int IlluminanceDisplayPrecision { get; private set; }
        public string IlluminanceAverageText => $"{Core.ValrefenUnitConversion.ConvertUnits(Result.Result, IlluminationValueUnits, IlluminationDisplayUnits).ToNumericString(IlluminanceDisplayPrecisionMode, IlluminanceDisplayPrecision)} {IlluminationDisplayUnits.Abbreviation()}";
        public string LuminaireCountText => Result.LuminaireCount.ToNumericString();
        /// <summary>
        /// The power density is always shown to three significant figures, whatever the illuminance
        /// precision settings are.
        /// </summary>
        public string LightingPowerDensityText => $"{Core.ValrefenUnitConversion.ConvertUnits(Result.LightingPowerDensity, PowerDensityValueUnits, PowerDensityDisplayUnits).ToNumericString(Core.DisplayPrecisionMode.SignificantFigures, 3)} {PowerDensityDisplayUnits.Abbreviation()}";
        public string IlluminanceMinimumText => $"{Core.ValrefenUnitConversion.ConvertUnits(Result.Statistics.Minimum, IlluminationValueUnits, IlluminationDisplayUnits).ToNumericString(IlluminanceDisplayPrecisionMode, IlluminanceDisplayPrecision)} {IlluminationDisplayUnits.Abbreviation()}";
        public string IlluminanceMaximumText => $"{Core.ValrefenUnitConversion.ConvertUnits(Result.Statistics.Maximum, IlluminationValueUnits, IlluminationDisplayUnits).ToNumericString(IlluminanceDisplayPrecisionMode, IlluminanceDisplayPrecision)} {IlluminationDisplayUnits.Abbreviation()}";
        /// <summary>
        /// Ratios have no units and skip conversion; they are given one more digit of precision
        /// than the illuminance values, e.g. 2 becomes 3.
        /// </summary>
        public string IlluminanceAvgMinRatioText => Result.Statistics.AverageToMinimumRatio.ToNumericString(IlluminanceDisplayPrecisionMode, IlluminanceDisplayPrecision + 1);
        public string IlluminanceMaxMinRatioText => Result.Statistics.MaximumToMinimumRatio.ToNumericString(IlluminanceDisplayPrecisionMode, IlluminanceDisplayPrecision + 1);
        public string IlluminanceMaxAvgRatioText => Result.Statistics.MaximumToAverageRatio.ToNumericString(IlluminanceDisplayPrecisionMode, IlluminanceDisplayPrecision + 1);

        public override string ToString()
        {
            // Uses the default numeric formatting rather than the record's precision settings, and
            // leaves out the minimum, maximum and ratio statistics.
            return $"{Core.ValrefenUnitConversion.ConvertUnits(Result.Result, IlluminationValueUnits, IlluminationDisplayUnits).ToNumericString()} {IlluminationDisplayUnits.Abbreviation()}" +
                $"    {Result.LuminaireCount.ToNumericString()} luminaires" +
                $"    {Core.ValrefenUnitConversion.ConvertUnits(Result.LightingPowerDensity, PowerDensityValueUnits, PowerDensityDisplayUnits).ToNumericString()} {PowerDensityDisplayUnits.Abbreviation()}";
        }
    }
}
