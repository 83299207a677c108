/*
 * Draws small scenes off screen into 200 × 100 bitmaps and checks pixel colours where surfaces,
 * dashed lines, calculation points, bounding boxes and colour-map legends should appear. One
 * further check on observer markers goes through the renderer's node list. Each pixel test builds
 * a Renderer, wraps it in a ViewRenderer from CreateView, renders and reads pixels back. Expected
 * positions assume the origin at (100, 50) and about 12 pixels per unit, so x = −2 and 2 land at
 * columns 76 and 124.
 */
using System.Drawing;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Graphics.OpenGL;
using Xunit;

namespace ValrefenGraphics.Tests;

/// <summary>
/// Drawing through a hidden canvas under Xvfb with Mesa, on the default (shader) path.
/// </summary>
public class RenderingTests
{
    /// <summary>
    /// Looks from 10 units up the Z axis down at the origin, with Y up, over a 200 × 100 viewport.
    /// A plain white background with no gradient or axes icon leaves only the scene against white.
    /// </summary>
    private static ViewRenderer CreateView(Renderer renderer)
    {
        var view = new ViewRenderer
        {
            Renderer = renderer,
            Viewport = new Viewport(0, 0, 200, 100),
            Viewpoint = new Viewpoint(new Camera(new Vector3(0, 0, 10), Vector3.Origin, Vector3.UnitY), 2),
        };
        view.DisplaySettings.BackgroundColor = new Color4(1, 1, 1, 1);
        view.DisplaySettings.GradientBackgroundEnabled = false;
        view.DisplaySettings.AxesIconVisible = false;
        return view;
    }

    /// <summary>
    /// The off-screen renderer is disposed after each image; the returned bitmap belongs to the
    /// caller.
    /// </summary>
    private static Bitmap Render(ViewRenderer view)
    {
        using var offScreen = new OffScreenRenderer();
        return offScreen.GenerateImage(view, new Size(200, 100));
    }

    [Fact]
    public void OffScreenImageShowsEachSurfaceAndLineInItsColourAndPatternWhereItIs()
    {
        var renderer = new Renderer("Scene");
        renderer.AddSurfaces(new Surface3(Polygon3.CreateRectangle(2, 2, new Vector3(-2, 0, 0))), "Red", new SurfaceStyle(new Color4(1, 0, 0, 1)));
        renderer.AddSurfaces(new Surface3(Polygon3.CreateRectangle(2, 2, new Vector3(2, 0, 0))), "Blue", new SurfaceStyle(new Color4(0, 0, 1, 1)));
        renderer.AddLines(new LineString3([new Vector3(-3, -2.5, 0), new Vector3(3, -2.5, 0)]), "Dash", new LineStyle(new Color4(0, 1, 0, 1), 3, LinePattern.Dash));

        using Bitmap image = Render(CreateView(renderer));

        Assert.Equal(new Size(200, 100), image.Size);
        // The squares centre on x = −2 and 2, and x = 0 lies in the gap between them.
        Color left = image.GetPixel(76, 50), middle = image.GetPixel(100, 50), right = image.GetPixel(124, 50);
        Assert.True(left.R > 200 && left.G < 60 && left.B < 60, $"left square {left}");
        Assert.True(right.B > 200 && right.R < 60 && right.G < 60, $"right square {right}");
        Assert.True(middle.R > 240 && middle.G > 240 && middle.B > 240, $"background {middle}");
        // The dashed line below them: dashes and gaps along it.
        var along = Enumerable.Range(70, 60).Select(x => Enumerable.Range(70, 20).Select(y => image.GetPixel(x, y)).Any(c => c.G > 200 && c.R < 60)).ToList();
        // More than 15 dash columns and 15 gap columns rule out both a solid line and a missing
        // one; the message draws the pattern as dashes and spaces.
        Assert.True(along.Count(dash => dash) > 15 && along.Count(dash => !dash) > 15, string.Concat(along.Select(dash => dash ? '-' : ' ')));
    }

    [Fact]
    public void BoundingBoxTakesInSurfacesAddedAfterADraw()
    {
        var renderer = new Renderer("Scene");
        renderer.AddSurfaces(new Surface3(Polygon3.CreateRectangle(2, 2, new Vector3(-2, 0, 0))), "Red", new SurfaceStyle(new Color4(1, 0, 0, 1)));
        ViewRenderer view = CreateView(renderer);
        view.DisplaySettings.BoundingBoxVisible = true;
        // The same off-screen renderer serves both images.
        using var offScreen = new OffScreenRenderer();
        // The first image only makes the renderer draw once before the second square is added.
        offScreen.GenerateImage(view, new Size(200, 100)).Dispose();

        renderer.AddSurfaces(new Surface3(Polygon3.CreateRectangle(2, 2, new Vector3(2, 0, 0))), "Blue", new SurfaceStyle(new Color4(0, 0, 1, 1)));
        using Bitmap image = offScreen.GenerateImage(view, new Size(200, 100));

        // The orange outline now runs along the right side of the blue square, at x = 3.
        bool orange = Enumerable.Range(132, 8).Any(x => image.GetPixel(x, 50) is { R: > 200, G: > 80 and < 180, B: < 80 });
        // x = 3 maps to about column 136, inside the 132–139 window; the message lists the pixels
        // found.
        Assert.True(orange, string.Join(" ", Enumerable.Range(132, 8).Select(x => image.GetPixel(x, 50))));
    }

