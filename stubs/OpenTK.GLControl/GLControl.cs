// Stands in for the OpenTK.GLControl package, which no registry serves: a WinForms control that makes an
// OpenTK 2.0 GL context on its own window (WGL on Windows, GLX on X11 under Mono), with the members
// that Valrefen.Graphics.OpenGL.CanvasOpenGL uses.
using System;
using System.Reflection;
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
            return Utilities.CreateX11WindowInfo((IntPtr)Field("DisplayHandle"), (int)Field("ScreenNo"), Handle, (IntPtr)Field("RootWindow"), IntPtr.Zero);
        }
    }
}
