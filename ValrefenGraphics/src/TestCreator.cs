/*
 * Builds a sample OpenGL renderer and two sample overlays for exercising the graphics library by
 * hand. CreateTestRenderer makes a renderer named "Test", loads one texture and registers four
 * surface materials. It then runs six helpers in a fixed order, each adding lines, line styles,
 * surfaces, text or calculation points to that same renderer. Helpers refer to styles and
 * materials by string name, so a name used for geometry must match the one passed to the matching
 * AddLineStyle, AddTextStyle or AddSurfaceMaterial call. The two overlay factories differ only in
 * their anchors.
 */
using Valrefen.Core;
using Valrefen.Graphics.OpenGL;
using System.Drawing;
using System.Runtime.Versioning;
namespace Valrefen.Graphics;

/// <summary>
/// Because the class is marked Windows-only, platform-compatibility analysis flags calls to it from
/// code that may run elsewhere.
/// </summary>
[SupportedOSPlatform("windows")]
public sealed class TestCreator
{
    private TestCreator() { }

    static Random Random = new Random();

    public static OpenGL.Renderer CreateTestRenderer()
    {
        var r = new OpenGL.Renderer("Test");
        // This is a relative path with a backslash separator. The returned index is what
        // TextureOptions uses to refer to the loaded image.
        var imageIndexA = r.LoadTexture("Test Files\\TextureUV.bmp");
        var textStyle = new TextureOptions(imageIndexA);
        // A white fill with black edges and the texture attached. It is registered next under the
        // name "Texture", which TestCuboid assigns to one face.
        var surfaceStyle = new SurfaceStyle(new Color4(1, 1, 1, 1), new LineStyle(new Color4(0, 0, 0, 1)), textStyle);

        r.AddSurfaceMaterial("Texture", surfaceStyle);
        // Floor, Walls and Ceiling are greys of 0.2, 0.5 and 0.8 with black edges; of these,
        // TestCuboid uses Walls and Ceiling.
        r.AddSurfaceMaterial("Floor", new SurfaceStyle(new Color4(0.2, 0.2, 0.2, 1), new Color4(0, 0, 0, 1)));
        r.AddSurfaceMaterial("Walls", new SurfaceStyle(new Color4(0.5, 0.5, 0.5, 1), new Color4(0, 0, 0, 1)));
        r.AddSurfaceMaterial("Ceiling", new SurfaceStyle(new Color4(0.8, 0.8, 0.8, 1), new Color4(0, 0, 0, 1)));

        // TestSurfacesBasic, TestEllipsoid, TestCylinders, TestRegionB, TestSelfIntersectingRegion
        // and TestManualText are not in this sequence, so their content is not in the renderer
        // returned here.
        TestGeometryLines(r);
        TestLineStrings(r);
        TestLineStyles(r);
        TestCuboid(r);
        TestText(r);
        TestCalcPoints(r);

        return r;
    }

    /// <summary>
    /// Anchors at bottom-right. The 600 by 800 viewable area, margin of 20 and scale of 0.5 are the
    /// same as in CreateTestOverlayB.
    /// </summary>
    public static Overlay CreateTestOverlayA(OpenGL.Renderer renderer)
    {
        return new Overlay(renderer)
        {
            AnchorVertical = AlignVertical.Bottom,
            AnchorHorizontal = AlignHorizontal.Right,
            ViewableWidth = 600,
            ViewableHeight = 800,
            ViewableMargin = 20,
            ScaleFactor = 0.5,
        };
    }

    /// <summary>
    /// Uses the same sizes as overlay A but anchors at the middle of the left side.
    /// </summary>
    public static Overlay CreateTestOverlayB(OpenGL.Renderer renderer)
    {
        return new Overlay(renderer)
        {
            AnchorVertical = AlignVertical.Middle,
            AnchorHorizontal = AlignHorizontal.Left,
            ViewableWidth = 600,
            ViewableHeight = 800,
            ViewableMargin = 20,
            ScaleFactor = 0.5,
        };
    }

