/*
 * Builds signed distance field bitmaps, in most of which each pixel's alpha and grey level encode
 * distance to the nearest edge, positive inside, saturating at ±Spread and mapped linearly onto
 * 0..255. Inputs are an image's alpha mask (CreateA, Create2d and CreateB search neighbourhoods by
 * brute force; Create8SSEDT sweeps offset grids), one line segment, or a Region3 measured
 * geometrically (CreateFromRegion_Basic tests every pixel, CreateFromRegion floods out from the
 * region's vertices). Spread and DownScale are fixed at construction, while the Create methods
 * reassign the profiler and pixel editors. Private helpers supply the inside test, distances and
 * colour mapping.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using Valrefen.Core;

namespace Valrefen.Graphics
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class SignedDistanceFieldCreator
    {
        /// <summary>
        /// Reassigned by the profiled Create methods. Toggle calls with the same name come in pairs
        /// that bracket one phase.
        /// </summary>
        private ValrefenProfiler Profiler;

        /// <summary>
        /// Read through IsInside(x, y) by CalculateSignedDistance, so it must be set before that
        /// runs. Only CreateB and Create8SSEDT set it.
        /// </summary>
        private BitmapPixelEditor InputImage;

        private BitmapPixelEditor OutputImage;

        /// <summary>
        /// The distance, in pixels, at which the field saturates: +Spread maps to 255 and -Spread
        /// to 0.
        /// </summary>
        private int _Spread = 3;

        /// <summary>
        /// The number of input pixels per output pixel along each axis. Only CreateB,
        /// CreateFromLine, CreateFromRegion_Basic and Create8SSEDT use it.
        /// </summary>
        private int _DownScale = 1;

        public SignedDistanceFieldCreator()
        {

        }

        public SignedDistanceFieldCreator(int spread)
        {
            this._Spread = spread;
        }

        public SignedDistanceFieldCreator(int spread, int downScale)
        {
            this._Spread = spread;
            this._DownScale = downScale;
        }

        public int Spread
        {
            get { return this._Spread; }
        }

        public int DownScale
        {
            get { return this._DownScale; }
        }

        /// <summary>
        /// Brute-force field from the alpha mask at full resolution. Each inside pixel scans its
        /// (2·Spread+1)² neighbourhood for outside pixels. It writes the offset length to itself as
        /// a positive value, keeping the minimum, and to the outside neighbour as a negative value,
        /// keeping the one nearest zero.
        /// </summary>
        public Bitmap CreateA(Bitmap image)
        {
            this.Profiler = new ValrefenProfiler("Signed Distance Field", false);
            this.Profiler.Toggle("Total");
            this.Profiler.Toggle("Initialization");

            // create image
            int width = image.Width;
            int height = image.Height;

            // determine distances
            double[,] distances = new double[width, height];
            // range is the diagonal of the search square, Spread·√2 (about 4.24 for Spread 3).
            // Pixels with no opposite pixel in reach keep ±range, which saturates the colour
            // anyway.
            double range = Math.Sqrt(this.CalcuateSquareDistance(0, 0, this.Spread, this.Spread));
            for (int x = 0; x <= width - 1; x++)
            {
                for (int y = 0; y <= height - 1; y++)
                {
                    // Every pixel starts as far outside. An outside pixel is only raised from here
                    // by an inside pixel within reach.
                    distances[x, y] = -range;
                }
            }

            this.Profiler.Toggle("Initialization");
            this.Profiler.Toggle("Processing");

            BitmapPixelEditor editor = new BitmapPixelEditor(image);
            editor.Lock();
            for (int x = 0; x <= width - 1; x++)
            {
                for (int y = 0; y <= height - 1; y++)
                {
                    Color c = editor.GetPixel(x, y);
                    bool cInside = this.IsInside(c);

                    if (cInside == true)
                    {
                        distances[x, y] = range;

                        for (int ox = -this.Spread; ox <= this.Spread; ox++)
                        {
                            for (int oy = -this.Spread; oy <= this.Spread; oy++)
                            {
                                if (ox != 0 || oy != 0)
                                {
                                    int tx = x + ox;
                                    int ty = y + oy;
                                    if (tx >= 0 && tx < width && ty >= 0 && ty < height)
                                    {
                                        Color otherColor = editor.GetPixel(tx, ty);
                                        bool otherInside = this.IsInside(otherColor);
                                        if (cInside != otherInside)
                                        {
                                            double d = Math.Sqrt(this.CalcuateSquareDistance(0, 0, ox, oy));
                                            // Distances run between pixel centres, so edge pixels
                                            // get at least 1. An inside pixel with an outside
                                            // pixel directly beside it ends at +1 and that
                                            // neighbour at -1, which give 170 and 85 for Spread 3.
                                            distances[x, y] = Math.Min(distances[x, y], d);
                                            distances[tx, ty] = Math.Max(distances[tx, ty], -d);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            editor.Unlock();
            this.Profiler.Toggle("Processing");


            this.Profiler.Toggle("Finalization");
            // The output starts as a copy of the input, so it has the input's size, and every
            // pixel is then overwritten.
            Bitmap output = new Bitmap(image);
            editor = new BitmapPixelEditor(output);
            editor.Lock();

            for (int x = 0; x <= width - 1; x++)
            {
                for (int y = 0; y <= height - 1; y++)
                {
                    editor.SetPixel(x, y, this.CalculateColor(distances[x, y]));
                }
            }

            editor.Unlock();
            this.Profiler.Toggle("Finalization");
            this.Profiler.Toggle("Total");
            this.Profiler.ShowReport();

            return output;
        }

        /// <summary>
        /// Per-output-pixel search: each output pixel samples the input at the centre of its
        /// DownScale block and asks CalculateSignedDistance for the nearest pixel on the other side
        /// of the inside test.
        /// </summary>
        public Bitmap CreateB(Bitmap image)
        {
            this.Profiler = new ValrefenProfiler("Signed Distance Field", false);
            this.Profiler.Toggle("Total");
            this.Profiler.Toggle("Initialization");

            // Other formats are rejected before either image is locked.
            if (image.PixelFormat != PixelFormat.Format32bppArgb)
            {
                throw new ArgumentException("Invalid image format (requires 32 bit ARGB)");
            }

            // create images
            this.InputImage = new BitmapPixelEditor(image);
            this.InputImage.Lock();

            // Integer division drops any remainder. For example, a 103-pixel-wide input with
            // DownScale 4 gives 25 output columns, covering input columns 0 to 99.
            Bitmap output = new Bitmap(this.InputImage.Width / this.DownScale, this.InputImage.Height / this.DownScale, PixelFormat.Format32bppArgb);
            this.OutputImage = new BitmapPixelEditor(output);
            this.OutputImage.Lock();

            this.Profiler.Toggle("Initialization");
            this.Profiler.Toggle("Processing");

            // process output image pixels
            for (int px = 0; px <= this.OutputImage.Width - 1; px++)
            {
                for (int py = 0; py <= this.OutputImage.Height - 1; py++)
                {
                    // offset to compute the distance to the center of the pixel
                    int x = px * this.DownScale + this.DownScale / 2;
                    int y = py * this.DownScale + this.DownScale / 2;

                    // calculate distance and color
                    double d = this.CalculateSignedDistance(x, y);
                    Color c = this.CalculateColor(d);
                    this.OutputImage.SetPixel(px, py, c);
                }
            }

            this.Profiler.Toggle("Processing");
            this.Profiler.Toggle("Finalization");

            // unlock image data
            this.InputImage.Unlock();
            this.OutputImage.Unlock();

            this.Profiler.Toggle("Finalization");
            this.Profiler.Toggle("Total");
            this.Profiler.ShowReport();

            return output;
        }

        /// <summary>
        /// Uses the same neighbourhood scan as CreateA, but also tracks offsets per axis, starting
        /// from ±Spread. Each inside pixel keeps the smallest x and y offsets to an outside pixel,
        /// and each outside neighbour keeps the largest negated ones. The result stores x in red
        /// and y in green, with full alpha.
        /// </summary>
        public Bitmap Create2d(Bitmap image)
        {
            this.Profiler = new ValrefenProfiler("Signed Distance Field", false);
            this.Profiler.Toggle("Total");
            this.Profiler.Toggle("Initialization");

            if (image.PixelFormat != PixelFormat.Format32bppArgb)
            {
                throw new ArgumentException("Invalid image format (requires 32 bit ARGB)");
            }

            // create image
            int width = image.Width;
            int height = image.Height;

            // determine distances
            double[,] distances = new double[width, height];
            double[,] distancex = new double[width, height];
            double[,] distancey = new double[width, height];
            double range = Math.Sqrt(this.CalcuateSquareDistance(0, 0, this.Spread, this.Spread));
            for (int x = 0; x <= width - 1; x++)
            {
                for (int y = 0; y <= height - 1; y++)
                {
                    distances[x, y] = -range;
                    distancex[x, y] = -this.Spread;
                    distancey[x, y] = -this.Spread;
                }
            }

            this.Profiler.Toggle("Initialization");
            this.Profiler.Toggle("Processing");

            BitmapPixelEditor editor = new BitmapPixelEditor(image);
            editor.Lock();
            for (int x = 0; x <= width - 1; x++)
            {
                for (int y = 0; y <= height - 1; y++)
                {
                    Color c = editor.GetPixel(x, y);
                    bool cInside = this.IsInside(c);

                    if (cInside == true)
                    {
                        distances[x, y] = range;
                        distancex[x, y] = this.Spread;
                        distancey[x, y] = this.Spread;

                        for (int ox = -this.Spread; ox <= this.Spread; ox++)
                        {
                            for (int oy = -this.Spread; oy <= this.Spread; oy++)
                            {
                                if (ox != 0 || oy != 0)
                                {
                                    int tx = x + ox;
                                    int ty = y + oy;
                                    if (tx >= 0 && tx < width && ty >= 0 && ty < height)
                                    {
                                        Color otherColor = editor.GetPixel(tx, ty);
                                        bool otherInside = this.IsInside(otherColor);

                                        if (cInside != otherInside)
                                        {
                                            double d = Math.Sqrt(this.CalcuateSquareDistance(0, 0, ox, oy));
                                            distances[x, y] = Math.Min(distances[x, y], d);
                                            distancex[x, y] = Math.Min(distancex[x, y], ox);
                                            distancey[x, y] = Math.Min(distancey[x, y], oy);
                                            distances[tx, ty] = Math.Max(distances[tx, ty], -d);
                                            distancex[tx, ty] = Math.Max(distancex[tx, ty], -ox);
                                            distancey[tx, ty] = Math.Max(distancey[tx, ty], -oy);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            editor.Unlock();
            this.Profiler.Toggle("Processing");


            this.Profiler.Toggle("Finalization");
            Bitmap output = new Bitmap(image);
            editor = new BitmapPixelEditor(output);
            editor.Lock();

            for (int x = 0; x <= width - 1; x++)
            {
                for (int y = 0; y <= height - 1; y++)
                {
                    editor.SetPixel(x, y, this.CalculateColor2d(distancex[x, y], distancey[x, y]));
                }
            }

            editor.Unlock();
            this.Profiler.Toggle("Finalization");
            this.Profiler.Toggle("Total");
            this.Profiler.ShowReport();

            return output;
        }

        /// <summary>
        /// Renders a glow around one segment rather than a signed field. Each output pixel's centre
        /// distance d to the segment becomes Spread - d, so for Spread 4 a pixel on the line is
        /// 255, one 4 units away is 128, and one 8 or more away is 0.
        /// </summary>
        public Bitmap CreateFromLine(int width, int height, LineSegment3 line)
        {
            this.Profiler = new ValrefenProfiler("Signed Distance Field", false);
            this.Profiler.Toggle("Total");
            this.Profiler.Toggle("Initialization");

            // create images
            Bitmap output = new Bitmap(width / this.DownScale, height / this.DownScale, PixelFormat.Format32bppArgb);
            this.OutputImage = new BitmapPixelEditor(output);
            this.OutputImage.Lock();

            this.Profiler.Toggle("Initialization");
            this.Profiler.Toggle("Processing");

            // process pixels
            Color[,] outputs = new Color[this.OutputImage.Width, this.OutputImage.Height];
            for (int px = 0; px <= this.OutputImage.Width - 1; px++)
            {
                for (int py = 0; py <= this.OutputImage.Height - 1; py++)
                {
                    // offset to compute the distance to the center of the pixel
                    int xx = px * this.DownScale + this.DownScale / 2;
                    int yy = py * this.DownScale + this.DownScale / 2;

                    // calculate distance and color
                    Vector3 p = new Vector3(xx + 0.5, yy + 0.5, 0);
                    // Only the length of the returned vector is used, so the distance is unsigned.
                    double d = line.PointLineDistanceSegment(p).Length;
                    double dd = this.Spread - d;
                    Color c = this.CalculateColorFromGeomtricalDistance(dd);
                    outputs[px, py] = c;
                    this.OutputImage.SetPixel(px, py, c);
                }
            }

            this.Profiler.Toggle("Processing");
            this.Profiler.Toggle("Finalization");

            // unlock image data
            this.OutputImage.Unlock();

            this.Profiler.Toggle("Finalization");
            this.Profiler.Toggle("Total");
            this.Profiler.ShowReport();

            return output;
        }

        /// <summary>
        /// Fits the region into the bitmap and measures every pixel geometrically. It uses the
        /// shared ValrefenProfiler.Profiler and never shows its report.
        /// </summary>
        public Bitmap CreateFromRegion_Basic(int width, int height, Region3 region)
        {
            this.Profiler = ValrefenProfiler.Profiler;
            this.Profiler.Toggle("SDF ~~ Total");
            this.Profiler.Toggle("SDF ~~ Initialization");

            // create images
            Bitmap output = new Bitmap(width / this.DownScale, height / this.DownScale, PixelFormat.Format32bppArgb);
            this.OutputImage = new BitmapPixelEditor(output);
            this.OutputImage.Lock();

            this.Profiler.Toggle("SDF ~~ Initialization");
            this.Profiler.Toggle("SDF ~~ Processing");

            // get data
            int spreadPadding = Spread * 2;
            // The fit box is inset by twice Spread from every edge. For example, width 120, height
            // 70 and Spread 5 give a box from (10, 10) to (110, 60), 100 by 50.
            AxisAlignedBoundingBox3 box = new AxisAlignedBoundingBox3(new Vector3(spreadPadding, spreadPadding, 0), new Vector3(width - spreadPadding, height - spreadPadding, 0));
            double boxAspectRatio = box.Extents.X / box.Extents.Y;

            // One uniform scale keeps the region's aspect ratio, set by the axis that is
            // relatively wider. For the 100 by 50 box (aspect 2) and a 10 by 10 region (aspect 1),
            // the y ratio 50/10 = 5 is chosen, giving 50 by 50.
            Transform3 transform = Transform3.CreateScaling((region.BoundingBox.Extents.X / region.BoundingBox.Extents.Y >= boxAspectRatio) ? box.Extents.X / region.BoundingBox.Extents.X : box.Extents.Y / region.BoundingBox.Extents.Y).Translate(box.Minimum);
            Region3 region2 = region.Transform(transform);
            // The outline is converted to line strings once, before the pixel loop, and reused for
            // every pixel.
            IEnumerable<LineString3> linestrings = region2.ToLineStrings();

            // process pixels
            Color[,] outputs = new Color[this.OutputImage.Width, this.OutputImage.Height];
            for (int px = 0; px <= this.OutputImage.Width - 1; px++)
            {
                for (int py = 0; py <= this.OutputImage.Height - 1; py++)
                {
                    this.Profiler.Increment("Pixel Count");

                    // offset to compute the distance to the center of the pixel
                    int x = px * this.DownScale + this.DownScale / 2;
                    int y = py * this.DownScale + this.DownScale / 2;

                    // pixel position
                    Vector3 p = new Vector3(x + 0.5, y + 0.5, 0); //center of pixel

                    // calculate distance
                    double distance = double.MaxValue;

                    this.Profiler.Toggle("SDF ~~ Spread Box Contains");
                    bool boxContains = box.ContainsInclusiveExact(p);
                    this.Profiler.Toggle("SDF ~~ Spread Box Contains");

                    int winding;
                    if (boxContains == true)
                    {
                        //Compute winding
                        this.Profiler.Toggle("SDF ~~ Point In Region");
                        // Containment decides the sign: +1 inside, -1 outside.
                        winding = (region2.Contains2D(p, true, true) ? 1 : -1);
                        this.Profiler.Toggle("SDF ~~ Point In Region");

                        //Sample nearby lines
                        foreach (LineString3 ls in linestrings)
                        {
                            this.Profiler.Toggle("SDF ~~ LineString Box Contains");
                            // These box tests, given Spread, prune the search so that the exact
                            // point-to-segment distance is only computed for segments near the
                            // pixel.
                            bool lsspread = region2.BoundingBox.ContainsInclusiveExact(p, Spread);
                            this.Profiler.Toggle("SDF ~~ LineString Box Contains");

                            if (lsspread == true)
                            {
                                foreach (LineSegment3 ls3 in ls.Segments)
                                {
                                    this.Profiler.Toggle("SDF ~~ Line Segment Box Contains");
                                    bool ls3spread = ls3.BoundingBox.ContainsInclusiveExact(p, Spread);
                                    this.Profiler.Toggle("SDF ~~ Line Segment Box Contains");

                                    if (ls3spread == true)
                                    {
                                        this.Profiler.Toggle("SDF ~~ Point Line Distance");
                                        distance = Math.Min(distance, ls3.PointLineDistanceSegment(p).Length);
                                        this.Profiler.Toggle("SDF ~~ Point Line Distance");
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // Pixels outside the fit box skip the search, so their distance stays
                        // MaxValue and they end at -Spread, colour 0.
                        winding = -1;
                    }

                    // Distances beyond Spread saturate. For example, with Spread 4 an inside pixel
                    // 1 unit from an edge gives +1 and colour round(0.625·255) = 159.
                    distance = winding * Math.Min(Spread, distance);
                    Color c = this.CalculateColorFromGeomtricalDistance(distance);
                    outputs[px, py] = c;
                    this.OutputImage.SetPixel(px, py, c);
                }
            }

            this.Profiler.Toggle("SDF ~~ Processing");
            this.Profiler.Toggle("SDF ~~ Finalization");

            // unlock image data
            this.OutputImage.Unlock();

            this.Profiler.Toggle("SDF ~~ Finalization");
            this.Profiler.Toggle("SDF ~~ Total");

            return output;
        }

        /// <summary>
        /// Computes the field only near the region. Pixels are first evaluated around the region's
        /// vertices, then around every inside pixel already evaluated, so the evaluated set floods
        /// through the interior but reaches only about Spread pixels into the exterior. No fitting
        /// transform is applied, so region coordinates must already be in pixels. Neither DownScale
        /// nor the profiler is used.
        /// </summary>
        public Bitmap CreateFromRegion(int width, int height, Region3 region)
        {
            //Get Image Data
            Bitmap output = new Bitmap(width, height, PixelFormat.Format32bppArgb);
            this.OutputImage = new BitmapPixelEditor(output);
            this.OutputImage.Lock();

            //Setup
            int[,] pixelSign = new int[width, height];
            double[,] pixelDistance = new double[width, height];
            for (int x = 0; x <= width - 1; x++)
            {
                for (int y = 0; y <= height - 1; y++)
                {
                    pixelDistance[x, y] = double.MaxValue;
                }
            }

            int anyProcessed = 0;

            //Process boundary pixels first
            foreach (Vector3 v in region.Nodes())
            {
                // Each vertex is rounded to its nearest pixel, and every unevaluated pixel in the
                // Spread square around it is evaluated.
                int x = (int)Math.Round(v.X);
                int y = (int)Math.Round(v.Y);
                anyProcessed += this.ProcessSeedPixel(x, y, width, height, pixelSign, pixelDistance, region);
            }

            //Then process all non-boundary pixels that have already been processed
            while (anyProcessed > 0)
            {
                anyProcessed = 0;
                for (int x = 0; x <= width - 1; x++)
                {
                    for (int y = 0; y <= height - 1; y++)
                    {
                        // Outside pixels are never expanded, so the flood does not spread through
                        // the exterior.
                        if (pixelSign[x, y] > 0) //is processed
                        {
                            anyProcessed += this.ProcessSeedPixel(x, y, width, height, pixelSign, pixelDistance, region);
                        }
                    }
                }
            }

            //Copy data to image
            for (int x = 0; x <= width - 1; x++)
            {
                for (int y = 0; y <= height - 1; y++)
                {
                    double distance;
                    // Unevaluated pixels, including interior pixels the flood never reached, are
                    // written as fully outside.
                    if (pixelSign[x, y] == 0)
                    {
                        distance = -this.Spread;
                    }
                    else
                    {
                        // Evaluated distances saturate at Spread before the sign is applied.
                        distance = pixelSign[x, y] * Math.Min(pixelDistance[x, y], this.Spread);
                    }

                    Color pixelColor = this.CalculateColorFromGeomtricalDistance(distance);

                    this.OutputImage.SetPixel(x, y, pixelColor);
                }
            }

            this.OutputImage.Unlock();

            return output;
        }

        /// <summary>
        /// Evaluates each unevaluated pixel in the Spread square around one pixel and returns how
        /// many it evaluated. CreateFromRegion stops looping when a whole pass sums to 0.
        /// </summary>
        private int ProcessSeedPixel(int pixelX, int pixelY, int width, int height, int[,] pixelSign, double[,] pixelDistance, Region3 region)
        {
            int anyProcessed = 0;
            for (int x = -this.Spread; x <= this.Spread; x++)
            {
                int tx = pixelX + x;

                if (tx >= 0 && tx < width - 1)
                {
                    for (int y = -this.Spread; y <= this.Spread; y++)
                    {
                        int ty = pixelY + y;

                        if (ty >= 0 && ty < height - 1)
                        {
                            if (pixelSign[tx, ty] == 0) //not processed
                            {
                                this.ProcessPixel(tx, ty, pixelSign, pixelDistance, region);
                                anyProcessed++;
                            }
                        }
                    }
                }
            }

            return anyProcessed;
        }

        /// <summary>
        /// Samples at the pixel centre. Any point at zero distance from the area is signed +1.
        /// </summary>
        private void ProcessPixel(int x, int y, int[,] pixelSign, double[,] pixelDistance, Region3 region)
        {
            Vector3 loc = new Vector3(x + 0.5, y + 0.5, 0);

            pixelSign[x, y] = (region.DistanceToArea2D(loc) == 0 ? 1 : -1);
            pixelDistance[x, y] = region.DistanceToBoundary2D(loc);
        }

        /// <summary>
        /// Two-grid sequential distance transform. gInside holds, for each cell, the offset to the
        /// nearest inside cell, and gOutside the offset to the nearest outside cell; the field is
        /// |gOutside| - |gInside|. An inside pixel bordering an outside one gets 1 - 0 = +1, and
        /// the outside pixel 0 - 1 = -1, matching CreateA's signs.
        /// </summary>
        public Bitmap Create8SSEDT(Bitmap image)
        {
            this.Profiler = new ValrefenProfiler("Signed Distance Field", false);
            this.Profiler.Toggle("Total");
            this.Profiler.Toggle("Initialization");

            if (image.PixelFormat != PixelFormat.Format32bppArgb)
            {
                throw new ArgumentException("Invalid image format (requires 32 bit ARGB)");
            }

            // create images
            this.InputImage = new BitmapPixelEditor(image);
            this.InputImage.Lock();

            // The grids are sized to the output and read the centre input pixel of each DownScale
            // block.
            Bitmap output = new Bitmap(this.InputImage.Width / this.DownScale, this.InputImage.Height / this.DownScale, PixelFormat.Format32bppArgb);
            this.OutputImage = new BitmapPixelEditor(output);
            this.OutputImage.Lock();

            this.Profiler.Toggle("Initialization");
            this.Profiler.Toggle("Processing");

            // fill grids
            Point[,] gInside = new Point[this.OutputImage.Width, this.OutputImage.Height];
            Point[,] gOutside = new Point[this.OutputImage.Width, this.OutputImage.Height];
            for (int px = 0; px <= this.OutputImage.Width - 1; px++)
            {
                for (int py = 0; py <= this.OutputImage.Height - 1; py++)
                {
                    Color c = this.InputImage.GetPixel(px * this.DownScale + this.DownScale / 2, py * this.DownScale + this.DownScale / 2);
                    if (this.IsInside(c))
                    {
                        gInside[px, py] = new Point(0, 0);
                        // 10000 marks a cell with no seed yet. Its squared length, 2·10000² =
                        // 200,000,000, still fits in an int, as does the sentinel plus one more
                        // step.
                        gOutside[px, py] = new Point(10000, 10000);
                    }
                    else
                    {
                        gInside[px, py] = new Point(10000, 10000);
                        gOutside[px, py] = new Point(0, 0);
                    }
                }
            }

            //compute
            this.Propogate8SSEDT(gInside);
            this.Propogate8SSEDT(gOutside);

            //output
            for (int px = 0; px <= this.OutputImage.Width - 1; px++)
            {
                for (int py = 0; py <= this.OutputImage.Height - 1; py++)
                {
                    double dist = Math.Sqrt(gOutside[px, py].SquareDistance()) - Math.Sqrt(gInside[px, py].SquareDistance());

                    this.OutputImage.SetPixel(px, py, this.CalculateColor(dist));
                }
            }

            this.Profiler.Toggle("Processing");
            this.Profiler.Toggle("Finalization");

            // unlock image data
            this.InputImage.Unlock();
            this.OutputImage.Unlock();

            this.Profiler.Toggle("Finalization");
            this.Profiler.Toggle("Total");
            this.Profiler.ShowReport();

            return output;
        }

        /// <summary>
        /// Two raster sweeps. Going down, each row first takes offsets from the left, above,
        /// above-left and above-right neighbours, then a right-to-left pass takes from the right.
        /// Going up, each row takes from the right and the three neighbours below, then a
        /// left-to-right pass takes from the left.
        /// </summary>
        private void Propogate8SSEDT(Point[,] grid)
        {
            Point p;
            for (int y = 0; y <= grid.GetLength(1) - 1; y++)
            {
                for (int x = 0; x <= grid.GetLength(0) - 1; x++)
                {
                    // Point is a struct, so the cell is copied into p, improved by ref, and
                    // written back; without the write-back the comparisons would be lost.
                    p = grid[x, y];
                    this.Compare8SSEDT(grid, ref p, x, y, -1, 0);
                    this.Compare8SSEDT(grid, ref p, x, y, 0, -1);
                    this.Compare8SSEDT(grid, ref p, x, y, -1, -1);
                    this.Compare8SSEDT(grid, ref p, x, y, 1, -1);
                    grid[x, y] = p;
                }
                for (int x = grid.GetLength(0) - 1; x >= 0; x--)
                {
                    p = grid[x, y];
                    this.Compare8SSEDT(grid, ref p, x, y, 1, 0);
                    grid[x, y] = p;
                }
            }
            for (int y = grid.GetLength(1) - 1; y >= 0; y--)
            {
                for (int x = grid.GetLength(0) - 1; x >= 0; x--)
                {
                    p = grid[x, y];
                    this.Compare8SSEDT(grid, ref p, x, y, 1, 0);
                    this.Compare8SSEDT(grid, ref p, x, y, 0, 1);
                    this.Compare8SSEDT(grid, ref p, x, y, -1, 1);
                    this.Compare8SSEDT(grid, ref p, x, y, 1, 1);
                    grid[x, y] = p;
                }
                for (int x = 0; x <= grid.GetLength(0) - 1; x++)
                {
                    p = grid[x, y];
                    this.Compare8SSEDT(grid, ref p, x, y, -1, 0);
                    grid[x, y] = p;
                }
            }
        }

        /// <summary>
        /// Offers the neighbour's offset plus the step (dx, dy) as a candidate: if the neighbour's
        /// nearest seed lies at offset o from the neighbour, it lies at o + (dx, dy) from this
        /// cell. Neighbours outside the grid act as the 10000 sentinel. The shorter of the
        /// candidate and the current offset is kept.
        /// </summary>
        private void Compare8SSEDT(Point[,] grid, ref Point point, int x, int y, int dx, int dy)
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
        /// Brute-force search of the Spread square around a pixel, clipped to the image, for the
        /// nearest pixel on the other side of the inside test. Comparisons use squared distances,
        /// and one square root is taken at the end. The starting value 2·Spread² caps the result at
        /// Spread·√2 (4.24 for Spread 3) when no opposite pixel is in reach.
        /// </summary>
        private double CalculateSignedDistance(int pixelX, int pixelY)
        {
            bool inside = this.IsInside(pixelX, pixelY);

            double minDistance = this.CalcuateSquareDistance(0, 0, this.Spread, this.Spread);

            int xMin = Math.Max((int)(pixelX - this.Spread), 0);
            int yMin = Math.Max((int)(pixelY - this.Spread), 0);
            int xMax = Math.Min((int)(pixelX + this.Spread), this.InputImage.Width - 1);
            int yMax = Math.Min((int)(pixelY + this.Spread), this.InputImage.Height - 1);

            for (int x = xMin; x <= xMax; x++)
            {
                for (int y = yMin; y <= yMax; y++)
                {
                    if (inside != this.IsInside(x, y))
                    {
                        double d = this.CalcuateSquareDistance(pixelX, pixelY, x, y);
                        if (d < minDistance)
                        {
                            minDistance = d;
                        }
                    }
                }
            }

            double minDistance2 = Math.Sqrt(minDistance);

            if (inside == false)
            {
                return -minDistance2;
            }
            else
            {
                return minDistance2;
            }
        }

        /// <summary>
        /// Maps -Spread..+Spread linearly onto 0..255 in all four channels, so alpha carries the
        /// distance too. With Spread 4, a distance of 0 gives 127.5, which Math.Round's default
        /// to-even rounding makes 128, and +2 gives 191.
        /// </summary>
        private Color CalculateColorFromGeomtricalDistance(double signedDistance)
        {
            int intDist = (int)Math.Round(NumericExtensions.Bound(signedDistance / this.Spread * 0.5 + 0.5, 0, 1) * 255);
            return Color.FromArgb(intDist, intDist, intDist, intDist); //alpha, red, green, blue
        }

        /// <summary>
        /// Same mapping as the geometric version; the image-based methods use this one.
        /// </summary>
        private Color CalculateColor(double signedDistance)
        {
            int intDist = (int)Math.Round(NumericExtensions.Bound(signedDistance / this.Spread * 0.5 + 0.5, 0, 1) * 255);
            return Color.FromArgb(intDist, intDist, intDist, intDist); //alpha, red, green, blue
        }

        /// <summary>
        /// Matches CalculateColor for negative distances, but any distance of zero or more is
        /// opaque white.
        /// </summary>
        private Color CalculateColor2(double signedDistance)
        {
            if (signedDistance >= 0)
            {
                return Color.FromArgb(255, 255, 255, 255); //alpha, red, green, blue
            }
            else
            {
                int intDist = (int)Math.Round(NumericExtensions.Bound(signedDistance / this.Spread * 0.5 + 0.5, 0, 1) * 255);
                return Color.FromArgb(intDist, intDist, intDist, intDist); //alpha, red, green, blue
            }
        }

        /// <summary>
        /// Each axis offset uses the same ±Spread to 0..255 mapping and goes into red or green;
        /// blue is 0 and alpha is fully opaque.
        /// </summary>
        private Color CalculateColor2d(double dx, double dy)
        {
            int intDistX = (int)Math.Round(NumericExtensions.Bound(dx / this.Spread * 0.5 + 0.5, 0, 1) * 255);
            int intDistY = (int)Math.Round(NumericExtensions.Bound(dy / this.Spread * 0.5 + 0.5, 0, 1) * 255);
            return Color.FromArgb(255, intDistX, intDistY, 0); //alpha, red, green, blue
        }

        /// <summary>
        /// Integer squared distance; callers take the square root only when they need the length.
        /// </summary>
        private double CalcuateSquareDistance(int x1, int y1, int x2, int y2)
        {
            int dx = x2 - x1;
            int dy = y2 - y1;
            return dx * dx + dy * dy;
        }

        private bool IsInside(int x, int y)
        {
            Color c = this.InputImage.GetPixel(x, y);
            return this.IsInside(c);
        }

        private bool IsInside(Color color)
        {
            // Alpha above 127 counts as inside, so 128 to 255 is inside and 0 to 127 is outside.
            return color.A > 127;
        }

        /// <summary>
        /// Integer offset from a cell to its nearest seed cell in the 8SSEDT grids.
        /// </summary>
        private struct Point
        {
            public int X;
            public int Y;

            public Point(int x, int y)
            {
                this.X = x;
                this.Y = y;
            }

            public int SquareDistance()
            {
                return this.X * this.X + this.Y * this.Y;
            }
        }
    }
}
