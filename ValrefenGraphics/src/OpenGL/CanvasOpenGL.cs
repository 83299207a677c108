/*
 * A Windows Forms control that owns an OpenTK OpenGL context, built through the static Create
 * factory. Create picks a legacy 1.1 context or a default one from the static LegacyOpenGL flag,
 * forces the window to exist, makes the context current, reads the driver's version strings and
 * seeds the per-mode settings cache. DisposeOpenGL later releases the cached settings together.
 * The remaining members report facts about the context or copy the framebuffer into a Bitmap.
 */
using System;
using System.Collections.Generic;
using System.Text;

using OpenTK;
using OpenTK.Graphics;
using OpenTK.Graphics.OpenGL;

using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using Valrefen.Core;

#pragma warning disable IDE1006 // Naming Styles

namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    ///   Valrefen openGL viewport control object.
    /// </summary>
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class CanvasOpenGL : OpenTK.GLControl, IRenderNode
    {
        /// <summary>
        /// A driver reporting a version below 3.3 switches the static LegacyOpenGL flag on during
        /// InitializeOpenGL.
        /// </summary>
        public const int DesiredMajorVersionOpenGL = 3;
        public const int DesiredMinorVersionOpenGL = 3;

        /// <summary>
        /// This is the context version CreateCanvas requests while LegacyOpenGL is set.
        /// </summary>
        public const int LegacyMajorVersionOpenGL = 1;
        public const int LegacyMinorVersionOpenGL = 1;

        private string _VersionOpenGL { get;
                         set; }
        private string _VersionGLSL   { get;
                         set; }

        private CanvasOpenGL() : base()
        {
        }

        private CanvasOpenGL(OpenTK.Graphics.GraphicsMode mode) : base(mode)
        {
        }

        private CanvasOpenGL(OpenTK.Graphics.GraphicsMode mode,
                             int major,
                             int minor,
                             OpenTK.Graphics.GraphicsContextFlags flags)
            : base(mode,major,minor,flags)
        {
        }

        /// <summary>
        /// Static, so a value set while initializing one canvas decides the context version of
        /// every canvas created afterwards.
        /// </summary>
        public static bool LegacyOpenGL { get; set; }

        public static CanvasOpenGL Create()
        {
            return Create(false);
        }

        public static CanvasOpenGL Create(bool enableVSync)
        {
            CanvasOpenGL canvas = CreateCanvas();
            // Invokes CreateControl by late-bound name, which creates the window handle so the GL
            // context exists before MakeCurrent and the GL string queries below.
            Microsoft.VisualBasic.Interaction.CallByName(canvas, "CreateControl", Microsoft.VisualBasic.CallType.Method);

            canvas.VSync = enableVSync;

            canvas.MakeCurrent();

            // Must run after MakeCurrent, since GL.GetString reads from whichever context is
            // current on this thread.
            canvas.InitializeOpenGL();
            canvas.InitializeRendererSettings();

            foreach (string line in canvas.Info())
            {
            }

            return canvas;
        }

        private static CanvasOpenGL CreateCanvas()
        {
            CanvasOpenGL canvas;
            if (LegacyOpenGL)
            {
                canvas = new
                    CanvasOpenGL(new OpenTK.Graphics.GraphicsMode(),
                                 LegacyMajorVersionOpenGL,
                                 LegacyMinorVersionOpenGL,
                                 OpenTK.Graphics.GraphicsContextFlags.Default);
            }
            else
            {
                canvas = new CanvasOpenGL();
            }

            return canvas;
        }


        private void InitializeOpenGL()
        {
            //  A c#/.NET string of the version.  Can be: e.g. "3.3.0 NVIDIA 457.30".
            try
            {
                _VersionOpenGL = GL.GetString(StringName.Version);
                _VersionGLSL   = GL.GetString(StringName.ShadingLanguageVersion);
            }
            catch (Exception e)
            {
                e.Log(@"Could not initialize OpenGL.");
            }

            // Splitting on both dots and spaces isolates the leading numbers: "3.3.0 NVIDIA
            // 457.30" gives "3" and "3", so 3.3 is not below 3.3 and LegacyOpenGL stays as it was,
            // while "2.1 Mesa" gives 2.1 and sets it.
            String[] verArray = VersionOpenGL.Split('.', ' ');
            Version version = new Version(Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(verArray[0]),
                                          Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(verArray[1]));
            // The Version class can not handle the extra minor pieces of information.

            if (version < new Version(DesiredMajorVersionOpenGL,
                                      DesiredMinorVersionOpenGL))
                LegacyOpenGL = true;
        }

        private void InitializeRendererSettings()
        {
            // Add the dfault renderer settings.
            RenderContextSettingsCache[RenderContextSettings.Mode.Default]
                = new RenderContextSettings(RenderContextSettings.Mode.Default);
        }
        /// <summary>
        /// Holds one settings object per mode, filled by InitializeRendererSettings and on demand
        /// by get_RenderContextSettings.
        /// </summary>
        Dictionary<RenderContextSettings.Mode,RenderContextSettings>
            RenderContextSettingsCache
            = new Dictionary<RenderContextSettings.Mode, RenderContextSettings>();

        private IRenderNode ParentInternal { get; set; }
        IRenderNode IRenderNode.Parent { 
            get => ParentInternal;
            set => ParentInternal = value;
        }

        public RenderContextSettings 
            get_RenderContextSettings(RenderContextSettings.Mode mode)
        {
            RenderContextSettings s = null;
            // Creates and stores the settings for a mode not seen before, so repeated calls with
            // the same mode return the same instance.
            if (!RenderContextSettingsCache.TryGetValue(mode, out s))
            {
                s = new RenderContextSettings(mode);
                RenderContextSettingsCache[mode] = s;
            }
            return s;
        }

        public string VersionOpenGL { get => _VersionOpenGL; }
        public string VersionGLSL   { get => _VersionGLSL; }

        public IntPtr DeviceContextHandle()
        {
            return Context.DeviceContextHandle();
        }

        public IntPtr RenderContextHandle()
        {
            return Context.RenderContextHandle();
        }

        public bool HardwareAccelerated()
        {
            // The device context and its pixel format are WGL's, so other platforms report false.
            return OpenTK.Configuration.RunningOnWindows && Context.HardwareAccelerated(DeviceContextHandle());
        }

        public new void MakeCurrent()
        {
            base.MakeCurrent();
        }

        public new void SwapBuffers()
        {
            base.SwapBuffers();
        }

        public bool IsCurrent()
        {
            return Context.IsCurrent;
        }

        public bool VSyncEnabled()
        {
            return VSync;
        }

        public string GraphicsModeText()
        {
            return Context.GraphicsMode.ToString();
        }

        public void DisposeOpenGL()
        {
            // The owning context is made current first so the GL deletions done by each settings
            // object act on this context's objects.
            MakeCurrent();
            foreach (var settings in RenderContextSettingsCache.Values)
                settings.DisposeOpenGL();
        }

        public Bitmap ReadImageFromFrontBuffer()
        {
            return ReadImageFromFramebuffer(true);
        }

        public Bitmap ReadImageFromBackBuffer()
        {
            return ReadImageFromFramebuffer(false);
        }

        private Bitmap ReadImageFromFramebuffer ( bool frontBuffer )
        {
            Rectangle r = this.ClientRectangle;
            // The bitmap takes the client area's size, and the Bitmap constructor throws when the
            // width or height is zero.
            Bitmap bmp = new Bitmap(r.Width, r.Height);
            System.Drawing.Imaging.BitmapData data;
            // Format32bppArgb stores each pixel as the bytes B, G, R, A in memory, which is what
            // ReadPixels writes with Bgra and UnsignedByte. The data therefore lands without
            // conversion, and each 4-byte-per-pixel row fits GL's default 4-byte pack alignment.
            data = bmp.LockBits(new Rectangle(0, 0, r.Width, r.Height),
                                System.Drawing.Imaging.ImageLockMode.WriteOnly,
                                System.Drawing.Imaging.PixelFormat.Format32bppArgb);

            // Reading the front buffer needs the read source switched; the back buffer is selected
            // again afterwards so later reads keep the default.
            if ( frontBuffer ) { GL.ReadBuffer(ReadBufferMode.Front); }
            GL.ReadPixels(0, 0, r.Width, r.Height,
                          OpenTK.Graphics.OpenGL.PixelFormat.Bgra,
                          PixelType.UnsignedByte,
                          data.Scan0);
            if ( frontBuffer ) { GL.ReadBuffer(ReadBufferMode.Back); }

            bmp.UnlockBits(data);
            // GL rows start at the bottom left while Bitmap rows start at the top, so the copied
            // image is flipped vertically.
            bmp.RotateFlip(RotateFlipType.RotateNoneFlipY);
            return bmp;
        }

        public List<string> Info()
        {
            return new List<string>()
            {
                string.Format("OpenGL Version:  {0}", VersionOpenGL),
                string.Format("GLSL Version:  {0}", VersionGLSL),
                string.Format("Hardware Accelerated:  {0}", HardwareAccelerated()),
                string.Format("Legacy OpenGL:  {0}", LegacyOpenGL),
                string.Format("Context is Current:  {0}", IsCurrent()),
                string.Format("VSync Enabled:  {0}", VSyncEnabled()),
                string.Format("Graphics Mode:  {0}", GraphicsModeText())
            };
        }

        protected override bool IsInputKey(Keys keyData)
        {
            // KeyCode strips the modifier bits, so Shift or Ctrl with an arrow also counts.
            // Claiming the arrows as input keys lets them reach the key events instead of moving
            // focus between controls.
            switch (new KeyEventArgs(keyData).KeyCode)
            {
                case Keys.Left:
                case Keys.Up:
                case Keys.Right:
                case Keys.Down:
                    return true;
            }
            return base.IsInputKey(keyData);
        }
    }
}