    /// <summary>
    /// Draws five horizontal lines, one per LinePattern, stacked one unit apart and each tied to a
    /// style of the same name.
    /// </summary>
    static void TestLineStyles(OpenGL.Renderer renderer)
    {
        var solidStyleName = "Solid";
        var dashStyleName = "Dash";
        var dotStyleName = "Dot";
        var dashDotStyleName = "DashDot";
        var dashDotDotStyleName = "DashDotDot";

        var size = 4;
        var originX = 0;
        // For example, with size 4 and origin (0, -5) the lines run from x = -4 to x = 4 at y =
        // -5, -6, -7, -8 and -9.
        var originY = -5;

        renderer.AddLines(new LineString3([new Vector3(originX - size, originY, 0), new Vector3(originX + size, originY, 0)], solidStyleName));
        renderer.AddLines(new LineString3([new Vector3(originX - size, originY - 1, 0), new Vector3(originX + size, originY - 1, 0)], dashStyleName));
        renderer.AddLines(new LineString3([new Vector3(originX - size, originY - 2, 0), new Vector3(originX + size, originY - 2, 0)], dotStyleName));
        renderer.AddLines(new LineString3([new Vector3(originX - size, originY - 3, 0), new Vector3(originX + size, originY - 3, 0)], dashDotStyleName));
        renderer.AddLines(new LineString3([new Vector3(originX - size, originY - 4, 0), new Vector3(originX + size, originY - 4, 0)], dashDotDotStyleName));

        var color = new Color4(0, 0, 0, 1);
        var transparent = new Color4(0, 0, 0, 0);
        var width = 2;
        var factor = 32;

        // All five styles share black, a fully transparent second color, width 2 and factor 32, so
        // only the pattern differs. They are registered after the lines that name them.
        renderer.AddLineStyle(solidStyleName, new LineStyle(color, transparent, width, LinePattern.Solid, factor));
        renderer.AddLineStyle(dashStyleName, new LineStyle(color, transparent, width, LinePattern.Dash, factor));
        renderer.AddLineStyle(dotStyleName, new LineStyle(color, transparent, width, LinePattern.Dot, factor));
        renderer.AddLineStyle(dashDotStyleName, new LineStyle(color, transparent, width, LinePattern.DashDot, factor));
        renderer.AddLineStyle(dashDotDotStyleName, new LineStyle(color, transparent, width, LinePattern.DashDotDot, factor));
    }

    /// <summary>
    /// Adds a black width-1 cross along the x and y axes and a dark-orange and black dashed segment
    /// from the origin to (3, 2, 0).
    /// </summary>
    static void TestGeometryLines(OpenGL.Renderer renderer)
    {
        var lineStyleAName = "Basic";
        renderer.AddLineStyle(lineStyleAName, new LineStyle(Color.Black.ToColor4(), 1));

        var lineStyleBName = "Stripe";
        // Width 4, dash pattern and factor 32, with black as the second color.
        renderer.AddLineStyle(lineStyleBName, new LineStyle(Color.DarkOrange.ToColor4(), Color.Black.ToColor4(), 4, LinePattern.Dash, 32));

        var lineA = new LineString3([new Vector3(-4, 0, 0), new Vector3(4, 0, 0)], lineStyleAName);
        var lineB = new LineString3([new Vector3(0, -4, 0), new Vector3(0, 4, 0)], lineStyleAName);
        var lineC = new LineString3([new Vector3(0, 0, 0), new Vector3(3, 2, 0)], lineStyleBName);
        var lineD = new LineString3([new Vector3(0, 0, 0), new Vector3(3, 2, 1)], lineStyleAName);
        var lineE = new LineString3([new Vector3(0, 0, 0), new Vector3(3, 2, -1)], lineStyleAName);
        renderer.AddLines([lineA, lineB]);
        renderer.AddLines(lineC);
    }

    /// <summary>
    /// Outlines a rectangle, a circle and an ellipse built around the origin. Each call passes a
    /// style object together with its name instead of registering the style separately.
    /// </summary>
    static void TestLineStrings(OpenGL.Renderer renderer)
    {
        // The boolean given with the nodes is true for the rectangle and ellipse and false for the
        // circle.
        renderer.AddLines(new LineString3(Polygon3.CreateRectangle(6, 4, Vector3.Origin).Nodes, true), "Rectangle", new LineStyle(Color.Red.ToColor4(), Color.Red.ToColor4(0), 2, LinePattern.DashDotDot, 32));
        renderer.AddLines(new LineString3(Polygon3.CreateCircle(Vector3.Origin, 4).Nodes, false), "Circle", new LineStyle(Color.Magenta.ToColor4()));
        renderer.AddLines(new LineString3(Polygon3.CreateEllipse(Vector3.Origin, new Vector2(8, 4)).Nodes, true), "Ellipse", new LineStyle(Color.Green.ToColor4()));
    }

