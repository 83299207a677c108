/*
 * Parses LM-63 and TM-33 photometry and checks the numbers derived from it. It then exercises what
 * builds on parsed data: source scaling for lamps and light loss, point-by-point direct
 * illuminance, calculation-point statistics, and daylight sample times with schedules. Several
 * tests start from the same cosine IES text, so their expected values come from a 1000 cd nadir
 * intensity that falls as the cosine of the vertical angle. The TM-33 test writes its input to a
 * temporary file, deletes it afterwards, and sends the parsed data back through the IES writer and
 * parser.
 */
using System;
using System.Linq;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Photometry;
using Xunit;

namespace Valrefen.Core.Tests;

public class PhotometryTests
{
    // A cosine (Lambertian) downlight, 1000 cd at nadir: the candela values are halved and the
    // multiplier of 2 restores them. Its flux is 1000 * pi lumens, all downward.
    private const string CosineIes = """
        IESNA:LM-63-2002
        [TEST] T-1
        [MANUFAC] Acme
        [LUMCAT] DL-1
        TILT=NONE
        1 4000 2 10 1 1 2 0.3 0.6 0
        1 1 40
        0 10 20 30 40 50 60 70 80 90
        0
        500 492.404 469.846 433.013 383.022 321.394 250 171.010 86.824 0
        """;

    /// <summary>
    /// Shared parser for tests that only need the data; the null-forgiving access assumes the
    /// constant parses without errors, which the first test checks.
    /// </summary>
    private static PhotometricData Cosine() => PhotometricFile.Parse("cosine.ies", CosineIes).Data!;

    [Fact]
    public void ReadsIesFileAndItsPhotometricStatistics()
    {
        var file = PhotometricFile.Parse("cosine.ies", CosineIes);
        Assert.False(file.HasParseErrors);
        var data = file.Data!;

        // A single horizontal angle of 0 makes the distribution axially symmetric, and photometric
        // type 1 in the header is type C.
        Assert.Equal(PhotometricType.TypeC, data.PhotometricType);
        Assert.Equal(Symmetry.Axial, data.HorizontalSymmetry);
        Assert.Equal(1000, data.MaximumIntensity, 6);
        // Under axial symmetry the horizontal angle 123 has no effect. The 45° direction falls
        // between the tabulated 40° (866.03 cd) and 50° (642.79 cd) values. The result must land
        // within 5 cd of 707.1, closer than a straight line between those two samples (about 754
        // cd) would come.
        Assert.Equal(1000 * Math.Cos(45 * Math.PI / 180), data.Intensity(new Coordinate(123, 45)), 5.0);
        // Straight down reads the nadir value; straight up lies beyond the last tabulated angle of
        // 90° and gives zero.
        Assert.Equal(1000, data.Intensity(new Vector3(0, 0, -1)), 6);
        Assert.Equal(0, data.Intensity(new Vector3(0, 0, 1)));
        // Integrating 1000·cos θ over the lower hemisphere gives 1000π, about 3141.6 lm; the 1%
        // tolerance leaves room for integrating over 10° steps.
        Assert.Equal(1000 * Math.PI, data.LuminaireLumens, 0.01 * 1000 * Math.PI);
        Assert.Equal(data.LuminaireLumens, data.ZonalLumensDownward.Lumens, 6);
        Assert.Equal(0, data.ZonalLumensUpward.Lumens);
        // One lamp of 4000 lm rated, so efficiency is about 3141.6 / 4000 ≈ 0.785.
        Assert.Equal(data.LuminaireLumens / 4000, data.Efficiency, 6);
        // All flux goes downward, which makes the indoor CIE class direct.
        Assert.Equal(IndoorCieType.Direct, data.CieType);
        // The ten angles from 0° to 90° bound nine 10° zones below the horizontal.
        Assert.Equal(9, data.ZonalLumensCones.Count(z => z.Maximum.VerticalAngle <= 90));
        // Sizes are read in meters (units type 2) and held in feet, length first.
        Assert.Equal(0.6 / 0.3048, data.LuminousShapeSize.X, 6);
        // Positive width and length with zero height describe a flat rectangle in the LM-63
        // luminous-shape rules.
        Assert.Equal(LuminousShape.RectangleNormalZ, data.LuminousShapeType);
        // Only listed keywords present in the file come back, in the order asked and joined by
        // spaces; [LUMINAIRE] is absent and adds nothing.
        Assert.Equal("[MANUFAC] Acme [LUMCAT] DL-1", data.DescriptionCustom(["[MANUFAC]", "[LUMCAT]", "[LUMINAIRE]"]));
        // Round, so glare takes the symmetrical tables; about 390, 790 and 350 lm fall in BL, BM and BH.
        Assert.Equal("B1-U0-G1", OutdoorBugRatingCalculator.Calculate(data));
    }

