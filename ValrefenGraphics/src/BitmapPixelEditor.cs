/*
 * Gives byte-level access to an 8, 24 or 32 bits-per-pixel System.Drawing bitmap through a managed
 * copy of its pixels. Lock locks the bitmap's bits, copies them into a pinned byte array and sets
 * the Locked flag. GetPixel and the SetPixel overloads then read and write that array using the
 * row stride and pixel size. Unlock copies the array back into the bitmap and releases the lock,
 * so edits reach the image only at Unlock. Lock and Unlock must alternate, and the colour-based
 * GetPixel and SetPixel throw unless the editor is locked.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;

namespace Valrefen.Graphics
{
    [SupportedOSPlatform("windows")]
    public class BitmapPixelEditor
    {
        private System.Drawing.Bitmap _Image;
        /// <summary>
        /// Set by Lock from LockBits. Its Stride and Scan0 drive every index calculation and both
        /// buffer copies, so it holds a usable value only between Lock and Unlock.
        /// </summary>
        private System.Drawing.Imaging.BitmapData Data;
        private byte[] Pixels;
        /// <summary>
        /// Pins Pixels so that Pointer stays a valid address. It is allocated in Lock and freed in
        /// Unlock.
        /// </summary>
        private System.Runtime.InteropServices.GCHandle Handle;
        private System.IntPtr Pointer;
        private int BitsPerPixel;
        private int BytesPerPixel;
        private int _Width;
        private int _Height;
        private bool _Locked;

        public BitmapPixelEditor(System.Drawing.Bitmap image)
        {
            _Image = image;
            _Width = image.Width;
            _Height = image.Height;

            BitsPerPixel = System.Drawing.Image.GetPixelFormatSize(image.PixelFormat);
            // An 8 bpp image gives 1 byte per pixel, 24 bpp gives 3 and 32 bpp gives 4. Any other
            // size, such as 16 bpp, throws below.
            BytesPerPixel = BitsPerPixel / 8;
            if (BitsPerPixel != 8 && BitsPerPixel != 24 && BitsPerPixel != 32)
            {
                throw new System.ArgumentException("Only 8, 24 and 32 bpp images are supported.");
            }
        }

        public System.Drawing.Bitmap Image { get { return _Image; } }
        public int Width { get { return _Width; } }
        public int Height { get { return _Height; } }
        public bool Locked { get { return _Locked; } }

        public void Lock()
        {
            if (Locked)
            {
                throw new System.InvalidOperationException("The image is already locked for editing.");
            }

            // Locks the whole image in its own pixel format, so the byte layout copied into Pixels
            // matches that format.
            Data = Image.LockBits(new System.Drawing.Rectangle(0, 0, this.Width, this.Height), System.Drawing.Imaging.ImageLockMode.ReadWrite, Image.PixelFormat);
            // Buffer mirrors the locked layout, rows of Data.Stride bytes including the padding
            // GDI+ adds to bring each row to a multiple of four bytes.
            Pixels = new byte[Data.Stride * Height];
            Handle = System.Runtime.InteropServices.GCHandle.Alloc(Pixels, System.Runtime.InteropServices.GCHandleType.Pinned);
            Pointer = Handle.AddrOfPinnedObject();
            // The copy runs after the buffer is sized to Stride times Height, so the whole locked
            // area, padding included, fits.
            System.Runtime.InteropServices.Marshal.Copy(Data.Scan0, Pixels, 0, Pixels.Length);
            // The flag is set only after the copy succeeds, so a failure earlier leaves the editor
            // unlocked.
            _Locked = true;
        }

        public void Unlock()
        {
            if (!_Locked)
            {
                throw new System.InvalidOperationException("The image must be locked before it can be unlocked.");
            }

            // The edited buffer must be written back before UnlockBits, while Scan0 still points
            // at the locked image memory.
            System.Runtime.InteropServices.Marshal.Copy(Pixels, 0, Data.Scan0, Pixels.Length);
            Image.UnlockBits(Data);
            Handle.Free();
            this._Locked = false;
        }

        public System.Drawing.Bitmap CreateImageFromLockedPixels()
        {
            int stride = Data.Stride;
            // Wraps Pointer, the pinned buffer, using the locked stride and format, so the new
            // bitmap reads the editor's copy rather than the image itself.
            return new System.Drawing.Bitmap(Width, Height, stride, this.Image.PixelFormat, Pointer);
        }

        public System.Drawing.Color GetPixel(int x, int y)
        {
            if (!_Locked)
            {
                throw new System.InvalidOperationException("The image must be locked before this operation can be performed.");
            }

            int bitsPerPixel = BitsPerPixel / 8;
            // For 24 bpp at width 10, Stride is 30 bytes padded to 32. Pixel (3,2) then starts at
            // 2*32 + 3*3 = 73.
            int index = y * Data.Stride + x * bitsPerPixel;
            switch (this.BitsPerPixel)
            {
                // Bytes are stored in blue, green, red order, so in the example above 73 holds
                // blue, 74 green and 75 red.
                case 24: return System.Drawing.Color.FromArgb(Pixels[index + 2], Pixels[index + 1], Pixels[index]);
                // A single byte is read as a grey level and used for all three channels.
                case 8: return System.Drawing.Color.FromArgb(Pixels[index], Pixels[index], Pixels[index]);
                // The 32 bpp layout adds alpha as the fourth byte.
                case 32: return System.Drawing.Color.FromArgb(Pixels[index + 3], Pixels[index + 2], Pixels[index + 1], Pixels[index]);
            }

            // Reached only for a pixel size outside 8, 24 and 32, which the constructor rejects.
            return System.Drawing.Color.Empty;
        }

        public void SetPixel(int x, int y, System.Drawing.Color color)
        {
            if (!_Locked)
            {
                throw new System.InvalidOperationException("The image must be locked before this operation can be performed.");
            }

            int index = y * Data.Stride + x * BytesPerPixel;
            switch (BitsPerPixel)
            {
                case 24:
                    Pixels[index] = color.B;
                    Pixels[index + 1] = color.G;
                    Pixels[index + 2] = color.R;
                    break;
                case 8:
                    // For 8 bpp, only the blue component of the colour is stored.
                    Pixels[index] = color.B;
                    break;
                case 32:
                    Pixels[index] = color.B;
                    Pixels[index + 1] = color.G;
                    Pixels[index + 2] = color.R;
                    Pixels[index + 3] = color.A;
                    break;
            }
        }

        /// <summary>
        /// Writes four bytes in blue, green, red, alpha order at the computed index.
        /// </summary>
        public void SetPixel(int x, int y, byte red, byte green, byte blue, byte alpha)
        {
            int index = y * Data.Stride + x * BytesPerPixel;
            this.Pixels[index] = blue;
            this.Pixels[index + 1] = green;
            this.Pixels[index + 2] = red;
            this.Pixels[index + 3] = alpha;
        }

        /// <summary>
        /// Writes three bytes in blue, green, red order at the computed index.
        /// </summary>
        public void SetPixel(int x, int y, byte red, byte green, byte blue)
        {
            int index = y * Data.Stride + x * this.BytesPerPixel;
            this.Pixels[index] = blue;
            this.Pixels[index + 1] = green;
            this.Pixels[index + 2] = red;
        }

        /// <summary>
        /// Writes one byte at the computed index.
        /// </summary>
        public void SetPixel(int x, int y, byte value)
        {
            int index = y * Data.Stride + x * this.BytesPerPixel;
            this.Pixels[index] = value;
        }
    }
}