    /// <summary>
    /// Builds six flat polygons in the z = 0 plane but adds only surfaceA, the triangle with
    /// corners (0, 0.5), (-0.5, -0.5) and (0.5, -0.5).
    /// </summary>
    static void TestSurfacesBasic(OpenGL.Renderer renderer)
    {
        var surfaceA = new Surface3(new Polygon3([new Vector3(0, 0.5, 0), new Vector3(-0.5, -0.5, 0), new Vector3(0.5, -0.5, 0)]));
        var surfaceB = new Surface3(new Polygon3([new Vector3(0, 0, 0), new Vector3(1, 0, 0), new Vector3(0, 1, 0)]));
        var surfaceC = new Surface3(new Polygon3([new Vector3(-0.5, -0.5, 0), new Vector3(0.5, -0.5, 0), new Vector3(0.5, 0.5, 0), new Vector3(-0.5, 0.5, 0)]));
        var surfaceD = new Surface3(new Polygon3([new Vector3(-0.75, -0.75, 0), new Vector3(0.75, -0.75, 0), new Vector3(0.75, 0.75, 0), new Vector3(-0.75, 0.75, 0)]));
        var surfaceE = new Surface3(new Polygon3([new Vector3(-1, -1, 0), new Vector3(1, -1, 0), new Vector3(1, 1, 0), new Vector3(-1, 1, 0)]));
        var surfaceF = new Surface3(Polygon3.CreateRectangle(1, 1));

        renderer.AddSurfaces(surfaceA);
    }

    static void TestCuboid(OpenGL.Renderer renderer)
    {
        // Builds a 4 by 2 by 1 cuboid at the origin, reverses the mesh, then gives every face the
        // Walls material.
        var surfaces = SurfaceMesh3.CreateCuboid(new Vector3(4, 2, 1), Vector3.Origin).Reverse().Surfaces
            .Select(x => x.WithMaterialId("Walls")).ToList();
        // The first two faces of the reversed mesh are switched to Texture and Ceiling. Which
        // faces those are depends on the order produced by CreateCuboid and Reverse, and the
        // indexing needs at least two faces.
        surfaces[0] = surfaces[0].WithMaterialId("Texture");
        surfaces[1] = surfaces[1].WithMaterialId("Ceiling");

        renderer.AddSurfaces(surfaces);
    }

    static void TestEllipsoid(OpenGL.Renderer renderer)
    {
        var geo = TriangleMesh3.CreateEllipsoid(new Vector3(4, 2, 1), Vector3.Origin);

        // Uses the material name Ellipsoid, which CreateTestRenderer does not register.
        renderer.AddSurfaces(geo, "Ellipsoid");
    }

    /// <summary>
    /// Adds three elliptical cylinders from the origin, each built from two vectors of length 0.5
    /// and 0.25 on different axes. They are filled dark red, green and blue so they can be told
    /// apart.
    /// </summary>
    static void TestCylinders(OpenGL.Renderer renderer)
    {
        var geoX = SurfaceMesh3.CreateEllipticalCylinder(Vector3.Origin, new Vector3(0, 0.5, 0), new Vector3(0, 0, 0.25), 2, 2);
        var geoY = SurfaceMesh3.CreateEllipticalCylinder(Vector3.Origin, new Vector3(0, 0, 0.5), new Vector3(0.25, 0, 0), 2, 2);
        var geoZ = SurfaceMesh3.CreateEllipticalCylinder(Vector3.Origin, new Vector3(0.5, 0, 0), new Vector3(0, 0.25, 0), 2, 2);

        renderer.AddSurfaces(geoX, "CylinderX", new SurfaceStyle(new Color4(0.5, 0, 0, 1), new Color4(0, 0, 0, 1)));
        renderer.AddSurfaces(geoY, "CylinderY", new SurfaceStyle(new Color4(0, 0.5, 0, 1), new Color4(0, 0, 0, 1)));
        renderer.AddSurfaces(geoZ, "CylinderZ", new SurfaceStyle(new Color4(0, 0, 0.5, 1), new Color4(0, 0, 0, 1)));
    }

    static void TestRegionB(OpenGL.Renderer renderer)
    {
        // Registers RegionB, yet every surface of the test region is then given the Texture
        // material.
        renderer.AddSurfaceMaterial("RegionB", new SurfaceStyle(Color.Wheat.ToColor4(), new LineStyle(Color.Red.ToColor4(), Color.Blue.ToColor4(), 4, LinePattern.Dash, 32)));

        var m = (Region3.TestRegion()).Surfaces.Select(x => x.WithMaterialId("Texture"));

        renderer.AddSurfaces(m);
    }

    static void TestSelfIntersectingRegion(OpenGL.Renderer renderer)
    {
        // CleanSelfintersecting runs on the test region before it is added, so the renderer
        // receives the cleaned result.
        var reg = Region3.TestSelfIntersectionWithSelfIntersectionHole().CleanSelfintersecting();

        renderer.AddSurfaces(reg);
    }

