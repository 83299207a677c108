/*
 * Exercises the infrastructure around the geometry core: serialization with versions, JSON type
 * names and encryption, settings files, folder cleanup, compression, unit conversion, Dex import,
 * contour colours, region booleans, triangulation, criteria, the zonal cavity method and the area
 * estimator. File tests write to uniquely named temporary paths and remove them at the end.
 * RegionBoolean.Mode and Triangulator.Mode are static and shared by every caller, so tests that
 * change them restore them in finally blocks. A downlight parsed from an inline IES text feeds
 * both the zonal cavity and area estimator tests.
 */
using Valrefen.Core;
using Valrefen.Core.AreaEstimator;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Photometry;
using Valrefen.Core.Serialization;
using Valrefen.Core.ValrefenDex;
using Xunit;

namespace ValrefenCore.Tests;

public class InfraTests
{
    [Fact]
    public void SerializerRoundTripsAnImmutableStyle()
    {
        var style = new TextStyle(new FontSettings("Arial", 12), new Color4(0.5, 0.25, 0, 1), TextMode.DoubleSided);
        var serializer = new ValrefenDataContractSerializer<TextStyle>();

        // The version written with the data must come back unchanged in DataVersion.
        var text = serializer.Serialize(new Version(2, 1), style);
        var read = serializer.Deserialize(text);

        Assert.Equal(new Version(2, 1), read.DataVersion);
        Assert.Equal(style, read.DataObject);
        // Equality follows the values: changing only the font size makes the styles unequal.
        Assert.NotEqual(style, read.DataObject.WithFont(style.Font.WithSize(13)));
    }

    [Fact]
    public void SerializerCreatesOnlyTheProgramsOwnTypesNamedInJson()
    {
        var style = new TextStyle(new FontSettings("Arial", 12), new Color4(0.5, 0.25, 0, 1), TextMode.DoubleSided);
        // Typed as object, so the concrete type can only be recovered from the type name written
        // into the JSON.
        var serializer = new ValrefenDataContractSerializer<object> { SerializationMode = Mode.JsonDotNetJson };

        Assert.Equal(style, serializer.Deserialize(serializer.Serialize(new Version(2, 1), style)).DataObject);
        // The JSON names a framework type rather than one of the program's own, so deserializing
        // it yields null.
        Assert.Null(serializer.Deserialize("{\"DataVersion\":\"2.1\",\"DataObject\":{\"$type\":\"System.Text.StringBuilder, mscorlib\"}}"));
    }

    [Fact]
    public void SerializerLoadsAFileEncryptedUnderTheSameKeyThroughAnotherEncryptionObject()
    {
        var style = new TextStyle(new FontSettings("Arial", 12), new Color4(0.5, 0.25, 0, 1), TextMode.DoubleSided);
        // A GUID file name keeps concurrent runs from sharing a file.
        var path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
        var serializer = new ValrefenDataContractSerializer<TextStyle> { PropagateExceptions = true };

        // A separate encryption object built from the same key string reads the file back, so
        // nothing carries over in the first object's state.
        using (var encryption = new ValrefenEncryption("settings key"))
            Assert.True(serializer.SaveFile(new Version(2, 1), style, path, encryption));
        using (var encryption = new ValrefenEncryption("settings key"))
            Assert.Equal(style, serializer.LoadFile(path, encryption).DataObject);
        File.Delete(path);
    }

    [Fact]
    public void SettingsProviderLoadsSavedSettingsAndSavingNullRemovesThem()
    {
        var path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
        var provider = new ValrefenSettingsProvider<SimpleDefinition>(new ValrefenSettingsProviderInfo(path) { ProductVersion = new Version(1, 0) });
        // Nothing has been saved at the new path yet, so nothing loads.
        Assert.Null(provider.LoadIfAvailable(Mode.Automatic));

        provider.Save(new SimpleDefinition("Defaults", "1", new[] { "Layer" }, Metric.Illuminance, null, null), Mode.JsonDotNetJson);
        Assert.Equal("Defaults", provider.LoadIfAvailable(Mode.Automatic).Name);

        // Saving null deletes the settings file rather than writing an empty one.
        provider.Save(null, Mode.JsonDotNetJson);
        Assert.False(File.Exists(path));
        Assert.Null(provider.LoadIfAvailable(Mode.Automatic));
    }

