/*
 * Converts the library's Core vectors, colours and font settings to and from System.Drawing types,
 * turns System.Drawing images into frozen WPF image sources, and wraps a WinForms save-file
 * dialog. The vector conversions keep only X and Y, and integer targets are rounded through
 * Convert.ToInt32. ToImageSource checks whether GetPixelFormat finds a WPF counterpart for the
 * image's pixel format. If it does, the locked pixels go straight into a BitmapSource; otherwise
 * the image goes through a GDI bitmap handle.
 */
using Microsoft.VisualBasic;
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Windows.Forms;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Color = System.Drawing.Color;
using PixelFormat = System.Windows.Media.PixelFormat;

namespace Valrefen.Graphics
{
    [SupportedOSPlatform("windows")]
    public static class MiscellaneousExtensions
    {
        /// <summary>
        /// Releases the GDI bitmap handle that GetHbitmap creates in ConvertImageToImageSource1.
        /// </summary>
        [DllImport("gdi32.dll")]
        private static extern bool DeleteObject(IntPtr hObject);

        #region System.Numerics System.Drawing

        public static Point ToDrawingPoint(this Core.Vector2 vector)
        {
            // Convert.ToInt32 rounds to the nearest integer with ties to even, so X = 2.5 gives 2
            // and X = 3.5 gives 4. A value outside the int range throws OverflowException.
            return new Point(System.Convert.ToInt32(vector.X), System.Convert.ToInt32(vector.Y));
        }

        public static Size ToDrawingSize(this Core.Vector2 vector)
        {
            return new Size(System.Convert.ToInt32(vector.X), System.Convert.ToInt32(vector.Y));
        }

        public static PointF ToDrawingPointF(this Core.Vector2 vector)
        {
            // The cast to float can lose precision but does not round to whole numbers.
            return new PointF((float)vector.X, (float)vector.Y);
        }

        public static SizeF ToDrawingSizeF(this Core.Vector2 vector)
        {
            return new SizeF((float)vector.X, (float)vector.Y);
        }


        public static Point ToDrawingPoint(this Core.Vector3 vector)
        {
            // Z is dropped; only X and Y carry over.
            return new Point(System.Convert.ToInt32(vector.X), System.Convert.ToInt32(vector.Y));
        }

        public static Size ToDrawingSize(this Core.Vector3 vector)
        {
            return new Size(System.Convert.ToInt32(vector.X), System.Convert.ToInt32(vector.Y));
        }

        public static PointF ToDrawingPointF(this Core.Vector3 vector)
        {
            return new PointF((float)vector.X, (float)vector.Y);
        }

        public static SizeF ToDrawingSizeF(this Core.Vector3 vector)
        {
            return new SizeF((float)vector.X, (float)vector.Y);
        }

        public static Point ToDrawingPoint(this Core.Vector4 vector)
        {
            // Z and W are dropped; only X and Y carry over.
            return new Point(System.Convert.ToInt32(vector.X), System.Convert.ToInt32(vector.Y));
        }

        public static Size ToDrawingSize(this Core.Vector4 vector)
        {
            return new Size(System.Convert.ToInt32(vector.X), System.Convert.ToInt32(vector.Y));
        }

        public static PointF ToDrawingPointF(this Core.Vector4 vector)
        {
            return new PointF((float)vector.X, (float)vector.Y);
        }

        public static SizeF ToDrawingSizeF(this Core.Vector4 vector)
        {
            return new SizeF((float)vector.X, (float)vector.Y);
        }


        #endregion

        #region Internal Color System.Drawing.Color

        public static Color ToColor(this Core.Color4 color)
        {
            // Uses the Color4 byte components, with alpha first as Color.FromArgb expects.
            return Color.FromArgb(color.ByteA, color.ByteR, color.ByteG, color.ByteB);
        }

        public static Color ToColorRgb(this Core.Color4 color)
        {
            // Forces full opacity whatever the Color4 alpha is.
            return Color.FromArgb(255, color.ByteR, color.ByteG, color.ByteB);
        }

        /// <summary>
        /// Color to Color4 transparency same as Color
        /// </summary>
        /// <param name="color"></param>
        /// <returns></returns>
        public static Core.Color4 ToColor4(this Color color)
        {
            // Passes the byte components unscaled, in R, G, B, A order.
            return new Core.Color4(color.R, color.G, color.B, color.A);
        }

        /// <summary>
        /// Color to Color4
        /// </summary>
        /// <param name="color"></param>
        /// <param name="alpha"></param>
        /// <returns></returns>
        public static Core.Color4 ToColor4(this Color color, double alpha)
        {
            // Scales red, green and blue to the 0 to 1 range, so R = 51 becomes 0.2. The alpha
            // argument is passed as given and the colour's own alpha is ignored.
            return new Core.Color4(color.R / 255.0, color.G / 255.0, color.B / 255.0, alpha);
        }

