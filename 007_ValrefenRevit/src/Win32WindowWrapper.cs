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

    public static Win32WindowWrapper GetCurrentProcessMainWindow() => new Win32WindowWrapper(Process.GetCurrentProcess().MainWindowHandle);
}
