/*
 * Runs the Helios jobs end to end on files in a fresh temp folder. Jobs covered are writing and
 * reading world files, and saving and loading layout assistants and calculation settings. Others
 * are solving radiosity, calculating calculation points and annual daylight meters, parsing
 * display data and raytracing to HDR. Tests that start a calculation with Calculate poll
 * ControlState through WaitFor before reading results, and each test that opens an environment
 * closes it. The calculation-point and daylight tests compare each input calculated alone with all
 * inputs calculated together, showing results stay with their own point or weather record.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Valrefen.WeatherData;
using Xunit;

namespace ValrefenHelios.Tests
{
    /// <summary>
    /// The jobs, through HeliosStandalone and HeliosWorld with the renderer stand-in (stubs/Helios).
    /// </summary>
    public class HeliosJobTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance per test, so each test gets its own folder, created in the
        /// constructor and deleted with its contents in Dispose.
        /// </summary>
        private readonly string Folder = Path.Combine(Path.GetTempPath(), "HeliosJobTests." + Guid.NewGuid().ToString("N"));

        public HeliosJobTests() => Directory.CreateDirectory(Folder);

        public void Dispose() => Directory.Delete(Folder, true);

        /// <summary>
        /// A world of one luminaire entity, written as the engine's input files; returns the .env.
        /// </summary>
        private string WriteWorld()
        {
            var world = new HeliosWorld { Name = "Room" };
            // GroupId gives the entity file name Troffer_0.ent, which the next test reads back.
            var luminaire = new HeliosEntity { GroupId = "Troffer", IsLuminaire = true, FileData = "ENTITY Troffer" };
            luminaire.SourceColorFactors.Add(new Color4(1, 0.5, 0.25));
            // The third vector is the translation, read back as such in the next test.
            luminaire.SetTransform(new Vector3(1, 1, 1), new Vector3(0, 0, 90), new Vector3(2, 3, 2.5));
            world.Entities.Add(luminaire);
            world.Materials["Wall"] = new HeliosMaterial { Index = 1, Name = "Wall" };
            // Writes the .wld, the entity file and Materials.att into the folder, plus a .env
            // beside them that names the .wld.
            Assert.True(world.WriteWorldFiles(Path.Combine(Folder, "Room.wld")));
            return Path.Combine(Folder, "Room.env");
        }

        private static void WaitFor(Func<bool> done)
        {
            var watch = Stopwatch.StartNew();
            // Polls every 20 ms for up to 20 s; the final Assert fails the test on time-out
            // instead of letting it hang.
            while (!done() && watch.Elapsed < TimeSpan.FromSeconds(20))
                Thread.Sleep(20);
            Assert.True(done());
        }

        private HeliosStandalone CalculateWorld()
        {
            var helios = new HeliosStandalone { EnableOpenGL = false };
            Assert.True(helios.OpenOrLoadEnvironment(WriteWorld(), true));
            helios.Calculate();
            // The wait lets the calculation reach Complete before any result is read.
            WaitFor(() => helios.Calculation.ControlState == CalculationControlState.Complete);
            // The environment stays open; callers close it.
            return helios;
        }

        [Fact]
        public void WorldFilesAreWrittenAndReadBack()
        {
            var env = WriteWorld();
            // The .env file holds only the world file's name.
            Assert.Equal("Room.wld", File.ReadAllText(env).Trim());
            var world = HeliosWorld.ParseFile(Path.ChangeExtension(env, ".wld"));
            var entity = Assert.Single(world.Entities);
            Assert.Equal("Troffer_0.ent", entity.FileName);
            Assert.Equal(new Vector3(2, 3, 2.5), entity.Translation);
            Assert.True(entity.IsLuminaire);
            Assert.True(File.Exists(Path.Combine(Folder, "Troffer_0.ent")));
            Assert.Contains("Wall", File.ReadAllText(Path.Combine(Folder, "Materials.att")));
        }

        [Fact]
        public void ScaledWorldKeepsItsLuminanceWhenReadAndWrittenAgain()
        {
            // Scaling of 2 on all axes; the colour factor must come back unchanged after a parse
            // and a rewrite.
            var world = new HeliosWorld { Name = "Room", Scaling = new Vector3(2, 2, 2) };
            var luminaire = new HeliosEntity { GroupId = "Troffer", IsLuminaire = true, FileData = "ENTITY Troffer" };
            luminaire.SourceColorFactors.Add(new Color4(1, 0.5, 0.25));
            world.Entities.Add(luminaire);
            var path = Path.Combine(Folder, "Room.wld");
            Assert.True(world.WriteWorldFiles(path));

            // As the layout assistant does: the world is read and written again.
            Assert.True(HeliosWorld.ParseFile(path).WriteWorldFileOnly(path));
            Assert.Equal(new Color4(1, 0.5, 0.25), Assert.Single(Assert.Single(HeliosWorld.ParseFile(path).Entities).SourceColorFactors));
        }

        [Fact]
        public void LayoutAssistantSavedWithoutColourFactorsWritesItsLayoutWorld()
        {
            // A saved assistant in XML whose luminaire has no colour factors.
            var env = WriteWorld();
            // The assistant file sits beside the environment. It names the environment, a 40 W
            // luminaire and its entity file.
            var file = Path.ChangeExtension(env, ".layoutassistant");
            File.WriteAllText(file, "<ValrefenDataContractSerializationObject_Of_LuminaireLayoutAssistant><DataObject><Info><EnvironmentFilePath>" + env
                + "</EnvironmentFilePath><Luminaire><InputWatts>40</InputWatts></Luminaire><LuminaireEntityFileName>Troffer_0.ent</LuminaireEntityFileName></Info></DataObject></ValrefenDataContractSerializationObject_Of_LuminaireLayoutAssistant>");
            var layout = LuminaireLayoutAssistant.Test(env).LayoutSettings;

            // Loads the saved XML, applies the Test settings and calculates into their Result.
            new ValrefenDataContractSerializer<LuminaireLayoutAssistant>().LoadFile(file).DataObject.WithLayoutSettings(layout).Calculate(layout.Result);

            // The layout world is written next to the environment as Room.layout0.wld.
            var world = HeliosWorld.ParseFile(Path.ChangeExtension(env, ".layout0.wld"));
            Assert.NotEmpty(layout.Result.ValidItems);
            // The original luminaire entity plus one copy for each valid layout item all use the
            // same entity file.
            Assert.Equal(1 + layout.Result.ValidItems.Count, world.Entities.Count(e => e.FileName == "Troffer_0.ent"));
        }

        [Fact]
        public void SavedCalculationSettingsKeepTheRadiosityDefaults()
        {
            var env = WriteWorld();
            var helios = new HeliosStandalone { EnableOpenGL = false };
            Assert.True(helios.OpenOrLoadEnvironment(env, false));
            // Settings are saved while the environment is open, then it is closed, so the second
            // instance reads them from disk.
            helios.SaveCalculationSettings();
            helios.CloseEnvironment();

            var reopened = new HeliosStandalone { EnableOpenGL = false };
            Assert.True(reopened.OpenOrLoadEnvironment(env, false));
            // Reopened values must match the defaults the first instance saved.
            Assert.Equal(helios.Radiosity.AmbientExitanceLevel, reopened.Radiosity.AmbientExitanceLevel);
            Assert.Equal(helios.Radiosity.AmbientExitanceBleed, reopened.Radiosity.AmbientExitanceBleed);
            Assert.Equal(helios.Radiosity.PositiveOvershoot, reopened.Radiosity.PositiveOvershoot);
            reopened.CloseEnvironment();
        }

        [Fact]
        public void SavedLayoutAssistantKeepsItsResult()
        {
            // A result with confidence 0.8 and statistics over 6 points.
            var result = new LuminaireLayoutAssistantResult(0.8, 500, 6, 10, new RegionLayoutResult(), Path.Combine(Folder, "Room.layout0.wld"), new Statistics(6, null));
            var path = Path.Combine(Folder, "Room.layoutassistant");
            // JSON mode, unlike the XML assistant file in the earlier test.
            var serializer = new ValrefenDataContractSerializer<LuminaireLayoutAssistant> { SerializationMode = Mode.JsonDotNetJson };
            Assert.True(serializer.SaveFile(new Version(1, 0, 0, 0), LuminaireLayoutAssistant.Test(WriteWorld()).WithSelectedResult(result), path));

            // Reading back through the same serializer restores the selected result's confidence
            // and statistic count.
            var loaded = serializer.LoadFile(path).DataObject.SelectedResult;
            Assert.Equal(0.8, loaded.EstimationConfidence);
            Assert.Equal(6, loaded.Statistics.Count);
        }

        [Fact]
        public void EnvironmentIsCalculatedToTheStoppingCriterion()
        {
            var helios = CalculateWorld();
            Assert.Equal(CalculationProgressState.Complete, helios.Calculation.ProgressState);
            Assert.True(helios.Calculation.RadiosityStepCount > 0);
            // Interior absorbed light reaches one minus the stopping criterion; for example, at
            // least 0.99 when the criterion is 0.01.
            Assert.True(helios.Calculation.LightAbsorbedInterior >= 1 - helios.Radiosity.LightAbsorbed.InteriorStoppingCriterion);
            helios.CloseEnvironment();
        }

        [Fact]
        public void SolvedEnvironmentIsSavedAndRestored()
        {
            var helios = CalculateWorld();
            // High accuracy is saved into the settings before the environment itself is saved.
            helios.CalculationSettings.Radiosity.LightAbsorbed.Accuracy = LightAbsorbedAccuracy.High;
            helios.SaveCalculationSettings();
            // The step count taken before saving shows the restored environment loads the solution
            // instead of solving again.
            var steps = helios.Calculation.RadiosityStepCount;
            var rsf = Path.Combine(Folder, "Room.rsf");
            Assert.True(helios.SaveEnvironment(rsf));
            helios.CloseEnvironment();

            var restored = new HeliosStandalone { EnableOpenGL = false };
            Assert.True(restored.OpenOrLoadEnvironment(rsf, true));
            Assert.Equal(CalculationProgressState.Complete, restored.Calculation.ProgressState);
            Assert.Equal(steps, restored.Calculation.RadiosityStepCount);
            Assert.Equal("Room", restored.EnvironmentName);
            // The High accuracy saved above comes back as a 0.01 interior stopping criterion.
            Assert.Equal(0.01, restored.Radiosity.LightAbsorbed.InteriorStoppingCriterion, 6);
            restored.CloseEnvironment();
        }

        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void CalcPointResultsMapToTheirPoints(bool multiThreaded)
        {
            // The mapping must hold both single-threaded and multi-threaded.
            var helios = new HeliosStandalone { EnableOpenGL = false, CalculateCalcPointsMultiThreaded = multiThreaded };
            Assert.True(helios.OpenOrLoadEnvironment(WriteWorld(), false));
            helios.CalcPointsDefinitions = new DefinitionGroup(new[] { new SimpleDefinition("Floor", "d1", null, Metric.Illuminance, null, null) });
            var positions = new[] { new Vector3(1, 1, 0), new Vector3(2, 1, 0), new Vector3(3, 1, 0) };
            // Point 0 faces up while points 1 and 2 face down, so point 0 reads differently from
            // the others.
            var directions = new[] { Vector3.UnitZ, -Vector3.UnitZ, -Vector3.UnitZ };
            double[] Values(Metric metric) => helios.CalcPointsResults.Results.Single(r => r.Metric == metric).Values.ToArray();
            // Replaces the series with the chosen points and calculates them; results are read
            // right after the call returns.
            void Calculate(params int[] points)
            {
                helios.CalcPointsSeries = new SeriesGroup(new[] { new Series("s1", "d1", Metric.Illuminance, points.Select(i => positions[i]), points.Select(i => directions[i])) });
                helios.CalculateCalcPoints();
            }

            // Each point alone gives what the renderer answers for it; together, each keeps its own.
            var alone = Enumerable.Range(0, 3).Select(i => { Calculate(i); return (total: Values(Metric.Illuminance)[0], direct: Values(Metric.DirectIlluminance)[0]); }).ToArray();
            Calculate(0, 1, 2);

            // Differing values for points 0 and 1 stop the comparison from passing on identical
            // numbers.
            Assert.NotEqual(alone[0], alone[1]);
            Assert.Equal(alone.Select(a => a.total), Values(Metric.Illuminance));
            Assert.Equal(alone.Select(a => a.direct), Values(Metric.DirectIlluminance));
            // Interreflected illuminance is total minus direct for each point.
            Assert.Equal(alone.Select(a => a.total - a.direct), Values(Metric.InterreflectedIlluminance));
            Assert.All(helios.CalcPointsResults.Results, r => Assert.Equal("d1", r.DefinitionId));
            // The last run calculated three values, one per point.
            Assert.Equal(3, helios.Calculation.CalcValuesCalculated);
            helios.CloseEnvironment();
        }

        [Theory]
        [InlineData(Metric.Illuminance)]
        [InlineData(Metric.Exitance)]
        [InlineData(Metric.LuminanceDiffuse)]
        [InlineData(Metric.CylindricalIlluminance)]
        [InlineData(Metric.CylindricalIlluminanceToIlluminance)]
        [InlineData(Metric.DaylightFactor)]
        public void CalcPointsCanceledAtTheFirstProgressEndWithoutResults(Metric metric)
        {
            var helios = new HeliosStandalone { EnableOpenGL = false };
            Assert.True(helios.OpenOrLoadEnvironment(WriteWorld(), false));
            // The user's option that allows the daylight factor under any sky.
            helios.Radiosity.IgnoreDaylightFactorConventions = true;
            helios.CalcPointsDefinitions = new DefinitionGroup(new[] { new SimpleDefinition("Floor", "d1", null, metric, null, null) });
            helios.CalcPointsSeries = new SeriesGroup(new[] { new Series("s1", "d1", metric, new[] { new Vector3(1, 1, 0), new Vector3(2, 1, 0) }, new[] { Vector3.UnitZ, Vector3.UnitZ }) });
            // Cancels from the first progress event, before any results exist.
            helios.CalculationProgress += () => helios.CancelCalculation();

            helios.CalculateCalcPoints();

            // A cancelled run leaves no results rather than partial ones.
            Assert.Null(helios.CalcPointsResults);
            helios.CloseEnvironment();
        }

        [Fact]
        public void AnnualDaylightMetersTakeEachWeatherRecord()
        {
            var june = new WeatherData { Year = 2023, Month = 6, Day = 21, Hour = 12, ValidData = 1, DiffuseHorizontalIrradiance = 100, DirectNormalIrradiance = 500 };
            // December has diffuse light only, while June adds direct normal irradiance, so their
            // samples differ.
            var december = new WeatherData { Year = 2023, Month = 12, Day = 21, Hour = 12, ValidData = 1, DiffuseHorizontalIrradiance = 50 };
            // Each Calculate call sets this, and Values reads it for the result key.
            Series series = null;
            AnnualDaylightResultsData Calculate(params WeatherData[] records)
            {
                var helios = new HeliosStandalone { EnableOpenGL = false };
                Assert.True(helios.OpenOrLoadEnvironment(WriteWorld(), false));
                var station = new WeatherStation { Index = 7 };
                station.WeatherData.AddRange(records);
                helios.Daylighting.DaylightEnabled = true;
                helios.Daylighting.AnnualDaylightEnabled = true;
                helios.Daylighting.AnnualDaylightMeterFixedSize = true;
                helios.Daylighting.PerezWeatherStation = station;
                helios.CalcPointsDefinitions = new DefinitionGroup(new[] { new SimpleDefinition("Floor", "d1", null, Metric.Illuminance, null, null) });
                series = new Series("s1", "d1", Metric.Illuminance, new[] { new Vector3(1, 1, 0.8), new Vector3(2, 1, 0.8) }, new[] { Vector3.UnitZ, Vector3.UnitZ });
                helios.CalcPointsSeries = new SeriesGroup(new[] { series });
                helios.Calculate();
                WaitFor(() => helios.Calculation.ControlState == CalculationControlState.Complete);
                // Results are taken before the environment is closed.
                var results = helios.AnnualDaylightElementMeterResults;
                helios.CloseEnvironment();
                return results;
            }
            // Values for one series, metric and weather sample, keyed by the series' definition
            // key.
            double[] Values(AnnualDaylightResultsData data, Metric metric, int sample) => data.Results[series.DefinitionSeriesKey][metric][sample].Values.ToArray();

            // Each record alone gives the renderer's answer for it; together, each sample keeps its own.
            var alone = new[] { Calculate(june), Calculate(december) };
            var results = Calculate(june, december);

            // One sample for each weather record.
            Assert.Equal(2, results.Samples.Length);
            Assert.NotEqual(Values(alone[0], Metric.Illuminance, 0), Values(alone[1], Metric.Illuminance, 0));
            foreach (var metric in new[] { Metric.Illuminance, Metric.DirectIlluminance })
                for (int sample = 0; sample < 2; sample++)
                    Assert.Equal(Values(alone[sample], metric, 0), Values(results, metric, sample));
            for (int sample = 0; sample < 2; sample++)
                Assert.Equal(Values(results, Metric.Illuminance, sample).Zip(Values(results, Metric.DirectIlluminance, sample), (total, direct) => total - direct),
                             Values(results, Metric.InterreflectedIlluminance, sample));
        }

        [Fact]
        public void DisplayDataFileGivesItsTrianglesWithTheirColours()
        {
            // A header (386 bytes) of one opaque surface, then that surface: one white triangle.
            var path = Path.Combine(Folder, "Room.rendering.ddf");
            using (var writer = new BinaryWriter(File.Create(path)))
            {
                // Ten characters padded with NULs, each written as one byte under the writer's
                // default UTF-8 encoding.
                writer.Write("DDF1".PadRight(10, '\0').ToCharArray());
                writer.Write(new byte[6 * 8]);
                writer.Write(1u);
                writer.Write(new byte[11 * 4 + 5 * 4 + 2 * 2 + 128 * 2]);
                writer.Write(new byte[33 + 1 + 2 + 2]);
                foreach (var n in new uint[] { 3, 3, 0, 1, 2 }) writer.Write(n);
                // The asserts below expect these floats to give corners at the origin, unit X and
                // unit Y, all white.
                foreach (var f in new float[] { 0, 0, 0, 1, 0, 0, 0, 1, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1 }) writer.Write(f);
            }

            var data = new Valrefen.Helios.DisplayData.DisplayData();
            data.Parse(path);
            var triangle = Assert.Single(data.Polygons);
            Assert.Equal(new[] { Vector3.Origin, Vector3.UnitX, Vector3.UnitY }, triangle.Nodes);
            Assert.All(triangle.Colors, c => Assert.Equal(new Color4(1, 1, 1, 1), c));
        }

        [Fact]
        public void RaytraceFillsTheImageAndSavesItAsHdr()
        {
            var helios = CalculateWorld();
            helios.Raytracing.Width = 40;
            helios.Raytracing.Height = 30;
            bool complete = false;
            // The test waits on this completion flag before reading the result.
            helios.RaytraceComplete += () => complete = true;
            var result = helios.StartRaytrace(new Viewport(0, 0, 40, 30), new Viewpoint(), new Color4(0, 0, 0));
            WaitFor(() => complete);
            Assert.Equal(new Size(40, 30), result.ImageSize);
            // Differing top-left and bottom-left pixels show the image is not a single fill.
            Assert.NotEqual(result.RgbImage.GetPixel(0, 0), result.RgbImage.GetPixel(0, 29));
            var hdr = Path.Combine(Folder, "Room.hdr");
            Assert.True(result.SaveHdrImage(hdr));
            // Radiance HDR files begin with the #?RADIANCE signature.
            Assert.StartsWith("#?RADIANCE", File.ReadAllText(hdr));
            helios.CloseEnvironment();
        }
    }
}
