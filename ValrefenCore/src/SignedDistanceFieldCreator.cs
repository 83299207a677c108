/*
 * Builds signed distance field images, in which each pixel stores its distance to the edge between
 * inside and outside, clamped by Spread and mapped to a grey level with the edge at 0.5. The entry
 * points are independent and compute the field in different ways: neighbourhood scans over a mask
 * image (CreateA, CreateB, Create2D), two-sweep propagation of nearest-feature offsets (Create8),
 * exact distances to a line or region (CreateFromLine, CreateFromRegion_Basic) and region growing
 * from nodes (CreateFromRegion). In a mask, a pixel is inside when its alpha is above 127. Most
 * entry points replace the shared Profiler field, so concurrent calls on one instance overwrite
 * each other's profiler.
 */
using SixLabors.ImageSharp;
using SixLabors.ImageSharp.PixelFormats;

namespace Valrefen.Core;

/// <summary>
/// Implementation of "dead reckoning" algorithm.
/// </summary>
public class SignedDistanceFieldCreator
{
    /// <summary>
    /// Offset from a grid cell to the nearest feature cell, used only by Create8; the large
    /// (10000,10000) offset serves as "nothing found yet".
    /// </summary>
    private struct Point
    {
        public int X;
        public int Y;

        public Point(int x, int y)
        {
            X = x;
            Y = y;
        }

        /// <summary>
        /// Squared length, so candidates are compared without square roots; even (10001,10001)
        /// gives about 2e8, which fits in an int.
        /// </summary>
        public int SquareDistance() => X * X + Y * Y;
    }

    /// <summary>
    /// Each entry point reassigns this at its start; CreateFromRegion_Basic points it at the shared
    /// ValrefenProfiler.Profiler instead of creating a new one.
    /// </summary>
    private ValrefenProfiler Profiler;

    /// <summary>
    /// Distance in pixels over which the field is graded; anything farther saturates to 0 or 1 in
    /// the colour mapping.
    /// </summary>
    public int Spread { get; } = 3;
    /// <summary>
    /// Output is this many times smaller on each axis, and each output pixel samples the source
    /// pixel at the centre of its DownScale block.
    /// </summary>
    public int DownScale { get; } = 1;

    public SignedDistanceFieldCreator()
    {
    }

    public SignedDistanceFieldCreator(int spread)
    {
        Spread = spread;
    }

    public SignedDistanceFieldCreator(int spread, int downScale)
    {
        // Only checked in debug builds; a DownScale of 0 would make the output-size divisions
        // throw.
        System.Diagnostics.Debug.Assert(downScale > 0);

        Spread = spread;
        DownScale = downScale;
    }

    /// <summary>
    /// Scatter approach at full resolution: each inside pixel visits every outside pixel in its
    /// (2*Spread+1) square, lowers its own value to the nearest outside distance and pulls that
    /// outside pixel's value toward zero. Inside pixels with no outside pixel in range keep
    /// +maxDistance, and outside pixels with no inside pixel in range keep -maxDistance.
    /// </summary>
    public Image<Rgba32> CreateA(Image<Rgba32> image)
    {
        Profiler = new ValrefenProfiler("Signed Distance Field");
        Profiler.Toggle("Total");

        Profiler.Toggle("Initialization");
        int width = image.Width;
        int height = image.Height;
        double[,] grid = new double[width, height];

        // Diagonal of the Spread square. With Spread 3 this is sqrt(18) ≈ 4.24, and 4.24 / 3 * 0.5
        // + 0.5 ≈ 1.21 clamps to 1, so unreached pixels saturate.
        double maxDistance = Math.Sqrt(CalcuateSquareDistance(0, 0, Spread, Spread));

        for (int x = 0; x < width; ++x)
        {
            for (int y = 0; y < height; ++y)
            {
                grid[x, y] = -maxDistance;
            }
        }
        Profiler.Toggle("Initialization");

        Profiler.Toggle("Processing");
        for (int x = 0; x < width; ++x)
        {
            for (int y = 0; y < height; ++y)
            {
                // An inside pixel's value is written only here and just below, because outside
                // neighbours only write to outside pixels; that is why this reset cannot erase
                // earlier results.
                if (IsInside(image[x, y]))
                {
                    grid[x, y] = maxDistance;

                    for (int dx = -Spread; dx <= Spread; ++dx)
                    {
                        int destX = x + dx;
                        if (destX < 0 || destX >= width) continue;

                        for (int dy = -Spread; dy <= Spread; ++dy)
                        {
                            int destY = y + dy;
                            if (destY < 0 || destY >= height) continue;
                            if (dx == 0 && dy == 0) continue;
                            if (IsInside(image[destX, destY])) continue;
                            double distance = Math.Sqrt(CalcuateSquareDistance(0, 0, dx, dy));
                            grid[x, y] = Math.Min(grid[x, y], distance);
                            // Outside values are negative, so Max keeps the one closest to zero;
                            // an outside pixel one step from one inside pixel and (2,2) from
                            // another ends at -1.
                            grid[destX, destY] = Math.Max(grid[destX, destY], -distance);
                        }
                    }
                }
            }
        }
        Profiler.Toggle("Processing");

        Profiler.Toggle("Finalization");
        Image<Rgba32> img = new Image<Rgba32>(image.Width, image.Height);
        for (int x = 0; x < width; ++x)
        {
            for (int y = 0; y < height; ++y)
            {
                img[x, y] = CalculateColor(grid[x, y]);
            }
        }
        Profiler.Toggle("Finalization");
        Profiler.Toggle("Total");
        Profiler.ShowReport();
        return img;
    }

