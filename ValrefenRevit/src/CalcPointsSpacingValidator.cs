/*
 * Decides what calc point spacing to use for a set of definitions, asking the user through Revit
 * task dialogs when the spacing would create too many or too few points. ValidateCountAndSpacing
 * runs the count check first: if the approximate total reaches MaximumCalcPointsToCreate, the user
 * must choose Keep to go on to the spacing check, otherwise the floored recommended spacing wins.
 * The spacing check offers smaller spacings when any definition exceeds its recommended maximum.
 * Spacings are held in feet and converted to display units only for the dialogs. Ticking the
 * scarcity dialog's checkbox turns the ValidateCalcPoints setting off and saves it, so later
 * spacing checks return 0 at once.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.UI;
using Newtonsoft.Json;
using System.Runtime.Versioning;
using TaskDialogResult = Autodesk.Revit.UI.TaskDialogResult;
using Units = Valrefen.Core.Units;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public class CalcPointsSpacingValidator
    {
        #region Minimum Safe Spacing vs. Maximum Vertices

        /// <summary>
        /// Math.Pow returns 100000.0 here; rounding before the int cast keeps a result just under
        /// it from truncating to 99,999.
        /// </summary>
        public static int MaximumCalcPointsToCreate = (int)Math.Round(Math.Pow(10, 5));

        #endregion MaximumCalcPointsToCreate

        #region Validating Calc Points methods

        private static int MaximumDialogWidth = 1024;

        /// <summary>
        /// Returns 0 when the spacing check changes nothing: the ValidateCalcPoints setting is off,
        /// no definition exceeds its recommended spacing, or the user keeps the specified spacing
        /// or closes the dialog.
        /// </summary>
        public static double ValidateCountAndSpacing(IEnumerable<SimpleDefinition> instances, Units lengthDisplayUnits)
        {
            // When the count check passes, go on to the scarcity check; otherwise the user
            // declined the large count and the floored recommended spacing is returned. Both
            // paths return internal units (feet), which the callers write to the definitions.
            if (ValidateCalcPointsCount(instances, lengthDisplayUnits, true))
                return ValidateSpacing(instances, lengthDisplayUnits);
            else
                return ReducedRecommendedSpacing(instances);
        }

        /// <summary>
        /// Totals under the limit pass without a dialog; at or over it the result is true only when
        /// showUI is set and the user picks Keep, so with showUI false an over-limit total returns
        /// false. For example, three definitions of about 40,000 points each sum to 120,000, which
        /// reaches the 100,000 limit and opens the dialog.
        /// </summary>
        public static bool ValidateCalcPointsCount(IEnumerable<SimpleDefinition> instances, Units lengthDisplayUnits, bool showUI)
        {
            var result = instances.Sum(i => i.ApproximateCalcPointsCount());
            if (result >= MaximumCalcPointsToCreate)
                return showUI && ValidatePlethoraCalcPointsCount(
                    MinimumSpecifiedSpacing(instances).ConvertUnits(Units.Feet, lengthDisplayUnits),
                    ReducedRecommendedSpacing(instances).ConvertUnits(Units.Feet, lengthDisplayUnits),
                    result,
                    lengthDisplayUnits);
            else
                return true;
        }

        /// <summary>
        /// Validates the calculation point spacing based on the maximum safe spacing and prompts the user if necessary.
        /// </summary>
        /// <param name="instances">The collection of <see cref="SimpleDefinition"/>.</param>
        /// <returns>The value of the spacing to be used.</returns>
        public static double ValidateSpacing(IEnumerable<SimpleDefinition> instances, Units lengthDisplayUnits)
        {
            // With validation turned off, 0 is returned before any dialog is built.
            if (!ApplicationData.Settings.Calculation.CalcPoints.ValidateCalcPoints)
                return default;

            // A prompt is only needed when some definition's spacing exceeds its own recommended
            // maximum; if none does, 0 is returned.
            if (instances.Where(x => x.MaximumCalcPointsSpacing > x.MaximumRecommendedCalcPointSpacing).IsNullOrEmptyValrefen())
                return default;

            // All three values are converted to display units because they are shown in the
            // dialog; the chosen one is returned in internal units (feet).
            var maximumSpecifiedSpacing = MaximumSpecifiedSpacing(instances).ConvertUnits(Units.Feet, lengthDisplayUnits);
            // The smallest recommendation among the definitions is used, so the offered value
            // suits each of them.
            var maximumRecommendedSpacing = MaximumRecommendedSpacing(instances).ConvertUnits(Units.Feet, lengthDisplayUnits);
            // Flooring happens in feet before conversion, so a metric display may show a non-whole
            // value: 2.7 ft floors to 2 ft and shows as 0.6 m.
            var reducedRecommendedSpacing = ReducedRecommendedSpacing(instances).ConvertUnits(Units.Feet, lengthDisplayUnits);

            var result = ValidateScarcityCalcPointsCount(
                specifiedSpacing: maximumSpecifiedSpacing,
                maximumRecomendedSpacing: maximumRecommendedSpacing,
                suggestedSpacing: reducedRecommendedSpacing,
                lengthDisplayUnits: lengthDisplayUnits);

            // The dialog answers in display units, so the chosen spacing is converted back to feet
            // here.
            return result.ConvertUnits(lengthDisplayUnits, Units.Feet);
        }

        private static double MaximumSpecifiedSpacing(IEnumerable<SimpleDefinition> instances)
        {
            var regionSpacings = instances.Select(i => i.Options.RegionOptions.PointSpacing).Distinct().SingleOrDefaultIfMultiple();
            var lineSpacings = instances.Select(i => i.Options.LineOptions.PointSpacing).Distinct().SingleOrDefaultIfMultiple();

            // The pattern binds specifiedSpacing only when the line value is not 0.
            if (regionSpacings != null && lineSpacings is not 0 and var specifiedSpacing && specifiedSpacing.IsFiniteNumber() && regionSpacings.X == specifiedSpacing && regionSpacings.Y == specifiedSpacing)
                return specifiedSpacing;

            // If the instances disagree on region spacing, SingleOrDefaultIfMultiple yields null,
            // so the region spacings are read from each instance.
            return (new double[] { lineSpacings }).Concat(instances.SelectMany(i => new double[] { i.Options.RegionOptions.PointSpacing.X, i.Options.RegionOptions.PointSpacing.Y })).Where(s => s.IsFiniteNumber()).Max();
        }

        /// <summary>
        /// Same steps as MaximumSpecifiedSpacing but takes the smallest candidate; the count dialog
        /// shows this value in its Keep option.
        /// </summary>
        private static double MinimumSpecifiedSpacing(IEnumerable<SimpleDefinition> instances)
        {
            var regionSpacings = instances.Select(i => i.Options.RegionOptions.PointSpacing).Distinct().SingleOrDefaultIfMultiple();
            var lineSpacings = instances.Select(i => i.Options.LineOptions.PointSpacing).Distinct().SingleOrDefaultIfMultiple();

            if (regionSpacings != null && lineSpacings is not 0 and var specifiedSpacing && specifiedSpacing.IsFiniteNumber() && regionSpacings.X == specifiedSpacing && regionSpacings.Y == specifiedSpacing)
                return specifiedSpacing;

            return (new double[] { lineSpacings }).Concat(instances.SelectMany(i => new double[] { i.Options.RegionOptions.PointSpacing.X, i.Options.RegionOptions.PointSpacing.Y })).Where(s => s.IsFiniteNumber()).Min();
        }

        public static double MaximumRecommendedSpacing(IEnumerable<SimpleDefinition> instances)
        {
            // For recommendations of 3.2 ft and 2.5 ft the result is 2.5 ft.
            return instances.MinBy(x => x.MaximumRecommendedCalcPointSpacing).MaximumRecommendedCalcPointSpacing;
        }

        public static double ReducedRecommendedSpacing(IEnumerable<SimpleDefinition> instances)
        {
            // Continuing that example, 2.5 ft becomes 2 ft; a recommendation below 1 ft floors to
            // 0.
            return Math.Floor(MaximumRecommendedSpacing(instances));
            //RECOMMENDING ROUNDING DOWN TO NEAREST INTEGER, ALWAYS.
        }

        /// <summary>
        /// Returns true only for the second command link, Keep; the first link or closing the
        /// dialog returns false, and ValidateCountAndSpacing then uses the reduced recommended
        /// spacing.
        /// </summary>
        public static bool ValidatePlethoraCalcPointsCount(double specifiedSpacing, double suggestedSpacing, double approximateCount, Units lengthDisplayUnits)
        {
            var title = ControlExtensions.LocalizeOrDefault("Plethora of Calc Points");
            // The "#,###" format prints 123456 as 123,456.
            var mainInstruction = $"{ControlExtensions.LocalizeOrDefault("Would you like to create up to")}  {approximateCount.ToString("#,###")}  {ControlExtensions.LocalizeOrDefault("calc points")}?";
            var content = $"{ControlExtensions.LocalizeOrDefault("Fewer than")} {MaximumCalcPointsToCreate.ToString("#,###")} {ControlExtensions.LocalizeOrDefault("Recommended")}.";

            var dialog3 = new Tuple<string, string>(
                $"{ControlExtensions.LocalizeOrDefault("Increase Spacing to")}  {suggestedSpacing.ToString("N1")} {lengthDisplayUnits.Abbreviation()}  ({ControlExtensions.LocalizeOrDefault("Recommended")})",
                null
                );

            var dialog4 = new Tuple<string, string>(
                $"Keep  {specifiedSpacing} {lengthDisplayUnits.Abbreviation()}  spacing",
                $"Points will be created.  Points preview will be disabled."
                );

            // Each entry's position matches the CommandLink result compared below, so reordering
            // the list changes which choice counts as Keep.
            var specifiedDialogs = new List<Tuple<string, string>>(
            [
                dialog3,  //WILL BE THE FIRST BUTTON.
                dialog4,  //THE 'SECOND' OPTION WILL BE THE KEEP BUTTON.
                null,
                null
            ]);

            var dialogResult = RevitMessages.Show(title: title, primaryText: mainInstruction, secondaryText: content, buttonText: specifiedDialogs);

            return dialogResult.Item1 == TaskDialogResult.CommandLink2;

        }

        /// <summary>
        /// Recommends new calc points spacing based on minimum spacing suggested by the LumCalc API.
        /// </summary>
        public static double ValidateScarcityCalcPointsCount(
            double specifiedSpacing,
            double maximumRecomendedSpacing,
            double suggestedSpacing,
            Units lengthDisplayUnits)
        {
            var title = ControlExtensions.LocalizeOrDefault("Scarcity of Calc Points");
            var mainInstruction = ControlExtensions.LocalizeOrDefault("Smaller Point Spacing Recommended");
            var content = $"{ControlExtensions.LocalizeOrDefault("Less than")} {maximumRecomendedSpacing.ToString("N3")} {lengthDisplayUnits.Abbreviation()} {ControlExtensions.LocalizeOrDefault("suggested")}.";
            var verificationText = ControlExtensions.LocalizeOrDefault("Do not show me this message again.");
            // The product name is joined before the localization lookup, so the whole sentence
            // including the name is the lookup text.
            var footerText = ControlExtensions.LocalizeOrDefault("The Validate Calc Points feature may be adjusted in " + ApplicationData.ProductNameId + " settings.");
            var dialog1 = new Tuple<string, string>(
                $"{ControlExtensions.LocalizeOrDefault("Decrease Spacing to")}  {suggestedSpacing.ToString("N1")} {lengthDisplayUnits.Abbreviation()}  ({ControlExtensions.LocalizeOrDefault("Recommended")})",
                null
                );

            var dialog2 = new Tuple<string, string>(
                $"{ControlExtensions.LocalizeOrDefault("Decrease Spacing to")}  {maximumRecomendedSpacing.ToString("N3")} {lengthDisplayUnits.Abbreviation()}",
                null
                );

            var dialog3 = new Tuple<string, string>(
                $"{ControlExtensions.LocalizeOrDefault("Keep")}  {specifiedSpacing} {lengthDisplayUnits.Abbreviation()}  {ControlExtensions.LocalizeOrDefault("spacing")}",
                null
                );

            var specifiedDialogs = new List<Tuple<string, string>>(
            [
                dialog1,  //WILL BE THE FIRST BUTTON.
                dialog2,  //SECOND BUTTON
                dialog3,  //THIRD BUTTON AND ACTUAL RESULT IF USED.
                null
            ]);

            // checkVerification false starts the checkbox unchecked; the result carries the chosen
            // link in Item1 and the checkbox state in Item2.
            var dialogResult = RevitMessages.Show(
                title: title,
                primaryText: mainInstruction,
                secondaryText: content,
                buttonText: specifiedDialogs,
                verificationText: verificationText,
                footerText: footerText,
                checkVerification: false);

            // Turning the setting off and saving it makes later ValidateSpacing calls return 0 at
            // once, whichever button was pressed here.
            if (dialogResult.Item2)
            {
                ApplicationData.Settings.Calculation.CalcPoints.ValidateCalcPoints = false;
                ApplicationData.SettingsProvider.Save(ApplicationData.Settings);
            }

            // The Keep link (CommandLink3) and any other result fall through to return 0.
            switch (dialogResult.Item1)
            {
                case TaskDialogResult.CommandLink1:  //USERS PREFER THE RECOMMENDED SPACING.
                    return suggestedSpacing;

                case TaskDialogResult.CommandLink2:  //USERS PREFER THE MAXIMUM RECOMMENDED SPACING.
                    return maximumRecomendedSpacing;
            }

            return default;
        }

        #endregion Validating Calc Points methods
    }
}
