using System.Drawing;
using Valrefen.Core;
using Valrefen.Core.Photometry;
using Valrefen.Graphics.Photometry;
using Xunit;

namespace ValrefenGraphics.Tests;

public class PolarPlotTests
{
    // 1000 cd times the cosine of the angle from nadir below the luminaire, nothing above:
    // type C, axially symmetric.
    private const string CosineDistribution = """
        IESNA:LM-63-2002
        TILT=NONE
        1 -1 1 13 1 1 2 0 0 0
        1 1 100
        0 15 30 45 60 75 90 105 120 135 150 165 180
        0
        1000 965.93 866.03 707.11 500 258.82 0 0 0 0 0 0 0
        """;

    [Fact]
    public void CosineDistributionPlotsAsACircleThroughTheCentreAndNadir()
    {
        PhotometricData photometry = PhotometricFile.Parse("cosine.ies", CosineDistribution).Data;
        var plot = new PolarPlotSettings(1000, [0], [], [new Color4(0, 0, 1, 1)], []);

        using Bitmap image = new PolarPlotBuilder(photometry, plot, new PolarPlotImageSettings(400)).CreateImage();

        // The plot circle has its centre at (200, 200) and a radius of 196 pixels; nadir is down.
        bool CurveNear(double x, double y) =>
            Enumerable.Range(-2, 5).Any(dx => Enumerable.Range(-2, 5).Any(dy =>
            {
                Color c = image.GetPixel((int)Math.Round(x) + dx, (int)Math.Round(y) + dy);
                return c.B - Math.Max(c.R, c.G) > 60;
            }));
        Assert.True(CurveNear(200, 395), "1000 cd at nadir reaches the outer ring");
        Assert.True(CurveNear(200 + 98 * Math.Sin(Math.PI / 3), 200 + 98 * Math.Cos(Math.PI / 3)), "500 cd at 60 degrees lies half way out");
        Assert.False(CurveNear(395, 200), "nothing at 90 degrees");
        Assert.False(CurveNear(200, 5), "nothing above the luminaire");
    }
}