    /// <summary>
    /// Gather approach: for each output pixel, samples the centre source pixel of its block and
    /// asks CalculateSignedDistance for the nearest source pixel of the opposite kind. With
    /// DownScale 4, output column 2 samples source column 2 * 4 + 4 / 2 = 10.
    /// </summary>
    public Image<Rgba32> CreateB(Image<Rgba32> image)
    {
        Profiler = new ValrefenProfiler("Signed Distance Field");
        Profiler.Toggle("Total");

        Profiler.Toggle("Initialization");
        // Integer division drops a partial block, so a 10-pixel-wide source with DownScale 4 gives
        // 2 output columns.
        var img = new Image<Rgba32>(image.Width / DownScale, image.Height / DownScale);
        Profiler.Toggle("Initialization");

        Profiler.Toggle("Processing");
        for (int x = 0; x < img.Width; ++x)
            for (int y = 0; y < img.Height; ++y)
            {
                int pixelX = x * DownScale + DownScale / 2;
                int pixelY = y * DownScale + DownScale / 2;

                double distance = CalculateSignedDistance(image, pixelX, pixelY);
                var color = CalculateColor(distance);
                img[x, y] = color;
            }
        Profiler.Toggle("Processing");
    

        Profiler.Toggle("Finalization");
        Profiler.Toggle("Finalization");

        Profiler.Toggle("Total");
        Profiler.ShowReport();
        return img;
    }