        #endregion

        #region Fonts

        public static Core.FontSettings FontSettings(this System.Drawing.Font font)
        {
            // Copies every Font property the reverse conversion below needs, so CreateDrawingFont
            // can rebuild an equivalent font.
            return new Core.FontSettings(font.Name, font.Size, font.Style, font.Unit, font.GdiCharSet, font.GdiVerticalFont);
        }

        public static Font CreateDrawingFont(this Core.FontSettings font)
        {
            // The stored size is converted to float because the Font constructor takes a
            // single-precision size.
            return new Font(font.Name, System.Convert.ToSingle(font.Size), font.Style, font.Unit, font.GdiCharSet, font.GdiVerticalFont);
        }


        #endregion

        #region System.Windows.Media.ImageSource

        public static ImageSource ToImageSource(this Image image)
        {
            return ConvertImageToImageSource2(image);
        }

        private static ImageSource ConvertImageToImageSource1(System.Drawing.Image image)
        {
            using (Bitmap bitmap = new Bitmap(image))
            {
                // GetHbitmap creates a GDI object that is not managed memory, so it must be
                // released with DeleteObject.
                IntPtr ip = bitmap.GetHbitmap();

                BitmapSizeOptions bitmapSizeOptions = BitmapSizeOptions.FromWidthAndHeight(bitmap.Width, bitmap.Height);
                BitmapSource bitmapSource = Imaging.CreateBitmapSourceFromHBitmap(ip, IntPtr.Zero, System.Windows.Int32Rect.Empty, bitmapSizeOptions);
                // Freezing makes the source read-only, so WPF objects on other threads can use it.
                bitmapSource.Freeze();

                DeleteObject(ip);

                return bitmapSource;
            }
        }

        private static ImageSource ConvertImageToImageSource2(System.Drawing.Image image)
        {
            // Formats that GetPixelFormat does not map return PixelFormats.Default and take the
            // HBITMAP route.
            if (GetPixelFormat(image.PixelFormat) == PixelFormats.Default)
            {
                return ConvertImageToImageSource1(image);
            }
            else
            {
                using (Bitmap bitmap = new Bitmap(image))
                {
                    // The lock is read-only because the pixels are only copied out.
                    BitmapData bitmapData = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.ReadOnly, bitmap.PixelFormat);

                    // Passes the buffer size as Stride times Height and fixes the resolution at 96
                    // dpi.
                    BitmapSource bitmapSource = BitmapSource.Create(bitmapData.Width, bitmapData.Height,
                        96, 96, PixelFormats.Bgra32, null, bitmapData.Scan0, bitmapData.Stride * bitmapData.Height, bitmapData.Stride);
                    bitmapSource.Freeze();
                    bitmap.UnlockBits(bitmapData);

                    return bitmapSource;
                }
            }
        }

        /// <summary>
        /// Maps only 24 bpp RGB, 32 bpp RGB and 32 bpp ARGB to their WPF formats. Every other
        /// format maps to Default.
        /// </summary>
        private static PixelFormat GetPixelFormat(System.Drawing.Imaging.PixelFormat format)
        {
            switch (format)
            {
                case System.Drawing.Imaging.PixelFormat.Format24bppRgb:
                    return PixelFormats.Bgr24;
                case System.Drawing.Imaging.PixelFormat.Format32bppRgb:
                    return PixelFormats.Bgr32;
                case System.Drawing.Imaging.PixelFormat.Format32bppArgb:
                    return PixelFormats.Bgra32;
                default:
                    return PixelFormats.Default;
            }
        }

        #endregion

        #region SaveFileDialog

        public static string? GetSaveFileName(this string defaultFilePath, string filter)
        {
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                // The dialog starts with the default path's name without its extension, opened in
                // that path's directory.
                dlg.FileName = Path.GetFileNameWithoutExtension(defaultFilePath);
                dlg.InitialDirectory = Path.GetDirectoryName(defaultFilePath);
                // An empty or null filter leaves the dialog's filter unset.
                if (Core.StringExtensions.IsNullOrEmpty(filter) == false)
                    dlg.Filter = filter;
                // FilterIndex is 1-based, so this selects the first filter entry.
                dlg.FilterIndex = 1;
                // Restores the process's current directory after the dialog closes.
                dlg.RestoreDirectory = true;

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    return dlg.FileName;
                }
            }
            // Any result other than OK, such as Cancel, yields null.
            return null;
        }


        #endregion
    }
}
