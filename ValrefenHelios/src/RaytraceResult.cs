/*
 * Holds the pixel buffers of one raytrace as pinned byte arrays whose addresses are exposed as
 * IntPtr values. RgbBytes starts filled with the background color; UpdateRgbImage copies a range
 * of its rows into a padded buffer laid out for a 24-bit bitmap and wraps that buffer in a Bitmap.
 * The HDR buffer is passed to HeliosWrapper for saving. Dispose releases the pins.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;

using Valrefen.Core;
using Valrefen.Helios.Helios;

namespace Valrefen.Helios
{
    /// <summary>
    /// Stores results of a raytrace calculation.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class RaytraceResult : IDisposable
    {
        private readonly Size _ImageSize;
        private int StrideWidth;
        private readonly Color4 _BackgroundColor;
        /// <summary>
        /// Indexed [row, column, channel] with channels R, G, B; pinning stops the garbage
        /// collector from moving the array, so RgbPointer stays valid until Dispose.
        /// </summary>
        private byte[,,] RgbBytes;
        private GCHandle RgbHandle;
        private IntPtr _RgbPointer;
        private byte[,,] HdrBytes;
        private GCHandle HdrHandle;
        private IntPtr _HdrPointer;
        private byte[] RgbImageBytes;
        private GCHandle RgbImageHandle;
        private IntPtr RgbImagePointer;
        private Bitmap _RgbImage;

        #region Construction And Destruction

        public RaytraceResult(Size imageSize, Color4 backgroundColor)
        {
            _ImageSize = imageSize;
            _BackgroundColor = backgroundColor;
            Initialize();
        }

        void Initialize()
        {
            // The Bitmap stride is StrideWidth * 3 bytes, and GDI+ requires a stride that is a
            // multiple of 4, which holds whenever StrideWidth is.
            StrideWidth = (int)Math.Round(ValrefenMath.CeilingNearest((ImageSize.Width), 4));
            RgbBytes = new byte[ImageSize.Height, ImageSize.Width, 3];
            RgbHandle = GCHandle.Alloc(RgbBytes, GCHandleType.Pinned);
            _RgbPointer = RgbHandle.AddrOfPinnedObject();
            HdrBytes = new byte[ImageSize.Height, ImageSize.Width, 4];
            HdrHandle = GCHandle.Alloc(HdrBytes, GCHandleType.Pinned);
            _HdrPointer = HdrHandle.AddrOfPinnedObject();
            RgbImageBytes = new byte[ImageSize.Height * StrideWidth * 3];
            RgbImageHandle = GCHandle.Alloc(RgbImageBytes, GCHandleType.Pinned);
            RgbImagePointer = RgbImageHandle.AddrOfPinnedObject();
            InitializeBytes();
        }

        #endregion

        void InitializeBytes()
        {
            // Initialize to background color
            for (int i = 0, loopTo = ImageSize.Height - 1; i <= loopTo; i++)
            {
                for (int j = 0, loopTo1 = ImageSize.Width - 1; j <= loopTo1; j++)
                {
                    // Components are scaled from 0..1 to bytes with Math.Round, which rounds
                    // halves to even: R = 0.5 gives 127.5, stored as 128. Alpha is not used.
                    RgbBytes[i, j, 0] = (byte)Math.Round(BackgroundColor.R * 255d);
                    RgbBytes[i, j, 1] = (byte)Math.Round(BackgroundColor.G * 255d);
                    RgbBytes[i, j, 2] = (byte)Math.Round(BackgroundColor.B * 255d);
                }
            }
        }

        public Size ImageSize => _ImageSize;
        public Color4 BackgroundColor => _BackgroundColor;
        public IntPtr RgbPointer => _RgbPointer;
        public IntPtr HdrPointer => _HdrPointer;
        public Bitmap RgbImage => _RgbImage;
        public void UpdateRgbImage(int minScanLine, int maxScanLine)
        {
            var YMax = ImageSize.Height - 1;
            var XMax = ImageSize.Width - 1;
            minScanLine = Math.Max(0, minScanLine);
            maxScanLine = Math.Min(maxScanLine, YMax);
            int minY = YMax - maxScanLine;
            int maxY = YMax - minScanLine;
            for (int j = minY, loopTo = maxY; j <= loopTo; j++)
            {
                for (int i = 0, loopTo1 = XMax; i <= loopTo1; i++)
                {
                    int scanLineFirstPixel = (j * StrideWidth + i) * 3;
                    int j2 = YMax - j;
                    // Format24bppRgb stores each pixel as blue, green, red in memory, so the
                    // channel order is reversed here.
                    RgbImageBytes[scanLineFirstPixel + 0] = RgbBytes[j2, i, 2];
                    RgbImageBytes[scanLineFirstPixel + 1] = RgbBytes[j2, i, 1];
                    RgbImageBytes[scanLineFirstPixel + 2] = RgbBytes[j2, i, 0];
                }
            }
            // The Bitmap uses the pinned RgbImageBytes memory instead of copying it, so it depends
            // on that pin staying in place.
            var img = new Bitmap(ImageSize.Width, ImageSize.Height, StrideWidth * 3, PixelFormat.Format24bppRgb, RgbImagePointer);
            _RgbImage = img;
        }
        public bool SaveRgbImage(string filepath, System.Drawing.Imaging.ImageFormat format)
        {
            // RgbImage is null until UpdateRgbImage has run, so an earlier call throws
            // NullReferenceException.
            RgbImage.Save(filepath, format);
            return true;
        }

        public bool SaveHdrImage(string filepath)
        {
            return HeliosWrapper.SaveHighDynamicRangeImage(filepath, HdrPointer, ImageSize.Width, ImageSize.Height);
        }

        #region IDisposable Support
        // To detect redundant calls
        private bool disposedValue = false;

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    if (_RgbImage is object)
                    {
                        _RgbImage.Dispose();
                        _RgbImage = null;
                    }
                }

                if (RgbHandle.IsAllocated)
                    RgbHandle.Free();
                if (HdrHandle.IsAllocated)
                    HdrHandle.Free();
                if (RgbImageHandle.IsAllocated)
                    RgbImageHandle.Free();
            }
            disposedValue = true;
        }

        ~RaytraceResult()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