    /// <summary>
    /// Same scatter as CreateA, but each pixel also records the offset to the pixel that set its
    /// value, and the output encodes that offset as red (x) and green (y) instead of the distance.
    /// </summary>
    public Image<Rgba32> Create2D(Image<Rgba32> image)
    {
        Profiler = new ValrefenProfiler("Signed Distance Field");
        Profiler.Toggle("Total");

        Profiler.Toggle("Initialization");
        int width = image.Width;
        int height = image.Height;
        var grid = new double[width, height];
        var xOffset = new double[width, height];
        // Outside pixels start with offset (-Spread,-Spread), and inside pixels are reset to
        // (Spread,Spread) when visited; a pixel with no opposite pixel in range keeps its default.
        var yOffset = new double[width, height];

        double maxDistance = Math.Sqrt(CalcuateSquareDistance(0, 0, Spread, Spread));
        for (int x = 0; x < width; ++x)
            for (int y = 0; y < height; ++y)
            {
                grid[x, y] = -maxDistance;
                xOffset[x, y] = -Spread;
                yOffset[x, y] = -Spread;
            }
        Profiler.Toggle("Initialization");

        Profiler.Toggle("Processing");
        for (int x = 0; x < width; ++x)
            for (int y = 0; y < height; ++y)
            {
                if (IsInside(image[x, y]))
                {
                    grid[x, y] = maxDistance;
                    xOffset[x, y] = Spread;
                    yOffset[x, y] = Spread;

                    for (int dx = -Spread; dx <= Spread; ++dx)
                    {
                        var destX = x + dx;
                        if (destX < 0 || destX >= width) continue;
                        for (int dy = -Spread; dy <= Spread; ++dy)
                        {
                            var destY = y + dy;
                            if (destY < 0 || destY >= height) continue;
                            if (dx == 0 && dy == 0) continue;
                            if (IsInside(image[destX, destY])) continue;
                            var distance = Math.Sqrt(CalcuateSquareDistance(0, 0, dx, dy));
                            // Each pixel keeps the offset of the nearest pixel of the other kind.
                            if (distance <= grid[x, y])
                            {
                                grid[x, y] = distance;
                                xOffset[x, y] = dx;
                                yOffset[x, y] = dy;
                            }
                            // Because the comparisons use <= and >=, a later candidate at an equal
                            // distance overwrites the stored offset, so ties go to the last pixel
                            // scanned; the offset is negated because it points from the outside
                            // pixel back to the inside one.
                            if (-distance >= grid[destX, destY])
                            {
                                grid[destX, destY] = -distance;
                                xOffset[destX, destY] = -dx;
                                yOffset[destX, destY] = -dy;
                            }
                        }
                    }
                }
            }
        Profiler.Toggle("Processing");

        Profiler.Toggle("Finalization");
        // The clone only supplies an image of the same size; every pixel is overwritten below.
        var img = image.Clone();
        for (int x = 0; x < width; ++x)
        {
            for (int y = 0; y < height; ++y)
            {
                img[x, y] = CalculateColor2D(xOffset[x, y], yOffset[x, y]);
            }
        }
        Profiler.Toggle("Finalization");

        Profiler.Toggle("Total");
        Profiler.ShowReport();
        return img;
    }

    /// <summary>
    /// Computes the field exactly from a line segment rather than from a mask, giving each sampled
    /// pixel Spread minus its distance to the segment. The line is therefore brightest and the
    /// value falls to 0.5 at distance Spread: with Spread 3, d = 0 gives 1.0, d = 3 gives 0.5 and d
    /// ≥ 6 gives 0.
    /// </summary>
    public Image<Rgba32> CreateFromLine(int width, int height, LineSegment3 line)
    {
        Profiler = new ValrefenProfiler("Signed Distance Field");
        Profiler.Toggle("Total");

        Profiler.Toggle("Initialization");
        var img = new Image<Rgba32>(width / DownScale, height / DownScale);
        Profiler.Toggle("Initialization");

        Profiler.Toggle("Processing");
        var pixels = new Rgba32[img.Width, img.Height];

        for (int x = 0; x < img.Width; ++x)
            for (int y = 0; y < img.Height; ++y)
            {
                int pixelX = x * DownScale + DownScale / 2;
                int pixelY = y * DownScale + DownScale / 2;
                // Adding 0.5 measures from the pixel's centre rather than from its corner.
                var point = new Vector3(pixelX + 0.5, pixelY + 0.5, 0);
                double geometricalDistance = line.PointLineDistanceSegment(point).Length;
                double signedDistance = Spread - geometricalDistance;
                var color = CalculateColorFromGeomtricalDistance(signedDistance);
                pixels[x, y] = color;
                img[x, y] = color;
            }
        Profiler.Toggle("Processing");
    

        Profiler.Toggle("Finalization");

        Profiler.Toggle("Finalization");

        Profiler.Toggle("Total");
        Profiler.ShowReport();
        return img;
    }