    [Fact]
    public void CalcPointsAddedAfterAClearDrawInTheirRegisteredStyle()
    {
        var renderer = new Renderer("Scene");
        // The style is registered before Clear and the points are added after it, so the style
        // must survive Clear.
        renderer.AddCalcPointsStyle("Red points", new CalcPointsDisplayStyle(new TextStyle(new FontSettings("DejaVu Sans", 8)), new SurfaceStyle(new Color4(1, 0, 0, 1)), valuesVisible: false));
        renderer.Clear();
        renderer.AddCalcPoints([Vector3.Origin], [Vector3.UnitZ], null, "Red points");

        using Bitmap image = Render(CreateView(renderer));

        // The cross at the origin is 2 wide and a quarter thick, so it covers the middle of the image.
        Color middle = image.GetPixel(100, 50);
        // Red at the centre shows the points took the registered style.
        Assert.True(middle.R > 200 && middle.G < 60 && middle.B < 60, $"point {middle}");
    }

    [Fact]
    public void ColourMapLegendRunsFromTheLowColourToTheHighColourUnderItsLabels()
    {
        var map = new ValueColorMap([0, 50, 100], [new Color4(1, 0, 0, 1), new Color4(0, 1, 0, 1), new Color4(0, 0, 1, 1)]);
        Overlay legend = ColorMapLegend.CreateOverlay(["Illuminance (lx)"], new TextStyle(new FontSettings("DejaVu Sans", 1)), map,
            DisplayPrecisionMode.SignificantFigures, 2, true, new Color4(1, 1, 1, 1));
        // No scene renderer, so only the overlay is drawn over the white background.
        ViewRenderer view = CreateView(null);
        view.AddOverlay(legend);

        using Bitmap image = Render(view);

        // Returns the leftmost column holding a pixel that passes the test, or −1 when none does.
        int Column(Func<Color, bool> test) => Enumerable.Range(0, 200).Where(x => Enumerable.Range(0, 100).Any(y => test(image.GetPixel(x, y)))).DefaultIfEmpty(-1).First();
        int red = Column(c => c.R > 200 && c.G < 80 && c.B < 80);
        int green = Column(c => c.G > 200 && c.R < 80 && c.B < 80);
        int blue = Column(c => c.B > 200 && c.R < 80 && c.G < 80);
        // Red at 0, green at 50 and blue at 100 must appear in that order from left to right.
        Assert.True(red >= 0 && red < green && green < blue, $"red {red}, green {green}, blue {blue}");
        // The labels stand above the bar, whose own colours run dark between red and green.
        int top = Enumerable.Range(0, 100).First(y => Enumerable.Range(0, 200).Any(x => image.GetPixel(x, y) is { R: > 200, G: < 80, B: < 80 }));
        // Any dark pixel above that row counts as label text.
        bool labels = Enumerable.Range(0, 200).Any(x => Enumerable.Range(0, top).Any(y => image.GetPixel(x, y).GetBrightness() < 0.3f));
        Assert.True(labels, "no dark label pixels above the bar");
    }

    [Fact]
    public void ColourMapLegendStandsOnItsBackgroundColour()
    {
        var map = new ValueColorMap([0, 100], [new Color4(1, 0, 0, 1), new Color4(0, 0, 1, 1)]);
        Overlay legend = ColorMapLegend.CreateOverlay(["Illuminance (lx)"], new TextStyle(new FontSettings("DejaVu Sans", 1)), map,
            DisplayPrecisionMode.SignificantFigures, 2, true, new Color4(1, 1, 0, 1));
        ViewRenderer view = CreateView(null);
        view.AddOverlay(legend);

        using Bitmap image = Render(view);

        // The legend's yellow background must cover more than 100 pixels.
        int yellow = Enumerable.Range(0, 200).Sum(x => Enumerable.Range(0, 100).Count(y => image.GetPixel(x, y) is { R: > 200, G: > 200, B: < 80 }));
        Assert.True(yellow > 100, $"{yellow} yellow pixels");
    }

    [Fact]
    public void ObserverMarkerStandsAtTheObserverAndPointsItsWay()
    {
        var renderer = new Renderer("Scene");
        var observer = Observer.Static("o1", new Vector3(10, 20, 0), Vector3.UnitY);
        // A series with no points and one observer, so only the observer marker is drawn.
        var series = new Series("s1", "d1", Metric.Illuminance, [], MeterAiming.Variable, [], null, [observer]);
        // Drawing adds the marker's geometry to the renderer, where Nodes lists its vertices.
        new CalcPointsAndContoursRenderer(renderer, new CalcPointsDisplayStyle()).Draw(new SimpleDefinition("Floor", "d1", null, Metric.Illuminance, null, null), series, null);

        // The direction arrow's barbs stand 2*sqrt(2) from the observer along its direction, one either side.
        foreach (var barb in new[] { new Vector3(9, 20 + 2 * Math.Sqrt(2), 0), new Vector3(11, 20 + 2 * Math.Sqrt(2), 0) })
            Assert.Contains(renderer.Nodes(), n => (n - barb).Magnitude() < 1e-6);
    }
}