    /// <summary>
    /// Adds two text cells and then their styles. Both styles use the same font family and a
    /// half-transparent dark blue, and they differ in size and in TextMode.
    /// </summary>
    static void TestText(OpenGL.Renderer renderer)
    {
        var verticalAnchor = AlignVertical.Top;
        var horizontalAnchor = AlignHorizontal.Right;

        var modelTranslation = new Vector2(0, 0);

        var textStyleNameA = "TestTextA";
        var cellSizeA = new Vector2(6, 4);
        // The translation is half of (-6, -4, 0), which is (-3, -2, 0), with all three rotation
        // arguments 0.
        var cellTransformA = Transform3.CreateTranslationOrientation(new Vector3(-cellSizeA.X, -cellSizeA.Y, 0) / 2.0, 0, 0, 0);
        var textCellA = new TextCell("12345.67890", textStyleNameA, cellTransformA, cellSizeA, modelTranslation, verticalAnchor, horizontalAnchor);

        var textStyleNameB = "TestTextB";
        var cellSizeB = new Vector2(4, 1);
        // Here the vector is (-4, 2, -1), halved to (-2, 1, -0.5), and the last rotation argument
        // is 90 where cell A uses 0.
        var cellTransformB = Transform3.CreateTranslationOrientation(new Vector3(-cellSizeB.X, 2, -cellSizeB.Y) / 2.0, 0, 0, 90);
        var textCellB = new TextCell("abcd", textStyleNameB, cellTransformB, cellSizeB, modelTranslation, verticalAnchor, horizontalAnchor);

        renderer.AddText(textCellA);
        renderer.AddText(textCellB);

        renderer.AddTextStyle(textStyleNameA, new TextStyle(new FontSettings("Courier New", 1), new Color4(0, 0, 0.5, 0.5), TextMode.OpaqueBackground));
        renderer.AddTextStyle(textStyleNameB, new TextStyle(new FontSettings("Courier New", 0.5), new Color4(0, 0, 0.5, 0.5), TextMode.Outline));
    }

    /// <summary>
    /// Builds glyphs at font size 128 and lays each glyph's geometry and bounding box side by side
    /// along x.
    /// </summary>
    static void TestManualText(OpenGL.Renderer renderer)
    {
        var glyphSurfaceStyleName = "TestManualText";
        renderer.AddSurfaceMaterial(glyphSurfaceStyleName, new SurfaceStyle(new Color4(0.25, 0.25, 0.25, 1)));
        var glyphBoundingBoxStyleName = "TestManualTextBox";
        renderer.AddSurfaceMaterial(glyphBoundingBoxStyleName, style: new SurfaceStyle(new LineStyle(new Color4(1, 0, 0, 0))));

        var fontString = "Courier New";
        var fontSize = 128;

        string? filepath = null;
        var fi = new FontInfo(new FontSettings(fontString, fontSize), new FontTextureOptions(filepath, contourInputWidth: 1024, boundsTexturePinMargin: 64));
        var text = fi.Textures;

        var e = new Vector3();
        // e is the running pen position. Each glyph and its box are translated by e, then e moves
        // right by that glyph's AdvanceWidth. Glyph n therefore sits at the sum of the advance
        // widths before it.
        foreach (var x in fi.Glyphs)
        {
            renderer.AddSurfaces(x.Value.Geometry.Transform(Transform3.CreateTranslation(e)), glyphSurfaceStyleName);
            renderer.AddSurfaces(x.Value.BoundingBox.Geometry().Transform(Transform3.CreateTranslation(e)), glyphBoundingBoxStyleName);
            e += new Vector3(x.Value.AdvanceWidth, 0, 0);
        }

        // Registers an orange line style of width 0 under the same name as the glyph material.
        renderer.AddLineStyle(glyphSurfaceStyleName, new LineStyle(Color.Orange.ToColor4(), Color.Orange.ToColor4(0), 0, LinePattern.Solid, 32));
    }

    static void TestCalcPoints(OpenGL.Renderer renderer)
    {
        var styleAName = "CalcPointsDisplayStyle";
        // Only the text style is given; the remaining seven arguments are left at their defaults.
        var styleA = new Valrefen.Core.CalcPoints.CalcPointsDisplayStyle(new TextStyle(new FontSettings("Courier New", 1), Color.DarkBlue.ToColor4()), default, default, default, default, default, default, default);
        renderer.AddCalcPointsStyle(styleAName, styleA);

        // The three arrays are matched by index and each holds one entry: a point at (0, 0, -0.5)
        // with direction +Z and value 1.23456789.
        var pointsRaw = new[] { new Vector3(0, 0, -0.5) };
        var pointDirectionsRaw = new[] { new List<Vector3>() { Vector3.UnitZ } };
        var pointValuesRaw = new[] { 1.23456789 };
        renderer.AddCalcPoints(pointsRaw, pointDirectionsRaw, pointValuesRaw, styleAName);
    }
}