    /// <summary>
    /// Fits the region into the image inset by a border of 2*Spread, keeping its aspect ratio. Each
    /// sampled pixel inside that box is then signed by whether the region contains it, and its
    /// distance is the minimum over nearby segments of all rings. It reports into the shared
    /// profiler and does not show a report.
    /// </summary>
    public Image<Rgba32> CreateFromRegion_Basic(int width, int height, Region3 region)
    {
        Profiler = ValrefenProfiler.Profiler;

        Profiler.Toggle("SDF ~~ Total");

        Profiler.Toggle("SDF ~~ Initialization");
        var img = new Image<Rgba32>(width / DownScale, height / DownScale);
        Profiler.Toggle("SDF ~~ Initialization");

        Profiler.Toggle("SDF ~~ Processing");
        int border = Spread * 2;
        var spreadBox = new AxisAlignedBoundingBox3(new Vector3(border, border, 0), new Vector3(width - border, height - border, 0));
        double spreadRatio = spreadBox.Extents.X / spreadBox.Extents.Y;
        // The axis that constrains the fit sets the scale. For a 100x100 image with Spread 3, the
        // box runs from 6 to 94 (88 wide); a 200x50 region has ratio 4 ≥ 1, so the scale is 88 /
        // 200 = 0.44.
        double scale = region.BoundingBox.Extents.X / region.BoundingBox.Extents.Y >= spreadRatio ? spreadBox.Extents.X / region.BoundingBox.Extents.X : spreadBox.Extents.Y / region.BoundingBox.Extents.Y;
        Transform3 trans = Transform3.CreateScaling(scale).Translate(spreadBox.Minimum);
        Region3 scaledRegion = region.Transform(trans);
        var rings = scaledRegion.ToLineStrings(); // Achtung: this creates a large number of line strings that is not easy to evaluate
        var pixels = new Rgba32[img.Width, img.Height];

        for (int x = 0; x < img.Width; ++x)
            for (int y = 0; y < img.Height; ++y)
            {
                Profiler.Increment("Pixel Count");
                int pixelX = x * DownScale + DownScale / 2;
                int pixelY = y * DownScale + DownScale / 2;
                var point = new Vector3(pixelX + 0.5, pixelY + 0.5, 0);
                // Starting at MaxValue means a point with no segment within reach ends up clamped
                // to exactly Spread below.
                double distance = double.MaxValue;
                Profiler.Toggle("SDF ~~ Spread Box Contains");
                var inSpreadBox = spreadBox.ContainsInclusiveExact(point);
                Profiler.Toggle("SDF ~~ Spread Box Contains");
                int sign;
                if (inSpreadBox)
                {
                    Profiler.Toggle("SDF ~~ Point In Region");
                    sign = scaledRegion.Contains2D(point, true, true) ? 1 : -1;
                    Profiler.Toggle("SDF ~~ Point In Region");
                    foreach (LineString3 ring in rings)
                    {
                        Profiler.Toggle("SDF ~~ LineString Box Contains");
                        // This tests the whole scaled region's bounding box widened by Spread, so
                        // it gives the same answer for every ring of one point.
                        var inRingSpreadBox = scaledRegion.BoundingBox.ContainsInclusiveExact(point, Spread);
                        Profiler.Toggle("SDF ~~ LineString Box Contains");
                        if (inRingSpreadBox)
                        {
                            foreach (var segment in ring.Segments)
                            {
                                Profiler.Toggle("SDF ~~ Line Segment Box Contains");
                                // A segment whose box, widened by Spread, excludes the point is
                                // farther away than Spread, so its distance would be clamped
                                // anyway and is skipped.
                                var inSegmentSpreadBox = segment.BoundingBox.ContainsInclusiveExact(point, Spread);
                                Profiler.Toggle("SDF ~~ Line Segment Box Contains");
                                if (inSegmentSpreadBox)
                                {
                                    Profiler.Toggle("SDF ~~ Point Line Distance");
                                    distance = Math.Min(distance, segment.PointLineDistanceSegment(point).Length);
                                    Profiler.Toggle("SDF ~~ Point Line Distance");
                                }
                            }
                        }
                    }
                }
                else
                {
                    // Points outside the inset box become -Spread, which maps to value 0.
                    sign = -1; // Outside
                }
                // Clamps before signing. With Spread 3, an inside point 1.5 from the edge gives
                // 1.5 and a grey of 0.75; an outside point 5 away gives -3 and 0.
                distance = sign * Math.Min(Spread, distance);
                var color = CalculateColorFromGeomtricalDistance(distance);
                pixels[x, y] = color;
                img[x, y] = color;
            }
        Profiler.Toggle("SDF ~~ Processing");
    
        Profiler.Toggle("SDF ~~ Finalization");
        Profiler.Toggle("SDF ~~ Finalization");

        Profiler.Toggle("SDF ~~ Total");
        return img;
    }