    [Fact]
    public void FileCleanupDeletesEmptySubfoldersButKeepsTheRootFolder()
    {
        var root = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()));
        var sub = root.CreateSubdirectory("Old");

        // The emptied subfolder "Old" goes and the root stays, so the root.Delete below can
        // succeed because the root is left empty.
        new ValrefenCleanUpFiles(root.FullName, true, ValrefenCleanUpFiles.CleanUpFilesMode.OnDemand, TimeSpan.FromDays(30)).PerformCleanup();

        Assert.False(Directory.Exists(sub.FullName));
        Assert.True(Directory.Exists(root.FullName));
        root.Delete();
    }

    [Fact]
    public void CompressionRoundTripsText()
    {
        // 20 characters repeated 200 times gives 4000 characters of highly repetitive text, so
        // compression must shrink it.
        var text = string.Concat(Enumerable.Repeat("Illuminance 500 lx; ", 200));

        var sevenZip = Compression7Z.Compress(text, Compression7Z.Options.Ultra);
        Assert.True(sevenZip.Length < text.Length);
        Assert.Equal(text, Compression7Z.Decompress(sevenZip));

        Assert.Equal(text, CompressionZip.Decompress(CompressionZip.Compress(text)));

        // A failed extraction over an earlier file reports the failure rather than that file.
        var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()));
        var path = Path.Combine(folder.FullName, "solution.txt");
        File.WriteAllText(path, "earlier");
        try
        {
            // Three arbitrary bytes are not a valid archive, so decompressing them over the
            // existing file must throw.
            Assert.ThrowsAny<Exception>(() => Compression7Z.Decompress(new byte[] { 1, 2, 3 }, new FileInfo(path)));
            // So does an update of that file that the command-line tool could not make.
            Assert.ThrowsAny<Exception>(() => Compression7Z.Update(folder, new FileInfo(path), Compression7Z.Options.Normal));
        }
        finally
        {
            // A recursive delete also removes the file written above.
            folder.Delete(true);
        }
    }

    [Fact]
    public void UnitConversionUsesTheRoundedIlluminanceFactor()
    {
        // 10 fc converts to 107.639 lux.
        Assert.Equal(107.639, ValrefenUnitConversion.ConvertUnits(10, Units.Footcandles, Units.Lux), 3);
        // Into the Lux10 unit, the same 10 fc comes out at exactly 100.
        Assert.Equal(100, ValrefenUnitConversion.ConvertUnits(10, Units.Footcandles, Units.Lux10), 6);
        // This pair of units has no conversion and throws.
        Assert.Throws<InvalidOperationException>(() => ValrefenUnitConversion.ConvertUnits(10, Units.Footcandles10, Units.Lux10));
    }

    [Fact]
    public void ValrefenDexImportBuildsSurfacesAndReportsBadInput()
    {
        // One entity with one rectangular surface at z = 1, 2 wide and 3 deep.
        const string json = "{\"Entities\":[{\"Label\":\"Desk\",\"Surfaces\":[{\"MaterialId\":7,\"Vertices\":[" +
            "{\"X\":0,\"Y\":0,\"Z\":1},{\"X\":2,\"Y\":0,\"Z\":1},{\"X\":2,\"Y\":3,\"Z\":1},{\"X\":0,\"Y\":3,\"Z\":1}]}]}]}";

        var data = ValrefenDexData.Parse(json);
        var surface = data.Entities.Single().ToSurfaceGeometry().Surfaces.Single();

        Assert.False(data.HasErrors);
        // 2 x 3 gives area 6.
        Assert.Equal(6, surface.Area, 6);
        // The numeric MaterialId 7 is carried over as the string "7".
        Assert.Equal("7", surface.MaterialId);
        Assert.True(ValrefenDexData.Parse("not a dex file").HasErrors);
    }

    [Fact]
    public void FixedContourColorsRunFromBlueToRed()
    {
        var map = ValueColorMap.ContoursFixedColorScheme(new double[] { 100, 200, 300 }, 0.25);

        var low = map.Color(100);
        var high = map.Color(300);

        Assert.True(low.B > low.R);
        Assert.True(high.R > high.B);
        // The test expects alpha 0.75 for the 0.25 passed in.
        Assert.Equal(0.75, high.A, 6);
    }

    [Theory]
    [InlineData(RegionBoolean.RegionBooleanMode.PolyBoolean)]
    [InlineData(RegionBoolean.RegionBooleanMode.NetTopologySuite)]
    public void RegionBooleansComputeAreas(RegionBoolean.RegionBooleanMode mode)
    {
        // The mode is static, so it is saved here and restored in finally to keep other tests on
        // the default.
        var previous = RegionBoolean.Mode;
        RegionBoolean.Mode = mode;
        try
        {
            // a spans x from -1 to 1 and b from 0 to 2, both 2 high, so they overlap in a 1 x 2
            // strip.
            var a = new Region3(new Surface3(Polygon3.CreateRectangle(2, 2, Vector3.Origin)));
            var b = new Region3(new Surface3(Polygon3.CreateRectangle(2, 2, new Vector3(1, 0, 0))));

            // Union 4 + 4 - 2 = 6, intersection 2, and a minus b leaves 4 - 2 = 2.
            Assert.Equal(6, Region3.Merge(a, b, GeometryBooleanOperation.Or).Area, 4);
            Assert.Equal(2, Region3.Merge(a, b, GeometryBooleanOperation.And).Area, 4);
            Assert.Equal(2, Region3.Merge(a, b, GeometryBooleanOperation.Subtract).Area, 4);
        }
        finally
        {
            RegionBoolean.Mode = previous;
        }
    }

    [Fact]
    public void PolyBooleanMergeTakesARegionWhoseOpeningCoversItAsEmpty()
    {
        var previous = RegionBoolean.Mode;
        RegionBoolean.Mode = RegionBoolean.RegionBooleanMode.PolyBoolean;
        try
        {
            // Self-merged, a's opening takes its whole boundary, so no vertex is left of a.
            var a = new Region3(new Surface3(Polygon3.CreateRectangle(2, 2, Vector3.Origin), new[] { Polygon3.CreateRectangle(4, 4, Vector3.Origin).Reverse() }));
            var b = new Region3(new Surface3(Polygon3.CreateRectangle(2, 2, new Vector3(1, 0, 0))));

            // With nothing left of a, the union is just b's area of 4.
            Assert.Equal(4, Region3.Merge(a, b, GeometryBooleanOperation.Or, true, true).Area, 4);
        }
        finally
        {
            RegionBoolean.Mode = previous;
        }
    }

    [Fact]
    public void TriangulationKeepsHolesAndCarriesValues()
    {
        var square = Polygon3.CreateRectangle(4, 4, Vector3.Origin);
        var hole = Polygon3.CreateRectangle(2, 2, Vector3.Origin).Reverse();
        var steiner = new[] { new Vector3(-1.5, 0.2, 0), new Vector3(1.5, -0.3, 0) };

        // The two Steiner points lie in the ring, outside the opening, and must appear among the
        // mesh nodes.
        var mesh = Triangulator.Triangulate(new Surface3(new[] { square, hole }), steiner, new TriangulationSettings());
        Assert.Equal(12, Area(mesh), 6);
        Assert.Contains(steiner[1], mesh.Nodes);

        // Poly2Tri is also checked; the finally block sets the static mode back to TriangleNet.
        Triangulator.Mode = Triangulator.TriangulationMode.Poly2Tri;
        try
        {
            Assert.Equal(12, Area(Triangulator.Triangulate(new Surface3(new[] { square, hole }), new TriangulationSettings())), 6);
        }
        finally
        {
            Triangulator.Mode = Triangulator.TriangulationMode.TriangleNet;
        }

        var points = new[] { new Vector3(0, 0, 0), new Vector3(2, 0, 0), new Vector3(2, 2, 0), new Vector3(0, 2, 0), new Vector3(1, 1, 0) };
        // A point cloud with one value per node; the mesh keeps each value with its node.
        var cloud = Triangulator.Triangulate(points, new[] { 1.0, 2, 3, 4, 5 }, null, null, new TriangulationSettings());
        Assert.Equal(4, Area(cloud), 6);
        // Finding the centre point by node index checks that its value, 5, moved with it during
        // triangulation.
        Assert.Equal(5.0, cloud.Values[cloud.Nodes.IndexOf(points[4])]);
    }

    /// <summary>
    /// Sums half the cross-product magnitude of each index triple; for (0, 0), (2, 0), (0, 2) that
    /// is 4 / 2 = 2.
    /// </summary>
    private static double Area(TriangleMesh3 mesh) => Enumerable.Range(0, mesh.Indices.Length / 3).Sum(t =>
    {
        var p = mesh.Indices.Skip(3 * t).Take(3).Select(i => mesh.Nodes[i]).ToArray();
        return Vector3.CrossProduct(p[1] - p[0], p[2] - p[0]).Magnitude() / 2;
    });

    // A downlight of 4000 lumens with a cosine distribution, 0.3 by 0.6 m.
    private const string DownlightIes = """
        IESNA:LM-63-2002
        TILT=NONE
        1 4000 4 10 1 1 2 0.3 0.6 0
        1 1 40
        0 10 20 30 40 50 60 70 80 90
        0
        318.3 313.5 299.1 275.7 243.8 204.6 159.2 108.9 55.3 0
        """;

    private static SourceDefinition Downlight() => new SourceDefinition(Valrefen.Core.Photometry.PhotometricFile.Parse("downlight.ies", DownlightIes).Data);

    [Fact]
    public void CriterionWithOnlyOrChildrenIsMetOnlyWhereOneOfThemIsMet()
    {
        // A child criterion joined by Or, comparing the average illuminance in footcandles against
        // its target.
        Criterion Or(double target, CriterionMode mode) => new Criterion(target, mode, StatisticType.Average, Metric.Illuminance, Units.Footcandles,
            DisplayPrecisionMode.None, 0, 0, VarianceMode.None, CriterionOperator.Or);
        // At least 10 fc, and either at most 20 or at least 50.
        var criterion = new Criterion(10, CriterionMode.MinimumInclusive, StatisticType.Average, Metric.Illuminance, Units.Footcandles,
            DisplayPrecisionMode.None, 0, 0, VarianceMode.None, CriterionOperator.None, [Or(20, CriterionMode.MaximumInclusive), Or(50, CriterionMode.MinimumInclusive)]);

        // 15 is at least 10 and at most 20.
        Assert.True(criterion.IsMet(15, Units.Footcandles));
        // 60 is at least 10 and at least 50.
        Assert.True(criterion.IsMet(60, Units.Footcandles));
        // 30 passes the parent's 10 but neither Or child.
        Assert.False(criterion.IsMet(30, Units.Footcandles));
        // 5 fails the parent's minimum of 10, so the children cannot rescue it.
        Assert.False(criterion.IsMet(5, Units.Footcandles));
    }

    [Fact]
    public void ZonalCavityLayoutMeetsTheIlluminanceTarget()
    {
        var criterion = new Criterion(30, CriterionMode.MinimumInclusive, StatisticType.Average, Metric.Illuminance, Units.Footcandles);
        var source = Downlight();
        // The room is 40 x 30 x 9; Validate returns the object whose results are checked below.
        var zone = new Valrefen.Core.ZonalCavityMethod.ZonalCavityMethod(source, new Valrefen.Core.ZonalCavityMethod.ZonalCavityMethod.PhotometricData(source), new Vector3(40, 30, 9), 2.5, 0, 0.8, 0.5, 0.2,
            new Vector2(2, 4), false, true, false, false, 0, criterion, null).Validate();

        Assert.InRange(zone.CoefficientOfUtilization, 0.3, 1);
        Assert.True(zone.LuminaireCount > 0);
        Assert.True(zone.AverageWorkplaneIlluminance >= 30, zone.AverageWorkplaneIlluminance.ToString());
    }

    [Fact]
    public void AreaEstimatorFindsLayoutsForASource()
    {
        var estimator = new AreaEstimator(Downlight(), new Layout(), new Display(), new AreaEstimatorOptions(false, 1, TimeSpan.FromSeconds(1), null, null));

        // Calculate is asynchronous and is waited on here so the test can check its final status.
        Assert.Equal(AreaEstimator.Status.Complete, estimator.Calculate().GetAwaiter().GetResult());
        var results = estimator.CalculateOptimizerResults();

        Assert.NotEmpty(results);
        Assert.Contains(results, r => r.ScoreIsValid && r.Statistics.Minimum >= 0.5);

        // WithLayout returns a new estimator whose layout requires at least 1 of minimum
        // illuminance; the first estimator is left as it was.
        var brighter = estimator.WithLayout(estimator.Layout.WithMinimumIlluminance(1));
        Assert.Equal(AreaEstimator.Status.Complete, brighter.Calculate().GetAwaiter().GetResult());
        var valid = brighter.CalculateOptimizerResults().Where(r => r.ScoreIsValid).ToList();
        Assert.NotEmpty(valid);
        // Every result with a valid score in the new layout must reach that minimum of 1.
        Assert.All(valid, r => Assert.True(r.Statistics.Minimum >= 1, r.Statistics.Minimum.ToString()));
    }
}
