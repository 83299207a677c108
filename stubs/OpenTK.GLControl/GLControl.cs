// Stands in for the OpenTK.GLControl package, which no registry serves: a WinForms control that makes an
// OpenTK 2.0 GL context on its own window (WGL on Windows, GLX on X11 under Mono), with the members
// that Valrefen.Graphics.OpenGL.CanvasOpenGL uses.
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using OpenTK.Graphics;
using OpenTK.Platform;

namespace OpenTK
{
    public class GLControl : UserControl
    {
        private readonly GraphicsMode mode;
        private readonly int major;
        private readonly int minor;
        private readonly GraphicsContextFlags flags;
        private IWindowInfo windowInfo;

        public GLControl() : this(GraphicsMode.Default) { }

        public GLControl(GraphicsMode mode) : this(mode, 1, 0, GraphicsContextFlags.Default) { }

        public GLControl(GraphicsMode mode, int major, int minor, GraphicsContextFlags flags)
        {
            this.mode = mode;
            this.major = major;
            this.minor = minor;
            this.flags = flags;
            // GL draws the whole client area, so WinForms must not erase or paint it.
            SetStyle(ControlStyles.Opaque | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint, true);
        }

        /// <summary>The GL context of the control's window; it exists once the handle is created.</summary>
        public IGraphicsContext Context { get; private set; }

        public bool VSync
        {
            get => Context.SwapInterval != 0;
            set => Context.SwapInterval = value ? 1 : 0;
        }

        public void MakeCurrent() => Context.MakeCurrent(windowInfo);

        public void SwapBuffers() => Context.SwapBuffers();

        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams createParams = base.CreateParams;
                // WGL keeps its pixel format on the device context, so the window class owns one (CS_OWNDC).
                if (Configuration.RunningOnWindows)
                    createParams.ClassStyle |= 0x20;
                return createParams;
            }
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            windowInfo = Configuration.RunningOnWindows ? Utilities.CreateWindowsWindowInfo(Handle) : CreateX11WindowInfo();
            Context = new GraphicsContext(mode, windowInfo, major, minor, flags);
            Context.MakeCurrent(windowInfo);
            ((IGraphicsContextInternal)Context).LoadAll();
            base.OnHandleCreated(e);
        }

        protected override void OnResize(EventArgs e)
        {
            // Mesa's software GLX reads the window's new size only after a swap.
            if (Context != null && !Configuration.RunningOnWindows)
            {
                MakeCurrent();
                SwapBuffers();
            }
            base.OnResize(e);
        }

        protected override void OnHandleDestroyed(EventArgs e)
        {
            Context?.Dispose();
            Context = null;
            windowInfo?.Dispose();
            windowInfo = null;
            base.OnHandleDestroyed(e);
        }

        /// <summary>
        /// Mono's WinForms draws through its own X11 display connection; the context is made on that
        /// display, for the control's window.
        /// </summary>
        private IWindowInfo CreateX11WindowInfo()
        {
            Type xplat = Type.GetType("System.Windows.Forms.XplatUIX11, System.Windows.Forms", true);
            object Field(string name) => xplat.GetField(name, BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);
            IntPtr display = (IntPtr)Field("DisplayHandle");
            IWindowInfo info = Utilities.CreateX11WindowInfo(display, (int)Field("ScreenNo"), Handle, (IntPtr)Field("RootWindow"), IntPtr.Zero);
            // OpenTK takes GLX's first config, which has the deepest depth buffer: Mesa's 32 bits, whose polygon offset
            // unit (2^-32) llvmpipe loses in its single-precision depth, so coplanar fills hide what is drawn over them.
            // The window gets GLX's first config with 24 bits, a window's usual depth buffer, where there is one.
            int depth = Math.Max(mode.Depth, 24);
            int[] attributes = { GLX_RENDER_TYPE, GLX_RGBA_BIT, GLX_RED_SIZE, mode.ColorFormat.Red, GLX_GREEN_SIZE, mode.ColorFormat.Green, GLX_BLUE_SIZE, mode.ColorFormat.Blue,
                GLX_ALPHA_SIZE, mode.ColorFormat.Alpha, GLX_DEPTH_SIZE, depth, GLX_DOUBLEBUFFER, mode.Buffers > 1 ? 1 : GLX_DONT_CARE, 0 };
            IntPtr configs = glXChooseFBConfig(display, (int)Field("ScreenNo"), attributes, out int count);
            IntPtr config = Enumerable.Range(0, count).Select(i => Marshal.ReadIntPtr(configs, i * IntPtr.Size))
                .FirstOrDefault(x => glXGetFBConfigAttrib(display, x, GLX_DEPTH_SIZE, out int bits) == 0 && bits == depth);
            if (configs != IntPtr.Zero) XFree(configs);
            if (config == IntPtr.Zero) return info;
            // OpenTK's context takes the window's visual and config when the window's mode has an index (its visual's).
            IntPtr visual = glXGetVisualFromFBConfig(display, config);
            Assembly openTK = typeof(GraphicsMode).Assembly;
            object[] arguments = { display, Marshal.PtrToStructure(visual, openTK.GetType("OpenTK.Platform.X11.XVisualInfo")) };
            info.GetType().GetProperty("Visual").SetValue(info, visual);
            info.GetType().GetProperty("FBConfig").SetValue(info, config);
            info.GetType().GetProperty("GraphicsMode").SetValue(info, openTK.GetType("OpenTK.Platform.X11.X11GraphicsMode").GetMethod("CreateGraphicsMode", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, arguments));
            return info;
        }

        private const int GLX_DONT_CARE = -1, GLX_RENDER_TYPE = 0x8011, GLX_RGBA_BIT = 1, GLX_DOUBLEBUFFER = 5, GLX_RED_SIZE = 8, GLX_GREEN_SIZE = 9, GLX_BLUE_SIZE = 10, GLX_ALPHA_SIZE = 11, GLX_DEPTH_SIZE = 12;

        [DllImport("libGL.so.1")]
        private static extern IntPtr glXChooseFBConfig(IntPtr display, int screen, int[] attributes, out int count);

        [DllImport("libGL.so.1")]
        private static extern int glXGetFBConfigAttrib(IntPtr display, IntPtr config, int attribute, out int value);

        [DllImport("libGL.so.1")]
        private static extern IntPtr glXGetVisualFromFBConfig(IntPtr display, IntPtr config);

        [DllImport("libX11.so.6")]
        private static extern int XFree(IntPtr data);
    }
}