    /// <summary>
    /// Region growing: every region node seeds the evaluation of the unvisited pixels within Spread
    /// of it, and each pass then grows around every pixel found inside until a pass evaluates
    /// nothing new. A pixel that is never evaluated keeps sign 0 and is drawn as -Spread. This
    /// method ignores DownScale and does no profiling.
    /// </summary>
    public Image<Rgba32> CreateFromRegion(int width, int height, Region3 region)
    {
        var img = new Image<Rgba32>(width, height);
        int[,] pixelSign = new int[width, height];
        double[,] pixelDistance = new double[width, height];

        for (int x = 0; x < width; ++x)
            for (int y = 0; y < height; ++y)
                pixelDistance[x, y] = double.MaxValue;

        // Convert.ToInt32 rounds half to even, so a node at x 10.5 seeds pixel 10; a node off the
        // image still seeds any neighbours that lie in range.
        int changeCount = region.Nodes().Sum(n => ProcessSeedPixel(Convert.ToInt32(n.X), Convert.ToInt32(n.Y), width, height, pixelSign, pixelDistance, region));
        // Ends because each evaluation gives a pixel a nonzero sign and a pixel is never evaluated
        // twice, so the supply of new pixels runs out.
        while (changeCount > 0)
        {
            changeCount = 0;
            for (int x = 0; x < width; ++x)
                for (int y = 0; y < height;++y)
                    if (pixelSign[x, y] > 0)
                        changeCount += ProcessSeedPixel(x, y, width, height, pixelSign, pixelDistance, region);
        }

        for (int x = 0; x < width; ++x)
            for (int y = 0; y < height; ++y)
            {
                // With Spread 3, an inside pixel at boundary distance 1 gives 1 and a grey of
                // about 0.67.
                double distance = pixelSign[x, y] == 0 ? -Spread : pixelSign[x, y] * Math.Min(pixelDistance[x, y], Spread);
                var color = CalculateColorFromGeomtricalDistance(distance);
                img[x, y] = color;
            }

        return img;
    }

    /// <summary>
    /// Returns how many pixels were evaluated for the first time around this seed, which is the
    /// count that keeps CreateFromRegion's loop running.
    /// </summary>
    private int ProcessSeedPixel(int pixelX, int pixelY, int width, int height, int[,] pixelSign, double[,] pixelDistance, Region3 region)
    {
        int changeCount = 0;
        for (int dx = -Spread; dx <= Spread; ++dx) // This may process the same pixel multiple times.  Should process only those pixels that have the distance being set and not skew the whole area.
        {
            int x = pixelX + dx;
            if (x >= 0 && x < width - 1)
            {
                for (int dy = -Spread; dy <= Spread; ++dy)
                {
                    int y = pixelY + dy;
                    if (y >= 0 && y < height - 1)
                    {
                        if (pixelSign[x, y] == 0)
                        {
                            ProcessPixel(x, y, pixelSign, pixelDistance, region);
                            ++changeCount;
                        }
                    }
                }
            }
        }
        return changeCount;
    }

    /// <summary>
    /// A zero distance to the area means the point is in the region, giving sign 1. The stored
    /// distance is to the boundary, which is not negative on either side, so the sign comes only
    /// from pixelSign.
    /// </summary>
    private static void ProcessPixel(int x, int y, int[,] pixelSign, double[,] pixelDistance, Region3 region)
    {
        var point = new Vector3(x + 0.5, y + 0.5, 0);
        pixelSign[x, y] = (region.DistanceToArea2D(point) == 0) ? 1 : -1;
        pixelDistance[x, y] = region.DistanceToBoundary2D(point);
    }

