using System.Diagnostics;
using System.Windows.Forms;

namespace Valrefen.Revit;

/// <summary>
/// A window handle as an owner for forms shown over the host program's main window.
/// </summary>
public class Win32WindowWrapper : IWin32Window
{
    public Win32WindowWrapper(IntPtr handle) => Handle = handle;

    public IntPtr Handle { get; }

    /// <summary>
    /// Null when the process has no main window (as under Mono), so forms are shown without an owner.
    /// </summary>
    public static Win32WindowWrapper GetCurrentProcessMainWindow()
    {
        var handle = Process.GetCurrentProcess().MainWindowHandle;
        return handle == IntPtr.Zero ? null : new Win32WindowWrapper(handle);
    }
}