    [Theory]
    [InlineData("0 10 20 30 40 50 60 70 80 90\n0\n500 492", "End of file reading candela values.")]
    [InlineData("0 20 10 30 40 50 60 70 80 90\n0\n500 492.404 469.846 433.013 383.022 321.394 250 171.010 86.824 0", "Vertical angles are not in ascending order.")]
    public void BadIesFileReportsItsError(string tail, string error)
    {
        // Take(7) keeps the lines up to the ballast-and-watts line, so each case supplies new
        // angle lists and candela values.
        var text = string.Join("\n", CosineIes.Split('\n').Take(7)) + "\n" + tail;
        var file = PhotometricFile.Parse("bad.ies", text);

        // A failed parse leaves no data and exactly one message, which ThrowParseError raises as
        // an InvalidOperationException.
        Assert.Null(file.Data);
        Assert.Equal(new[] { error }, file.ParseErrors);
        Assert.Throws<InvalidOperationException>(file.ThrowParseError);
    }

    [Fact]
    public void ReadsTm33FileAndWritesItBackAsIes()
    {
        const string tm33 = """
            <?xml version="1.0" encoding="utf-8"?>
            <IESTM33 xmlns="http://www.ies.org/tm-33">
              <Version>1.0</Version>
              <Header>
                <Manufacturer>Acme</Manufacturer>
                <CatalogNumber>TM-1</CatalogNumber>
                <Description>Test emitter</Description>
                <Laboratory>Lab</Laboratory>
                <ReportNumber>R-1</ReportNumber>
                <ReportDate>2024-01-02T00:00:00</ReportDate>
                <UniqueIdentifier>1</UniqueIdentifier>
              </Header>
              <Luminaire><Dimensions><Length>0.6</Length><Width>0.3</Width><Height>0</Height></Dimensions><NumEmitter>1</NumEmitter></Luminaire>
              <Equipment><Gonioradiometer><Type>CIE-C</Type></Gonioradiometer></Equipment>
              <Emitter>
                <Quantity>2</Quantity>
                <Description>LED</Description>
                <RatedLumens>1500</RatedLumens>
                <InputWattage>25</InputWattage>
                <LuminousData><LuminousIntensity>
                  <AbsolutePhotometry>false</AbsolutePhotometry>
                  <NumberMeasured>3</NumberMeasured><NumberHorz>1</NumberHorz><NumberVert>3</NumberVert>
                  <IntData h="0" v="0">800</IntData>
                  <IntData h="0" v="45">400</IntData>
                  <IntData h="0" v="90">0</IntData>
                </LuminousIntensity></LuminousData>
              </Emitter>
            </IESTM33>
            """;
        // A unique name under the temp folder keeps parallel runs apart; this overload parses from
        // disk rather than from a string.
        var path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid() + ".xml");
        System.IO.File.WriteAllText(path, tm33);
        try
        {
            var file = PhotometricFile.Parse(path);
            Assert.Equal(PhotometricFile.Kind.TM33, file.GetKind());
            Assert.False(file.HasParseErrors, file.ParseErrorsMessage);
            var data = file.Data!;
            // The emitter's Quantity, RatedLumens and InputWattage become lamp count, lamp lumens
            // and input watts.
            Assert.Equal((2, 1500.0, 25.0), (data.LampCount, data.LampLumens, data.InputWatts));
            // 22.5° lies midway between the 0° (800 cd) and 45° (400 cd) samples, and the result
            // is 600 cd.
            Assert.Equal(600, data.Intensity(new Coordinate(0, 22.5)), 6);
            // The TM-33 Description comes back under [LUMINAIRE], and false leaves the keyword
            // itself out of the text.
            Assert.Equal("Test emitter", data.DescriptionCustom(["[LUMINAIRE]"], false));

            // IES text built from the TM-33 data must parse cleanly and keep the lumens and the
            // length in feet.
            var ies = PhotometricFile.Parse("copy.ies", data.BuildIesFile());
            Assert.False(ies.HasParseErrors, ies.ParseErrorsMessage);
            Assert.Equal(data.LuminaireLumens, ies.Data!.LuminaireLumens, 6);
            Assert.Equal(data.LuminousShapeSize.X, ies.Data.LuminousShapeSize.X, 6);
        }
        finally
        {
            // The temp file is deleted even when an assertion fails.
            System.IO.File.Delete(path);
        }
    }

    [Fact]
    public void SourceDefinitionScalesPhotometryForLampsAndLightLoss()
    {
        var data = Cosine();
        // Arguments include 0.8 light loss, 2 lamps of 4000 lm, a 0.5 factor, 80 input watts and
        // the file's own luminous size.
        var source = new SourceDefinition(data, new LightLossFactors(0.8), 2, 4000, 0.5, 80, data.LuminousShapeSize, new Color4(1, 1, 1, 1), 1, 0);

        // Two lamps double the relative photometry; proration and light loss scale only the
        // factored copy.
        Assert.Equal(2000, source.ModifiedPhotometry.MaximumIntensity, 6);
        // The watts given to the source replace the 40 W read from the file.
        Assert.Equal(80, source.ModifiedPhotometry.InputWatts);
        Assert.Equal(2000 * 0.5 * 0.8, source.FactoredPhotometry.MaximumIntensity, 6);
        // The parsed data keeps its 1000 cd maximum; only the modified and factored copies change.
        Assert.Equal(1000, source.OriginalPhotometry.MaximumIntensity, 6);
    }

    [Fact]
    public void DirectLightingFromLuminairesFollowsInverseSquareAndCosine()
    {
        // One source built from the cosine data with default settings, placed 2 m above the
        // origin.
        var luminaire = new LuminaireInstance(new LuminaireDefinition(new SourceInstance(new SourceDefinition(Cosine()))), Transform3.CreateTranslation(new Vector3(0, 0, 2)));
        var luminaires = new[] { luminaire };

        // Directly below at 2 m: E = I·cos 0 / d² = 1000 / 4 = 250 lx.
        Assert.Equal(1000 / 4.0, DirectLightingCalculation.CalculateIlluminanceBasic(luminaires, Vector3.Origin, Vector3.UnitZ), 6);
        // At 45° the distance is 2√2 and both the intensity and the incidence fall by cos 45°.
        var expected = 1000 * Math.Pow(Math.Cos(Math.PI / 4), 2) / 8;
        // That gives 1000 × 0.5 / 8 = 62.5 lx; the 1 lx tolerance covers the reading at 45°.
        Assert.Equal(expected, DirectLightingCalculation.CalculateIlluminanceBasic(luminaires, new Vector3(2, 0, 0), Vector3.UnitZ), 1.0);
        // A surface facing down has the luminaire behind it and receives nothing.
        Assert.Equal(0, DirectLightingCalculation.CalculateIlluminanceBasic(luminaires, Vector3.Origin, -Vector3.UnitZ));
        // A copy raised to 4 m lights from there, not from the sources placed for the original.
        var raised = luminaire.WithTransform(Transform3.CreateTranslation(new Vector3(0, 0, 4)));
        // Straight below at 4 m: 1000 / 16 = 62.5 lx.
        Assert.Equal(1000 / 16.0, DirectLightingCalculation.CalculateIlluminanceBasic(new[] { raised }, Vector3.Origin, Vector3.UnitZ), 6);
    }

    [Fact]
    public void CalcPointsStatistics()
    {
        var positions = new[] { new Vector3(0, 0, 0), new Vector3(1, 0, 0), new Vector3(2, 0, 0), new Vector3(3, 0, 0) };
        var series = new Series("s", "d", Metric.Illuminance, positions, positions.Select(_ => Vector3.UnitZ));
        var result = new SeriesResult(new double[] { 100, 200, 400, 300 }, "r", "s", "d", Metric.Illuminance);
        // Options give the counted range 150 to 350, a per-value test scoring 1 at or above 250,
        // and Enumerable.Average to combine those scores.
        var statistics = new Statistics([result], [series], new StatisticsOptions(150, 350, 1, q => q >= 250 ? 1 : 0, Enumerable.Average));

        Assert.Equal((4, 250.0, 100.0, 400.0), (statistics.Count, statistics.Average, statistics.Minimum, statistics.Maximum));
        // 400 / 100 = 4, and 100 / 250 = 0.4.
        Assert.Equal(4, statistics.MaximumToMinimumRatio);
        Assert.Equal(0.4, statistics.MinimumToAverageRatio);
        // 200 and 300 lie in the range; both ends count.
        Assert.Equal((2, 0.5), (statistics.PointsInRange, statistics.PointsInRangeFraction));
        // Deviations from 250 are ±150 and ±50, so the squares sum to 50000. Dividing by the count
        // of 4 gives 12500, the population form rather than n − 1.
        Assert.Equal(Math.Sqrt(12500), statistics.StandardDeviation, 9);
        // Neighbours 1 apart: 100 to 200 and 200 to 400 double.
        Assert.Equal(2, statistics.MaximumUniformityGradient, 9);
        // The test scores 400 and 300 as 1 and the others as 0, which averages 0.5 over four
        // points.
        Assert.Equal(0.5, statistics.Spatial);
        Assert.Equal(statistics.Average, statistics.Value(StatisticType.Average));

        // Statistics merge; the extra series adds one point of 0.
        var combined = new Statistics([statistics, new Statistics(new SeriesResult(new double[] { 0 }, "r2", "s2", Metric.Illuminance))]);
        Assert.Equal((5, 0.0), (combined.Count, combined.Minimum));
        // A minimum of 0 makes the maximum-to-minimum ratio NaN rather than infinity.
        Assert.True(double.IsNaN(combined.MaximumToMinimumRatio));
        // An empty set also gives NaN ratios.
        Assert.True(double.IsNaN(new Statistics().AverageToMinimumRatio));
    }

    [Fact]
    public void DaylightSampleTimesAndSchedules()
    {
        var sample = new DaylightSample(Month: 3, DayOfMonth: 1, Hour: 9, Minute: 30);
        // 31 days of January, 28 of February and 1 give day 60, the count of a non-leap year.
        Assert.Equal(60, sample.TimeValue(TimeType.DayOfYear));
        Assert.Equal(sample, new DaylightSample(60, 9, 30));
        // A negative minute borrows backwards across the hour and the day: 0:00 on 1 March minus
        // 30 minutes is 23:30 on 28 February.
        Assert.Equal(new DaylightSample(2, 28, 23, 30), new DaylightSample(3, 1, 0, -30));

        var summer = new DaylightSample(7, 1, 12, 0);
        var dst = new DaylightSavingTimeSettings(true, new DaylightSample(3, 11, 2, 0), new DaylightSample(11, 4, 2, 0));
        // Inside the saving period, solar time is one hour behind clock time, so 12:00 becomes
        // 11:00.
        Assert.Equal(new DaylightSample(7, 1, 11, 0), summer.ToSolarTime(dst));
        // Outside the period, or with default settings, the same instance comes back, as
        // Assert.Same checks by reference.
        Assert.Same(sample, sample.ToSolarTime(dst));
        Assert.Same(summer, summer.ToSolarTime(new DaylightSavingTimeSettings()));

        // Integer division: the yearly occupied-hour total lies between 3650 and 4014, about ten
        // hours a day.
        Assert.Equal(10, YearlySchedule.IES_LM_83_2012.OccupiedHoursCount / 365);
        // 17:30 is occupied and 18:00 is not, so the occupied period stops at 18:00 and excludes
        // it.
        Assert.Equal(1, YearlySchedule.IES_LM_83_2012.Occupancy(new DaylightSample(6, 1, 17, 30)));
        Assert.Equal(0, YearlySchedule.IES_LM_83_2012.Occupancy(new DaylightSample(6, 1, 18, 0)));
    }
}
