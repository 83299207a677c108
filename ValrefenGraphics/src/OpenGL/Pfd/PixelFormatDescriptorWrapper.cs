/*
 * Exposes the gdi32 pixel-format calls, together with the PIXELFORMATDESCRIPTOR layout and flag
 * values they exchange. ChoosePixelFormat returns an index, and SetPixelFormat and
 * DescribePixelFormat take that index. DescribePixelFormat fills a descriptor passed by ref. The
 * descriptor's Driver property classifies the driver from two flag bits, and Mode folds that
 * result into hardware, software or none.
 */
using System;
using System.Runtime.InteropServices;

namespace Valrefen.Graphics.OpenGL.Pfd;

public static class PixelFormatDescriptorWrapper
{
    public const byte PFD_TYPE_COLORINDEX = 1;

    public const byte PFD_TYPE_RGBA = 0;

    public const byte PFD_MAIN_PLANE = 0;

    public const sbyte PFD_OVERLAY_PLANE = 1;

    public const sbyte PFD_UNDERLAY_PLANE = -1;

    [DllImport("gdi32")]
    public static extern    IntPtr ChoosePixelFormat(IntPtr hDC, ref PixelFormatDescriptor pfd);

    [DllImport("gdi32")]
    public static extern    int DescribePixelFormat(IntPtr hDC, IntPtr index, int nbytes, ref PixelFormatDescriptor pfd);

    [DllImport("gdi32")]
    public static extern    bool SetPixelFormat(IntPtr hDC, IntPtr index, ref PixelFormatDescriptor pcPixelFormatDescriptor);

    [DllImport("gdi32")]
    public static extern    IntPtr GetPixelFormat(IntPtr hDC);

    /// <summary>
    /// Fields keep the Win32 PIXELFORMATDESCRIPTOR order and widths because the struct is marshaled
    /// by ref to gdi32 with the default sequential layout; reordering or resizing one field shifts
    /// every later one.
    /// </summary>
    public struct PixelFormatDescriptor
    {
        public short nSize;
        public short nVersion;
        public Flags dwFlags;
        public byte iPixelType;
        public byte cColorBits;
        public byte cRedBits;
        public byte cRedShift;
        public byte cGreenBits;
        public byte cGreenShift;
        public byte cBlueBits;
        public byte cBlueShift;
        public byte cAlphaBits;
        public byte cAlphaShift;
        public byte cAccumBits;
        public byte cAccumRedBits;
        public byte cAccumGreenBits;
        public byte cAccumBlueBits;
        public byte cAccumAlphaBits;
        public byte cDepthBits;
        public byte cStencilBits;
        public byte cAuxBuffers;
        public byte iLayerType;
        public byte bReserved;
        public int dwLayerMask;
        public int dwVisibleMask;
        public int dwDamageMask;
        /// <summary>
        /// Reads two bits: generic with accelerated gives MiniClientDriver, generic alone gives
        /// SoftwareDriver, and neither gives InstalledClientDriver; accelerated without generic
        /// gives None. For example, dwFlags 0x1040 has both bits set and yields MiniClientDriver.
        /// </summary>
        public RenderingDriver Driver
        {
            get
            {
                if (dwFlags.HasFlag(Flags.PFD_GENERIC_FORMAT))
                {
                    if (dwFlags.HasFlag(Flags.PFD_GENERIC_ACCELERATED))
                    {
                        return RenderingDriver.MiniClientDriver;
                    }
                    else
                    {
                        return RenderingDriver.SoftwareDriver;
                    }
                }
                else
                {
                    if (dwFlags.HasFlag(Flags.PFD_GENERIC_ACCELERATED))
                    {
                        return RenderingDriver.None;
                    }
                    else
                    {
                        return RenderingDriver.InstalledClientDriver;
                    }
                }
            }
        }

        /// <summary>
        /// Both client drivers count as Hardware and the generic software driver counts as
        /// Software; the None case from Driver stays None.
        /// </summary>
        public RenderingMode Mode
        {
            get
            {
                switch (Driver)
                {
                    case RenderingDriver.SoftwareDriver:
                        return RenderingMode.Software;

                    case RenderingDriver.InstalledClientDriver:
                    case RenderingDriver.MiniClientDriver:
                        return RenderingMode.Hardware;

                    default:
                        return RenderingMode.None;
                }
            }
        }
    }

    /// <summary>
    /// These are bit values without the Flags attribute; HasFlag still tests them, and combinations
    /// are formed by OR-ing members.
    /// </summary>
    public enum Flags
    {
        PFD_DEPTH_DONTCARE = 0x20000000,

        PFD_DOUBLEBUFFER = 0x00000001,

        PFD_DOUBLEBUFFER_DONTCARE = 0x40000000,

        PFD_DRAW_TO_BITMAP = 0x00000008,

        PFD_DRAW_TO_WINDOW = 0x00000004,

        PFD_GENERIC_ACCELERATED = 0x00001000,

        PFD_GENERIC_FORMAT = 0x00000040,

        PFD_NEED_PALETTE = 0x00000080,

        PFD_NEED_SYSTEM_PALETTE = 0x00000100,

        PFD_STEREO = 0x00000002,

        /// <summary>
        /// 0x80000000 exceeds the range of int, so the literal compiles only with the unchecked
        /// cast, and it becomes the sign bit, int.MinValue.
        /// </summary>
        PFD_STEREO_DONTCARE = unchecked((int)0x80000000),

        PFD_SUPPORT_DIRECTDRAW = 0x00002000,

        PFD_SUPPORT_GDI = 0x00000010,

        PFD_SUPPORT_OPENGL = 0x00000020,

        PFD_SWAP_COPY = 0x00000400,

        PFD_SWAP_EXCHANGE = 0x00000200,

        PFD_SWAP_LAYER_BUFFERS = 0x00000800,
    }

    public enum RenderingDriver
    {
        None,
        SoftwareDriver,
        InstalledClientDriver,
        MiniClientDriver,
    }

    public enum RenderingMode
    {
        None,
        Hardware,
        Software,
    }
}