    /// <summary>
    /// Computes the 8 Signed Distance Field from a black/white image.
    /// </summary>
    public Image<Rgba32> Create8(Image<Rgba32> image)
    {
        Profiler = new ValrefenProfiler("Signed Distance Field");
        Profiler.Toggle("Total");

        Profiler.Toggle("Initialization");
        var img = new Image<Rgba32>(image.Width / DownScale, image.Height / DownScale);
        Profiler.Toggle("Initialization");

        Profiler.Toggle("Processing");
        // gridInside holds each cell's offset to the nearest inside cell and gridOutside the
        // offset to the nearest outside cell. A cell of that kind starts at (0,0) and every other
        // cell starts at the far (10000,10000).
        var gridInside = new Point[img.Width, img.Height];
        var gridOutside = new Point[img.Width, img.Height];

        for (int x = 0; x < img.Width; ++x)
            for (int y = 0; y < img.Height; ++y)
            {
                // Samples the centre source pixel of each DownScale block.
                if (IsInside(image[x * DownScale + DownScale / 2, y * DownScale + DownScale / 2]))
                {
                    gridInside[x, y] = new Point(0, 0);
                    gridOutside[x, y] = new Point(10000, 10000);
                }
                else
                {
                    gridInside[x, y] = new Point(10000, 10000);
                    gridOutside[x, y] = new Point(0, 0);
                }
            }

        // The two grids are propagated independently, each from its own seeds.
        Propogate(gridInside);
        Propogate(gridOutside);

        for (int x = 0; x < img.Width; ++x)
            for (int y = 0; y < img.Height; ++y)
            {
                // Distances are in output pixels. An inside cell has gridInside (0,0), so it gets
                // its positive distance to the nearest outside cell: with the nearest outside cell
                // at (2,0), 2 - 0 = 2, and with Spread 3 the grey is 0.83.
                double signedDistance = Math.Sqrt(gridOutside[x, y].SquareDistance()) - Math.Sqrt(gridInside[x, y].SquareDistance());
                img[x, y] = CalculateColor(signedDistance);
            }
        Profiler.Toggle("Processing");
    

        Profiler.Toggle("Finalization");
        Profiler.Toggle("Finalization");

        Profiler.Toggle("Total");
        Profiler.ShowReport();
        return img;
    }

    /// <summary>
    /// The forward sweep goes through the rows top to bottom. In each row it takes candidates from
    /// the left neighbour and the three cells above, left to right, then makes a right-to-left pass
    /// from the right neighbour. The backward sweep mirrors this bottom to top. Updates are in
    /// place, so a value improved earlier in a sweep feeds later cells at once.
    /// </summary>
    private static void Propogate(Point[,] grid)
    {
        Point point;

        // Relax from the top left
        for (int y = 0; y < grid.GetLength(1); ++y) // rows
        {
            for (int x = 0; x < grid.GetLength(0); ++x) // columns
            {
                point = grid[x, y];

                Compare(grid, ref point, x, y, -1, 0);
                Compare(grid, ref point, x, y, 0, -1);
                Compare(grid, ref point, x, y, -1, -1);
                Compare(grid, ref point, x, y, 1, -1);

                grid[x, y] = point;
            }

            // Propagate right edge
            for (int x = grid.GetLength(0) - 1; x >= 0; --x)
            {
                point = grid[x, y];

                Compare(grid, ref point, x, y, 1, 0);

                grid[x, y] = point;
            }
        }

        // Next, the bottom right. In contrast to above, we set the right neighbor 
        // if the left neighbor gets updated, otherwise the error that will be accumulated 
        // may not be perfectly diagonal.
        for (int y = grid.GetLength(1) - 1; y >= 0; --y) // rows
        {
            for (int x = grid.GetLength(0) - 1; x >= 0; --x) // columns
            {
                point = grid[x, y];

                Compare(grid, ref point, x, y, 1, 0);
                Compare(grid, ref point, x, y, 0, 1);
                Compare(grid, ref point, x, y, -1, 1);
                Compare(grid, ref point, x, y, 1, 1);

                grid[x, y] = point;
            }

            // Propagate left edge
            for (int x = 0; x < grid.GetLength(0); ++x)
            {
                point = grid[x, y];

                Compare(grid, ref point, x, y, -1, 0);

                grid[x, y] = point;
            }
        }
    }

