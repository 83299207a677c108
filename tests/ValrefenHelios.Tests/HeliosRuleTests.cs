/*
 * Pins two rules of the Helios wrapper: how a phase's own fraction feeds the overall progress, and
 * how a daylight date converts to its ordinal day, its daylight saving time and the hour the
 * calculation uses.
 */
using System;
using Valrefen.Helios;
using Xunit;

namespace ValrefenHelios.Tests
{
    /// <summary>
    /// The rules the jobs rest on.
    /// </summary>
    public class HeliosRuleTests
    {
        [Fact]
        public void ProgressOfAPhaseSpansToTheNextProgressState()
        {
            var helios = new HeliosStandalone();
            helios.Calculation.ProgressState = CalculationProgressState.CalcPointsCalculating;
            helios.Calculation.CalcValuesCount = 200;
            // 50 of 200 values gives a phase fraction of 0.25, so the total sits a quarter of the
            // way from 87 to 97 percent: (87 + 2.5) / 100 = 0.895.
            helios.Calculation.CalcValuesCalculated = 50;
            double progress = 0, total = 0;
            string message = null;
            helios.GetProgress(ref progress, ref total, ref message);
            Assert.Equal(0.25, progress, 6);
            Assert.Equal((87 + 0.25 * (97 - 87)) / 100.0, total, 6);

            helios.Calculation.ProgressState = CalculationProgressState.EnvironmentLoading;
            helios.GetProgress(ref progress, ref total, ref message);
            // This phase has no countable work, so its own progress is -1, while the total still
            // gives its place in the run, 0.02.
            Assert.Equal(-1, progress);
            Assert.Equal(0.02, total, 6);

            Assert.Equal(CalculationProgressState.DirectSunlight, HeliosStandalone.RadiosityProgressState(HR_CalculationState.RadCalcDaylight, true));
            Assert.Equal(CalculationProgressState.RadiosityInterior, HeliosStandalone.RadiosityProgressState(HR_CalculationState.RadCalcIntIndirect, false));
        }

        [Fact]
        public void DaylightDateMapsToOrdinalDateAndDaylightSavingTime()
        {
            var daylight = new DaylightParameters { SpecifiedDateTime = new DateTime(2023, 7, 1, 14, 30, 0), DaylightSavingTimeEnabled = true };
            // 1 July 2023 is day 182, after 181 days from January to June in a non-leap year; with
            // saving time on, the calculation runs an hour earlier, at 13:30.
            Assert.Equal(182, daylight.OrdinalDate);
            Assert.True(daylight.DaylightSavingTime);
            Assert.Equal(13, daylight.CalculationDateTime.Hour);
            daylight.OrdinalDate = 1;
            Assert.Equal(new DateTime(2023, 1, 1, 14, 30, 0), daylight.SpecifiedDateTime);
            Assert.False(daylight.DaylightSavingTime);
            daylight.CalculateSkyCondition = HR_DaylightSkyCondition.PerezAllWeather;
            Assert.True(daylight.PerezSky);
            Assert.Equal(HR_DaylightSkyCondition.PerezAllWeather, daylight.CalculateSkyCondition);
        }
    }
}
