/*
 * Renders a ViewRenderer into an offscreen CanvasOpenGL and returns the result as a bitmap. The
 * full GenerateImage overload resizes the canvas and makes it current, then parents the renderer
 * to it. It then swaps in the requested viewport and viewpoint with anti-aliasing forced on,
 * draws, puts the saved values back and reads the canvas's back buffer. Dispose releases the
 * canvas only when this object created it.
 */
using System;

namespace Valrefen.Graphics.OpenGL
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class OffScreenRenderer : IDisposable
    {
        #region " Fields and Constructors "

        private CanvasOpenGL Canvas;
        /// <summary>
        /// True only when the parameterless constructor created the canvas, so a canvas passed in
        /// by the caller remains the caller's to dispose.
        /// </summary>
        private bool DisposeCanvas;

        public OffScreenRenderer()
        {
            Canvas = CanvasOpenGL.Create();
            DisposeCanvas = true;
        }

        public OffScreenRenderer(CanvasOpenGL canvas)
        {
            Canvas = canvas;
            DisposeCanvas = false;
        }

        #endregion

        #region " Methods "

        public System.Drawing.Bitmap GenerateImage(ViewRenderer viewRenderer)
        {
            // Uses the renderer's own viewport and viewpoint, so the image matches the current
            // view's size.
            return GenerateImage(viewRenderer, viewRenderer.Viewport, viewRenderer.Viewpoint);
        }
        public System.Drawing.Bitmap GenerateImage(ViewRenderer viewRenderer, System.Drawing.Size size)
        {
            // A size of 800×600 gives the viewport (0, 0, 800, 600).
            Core.Viewport viewport = new Core.Viewport(0, 0, size.Width, size.Height);
            return GenerateImage(viewRenderer, viewport, viewRenderer.Viewpoint);
        }
        public System.Drawing.Bitmap GenerateImage(ViewRenderer viewRenderer, Core.Viewport viewport, Core.Viewpoint viewpoint)
        {
            // The late-bound call sets the canvas property named "Size" at run time, so a missing
            // or read-only property fails only when this line executes.
            Microsoft.VisualBasic.Interaction.CallByName(Canvas, "Size", Microsoft.VisualBasic.CallType.Set, viewport.Size.ToDrawingSize());
            Canvas.MakeCurrent();

            viewRenderer.Parent = Canvas;
            // This fresh ViewRenderer only holds the five values to restore, including those in
            // its own DisplaySettings. There is no try/finally, so if Draw throws, the overrides
            // below stay on the caller's renderer.
            ViewRenderer store = new ViewRenderer();
            store.Viewport = viewRenderer.Viewport;
            store.Viewpoint = viewRenderer.Viewpoint;
            store.AntiAliasingAllowed = viewRenderer.AntiAliasingAllowed;
            store.DisplaySettings.AntiAliasingEnabled = viewRenderer.DisplaySettings.AntiAliasingEnabled;
            store.DisplaySettings.AntiAliasingLevel = viewRenderer.DisplaySettings.AntiAliasingLevel;
            viewRenderer.Viewport = viewport;
            viewRenderer.Viewpoint = viewpoint;
            // Anti-aliasing is forced on for the image whatever the view's setting. The level is
            // left at the view's current value but is saved and restored like the rest.
            viewRenderer.AntiAliasingAllowed = true;
            viewRenderer.DisplaySettings.AntiAliasingEnabled = true;
            viewRenderer.Draw();
            viewRenderer.Viewport = store.Viewport;
            viewRenderer.Viewpoint = store.Viewpoint;
            viewRenderer.AntiAliasingAllowed = store.AntiAliasingAllowed;
            viewRenderer.DisplaySettings.AntiAliasingEnabled = store.DisplaySettings.AntiAliasingEnabled;
            viewRenderer.DisplaySettings.AntiAliasingLevel = store.DisplaySettings.AntiAliasingLevel;

            // Reads the pixels that Draw rendered into the canvas's back buffer.
            return Canvas.ReadImageFromBackBuffer();
        }

        /// <summary>
        /// Reads whichever framebuffer is currently bound for reading, starting at its lower-left
        /// origin, and sized by the argument.
        /// </summary>
        public static System.Drawing.Bitmap ReadImageFromFramebuffer(System.Drawing.Size size)
        {
            System.Drawing.Bitmap bmp = new System.Drawing.Bitmap(size.Width, size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);

            System.Drawing.Imaging.BitmapData data = bmp.LockBits(new System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), System.Drawing.Imaging.ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            // Bgra with unsigned bytes matches the byte order of Format32bppArgb in memory, so
            // pixels are written straight into the locked bitmap memory.
            OpenTK.Graphics.OpenGL.GL.ReadPixels(0, 0, bmp.Width, bmp.Height, OpenTK.Graphics.OpenGL.PixelFormat.Bgra, OpenTK.Graphics.OpenGL.PixelType.UnsignedByte, data.Scan0);
            bmp.UnlockBits(data);

            // OpenGL returns rows bottom-up. Rotate180FlipX equals a vertical flip, which turns
            // the image upright.
            bmp.RotateFlip(System.Drawing.RotateFlipType.Rotate180FlipX);

            return bmp;
        }

        #endregion

        #region " IDisposable Methods "

        private bool disposedValue = false;

        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposedValue)
            {
                if (disposing)
                {
                    if (!(Canvas == null) && DisposeCanvas)
                    {
                        // The canvas is made current so it is disposed while its own context is
                        // active.
                        Canvas.MakeCurrent();
                        Canvas.Dispose();
                        Canvas = null;
                    }
                }
            }
            // Set even when disposing is false, so any later call does nothing.
            this.disposedValue = true;
        }

        public void Dispose()
        {
            Dispose(true);
            // Dispose(true) has already released everything, so finalization is not needed.
            GC.SuppressFinalize(this);
        }

        #endregion

    }
}