    /// <summary>
    /// A candidate is the neighbour's offset plus the step to that neighbour, and it is kept only
    /// if strictly shorter. A left neighbour holding (0,0) gives (-1,0) with squared length 1. A
    /// neighbour beyond the edge counts as (10000,10000), which never wins against a real seed.
    /// </summary>
    private static void Compare(Point[,] grid, ref Point point, int x, int y, int dx, int dy)
    {
        Point other;
        if (x + dx >= 0 && y + dy >= 0 && x + dx < grid.GetLength(0) && y + dy < grid.GetLength(1))
        {
            other = grid[x + dx, y + dy];
        }
        else
        {
            other = new Point(10000, 10000);
        }

        other.X += dx;
        other.Y += dy;

        if (other.SquareDistance() < point.SquareDistance())
        {
            point = other;
        }
    }

    /// <summary>
    /// Gather scan used by CreateB. It searches the window of radius Spread, clipped to the image,
    /// for the nearest pixel whose inside state differs from the centre pixel, comparing squared
    /// distances and taking one square root at the end. If there is no such pixel, the result is
    /// the diagonal, sqrt(18) ≈ 4.24 for Spread 3, which saturates.
    /// </summary>
    private double CalculateSignedDistance(Image<Rgba32> image, int pixelX, int pixelY)
    {
        bool isPointInside = IsInside(image, pixelX, pixelY);
        double shortestDistance = CalcuateSquareDistance(0, 0, Spread, Spread);

        int startX = Math.Max(pixelX - Spread, 0);
        int startY = Math.Max(pixelY - Spread, 0);
        int endX = Math.Min(pixelX + Spread, image.Width - 1);
        int endY = Math.Min(pixelY + Spread, image.Height - 1);

        for (int x = startX; x <= endX; ++x)
            for (int y = startY; y <= endY; ++y)
                if (isPointInside != IsInside(image, x, y))
                {
                    double distance = CalcuateSquareDistance(pixelX, pixelY, x, y);
                    if (distance < shortestDistance)
                        shortestDistance = distance;
                }

        double measuredDistance = Math.Sqrt(shortestDistance);
        return isPointInside ? measuredDistance : -measuredDistance;
    }

    private Rgba32 CalculateColorFromGeomtricalDistance(double signedDistance)
    {
        // Maps -Spread..Spread linearly onto 0..1 with the edge at 0.5, clamped by Bound; the same
        // grey is written to all four channels, alpha included.
        float value = (float)(((signedDistance / Spread) * 0.5 + 0.5).Bound(0, 1));
        return new Rgba32(value, value, value, value);
    }

    private Rgba32 CalculateColor(double signedDistance)
    {
        // Division binds before multiplication here, so this is the same mapping as
        // CalculateColorFromGeomtricalDistance.
        float value = (float)((signedDistance / Spread * 0.5 + 0.5).Bound(0, 1));
        return new Rgba32(value, value, value, value);
    }

    private Rgba32 CalculateColor2(double signedDistance)
    {
        // Any non-negative distance becomes opaque white, and only negative distances are graded.
        if (signedDistance >= 0)
            return new Rgba32(255, 255, 255, 255);
        float value = (float)((signedDistance / Spread * 0.5 + 0.5).Bound(0, 1));
        return new Rgba32(value, value, value, value);
    }

    /// <summary>
    /// Encodes an offset rather than a distance: dx goes to red and dy to green, each mapped from
    /// -Spread..Spread onto 0..1, with blue 0 and full alpha. With Spread 3, the offset (3,-3)
    /// gives red 1 and green 0.
    /// </summary>
    private Rgba32 CalculateColor2D(double dx, double dy)
    {
        double red = ((dx / Spread) * 0.5 + 0.5).Bound(0, 1);
        double green = (dy / Spread) * 0.5 + 0.5;
        green = green.Bound(0, 1);
        return new Rgba32((float)red, (float)green, 0, 1);
    }

    /// <summary>
    /// Works on integer coordinates and returns the squared distance; callers take the square root
    /// only when they need the length.
    /// </summary>
    private static double CalcuateSquareDistance(int x1, int y1, int x2, int y2)
    {
        int dx = x2 - x1;
        int dy = y2 - y1;
        return dx * dx + dy * dy;
    }

    private bool IsInside(Image<Rgba32> image, int x, int y) => IsInside(image[x, y]);

    /// <summary>
    /// Only alpha decides: 128 to 255 is inside and 0 to 127 is outside, whatever the colour
    /// channels hold.
    /// </summary>
    private static bool IsInside(Rgba32 color) => color.A > 16 * 8 - 1;
}
