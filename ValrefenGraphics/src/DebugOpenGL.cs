using Microsoft.Win32;

namespace Valrefen.Graphics;

/// <summary>
/// The OpenGL debug mode chosen for a product, kept for the user in the registry under
/// Software\{product}\OpenGL, so that it holds from one start to the next.
/// </summary>
public class DebugOpenGL
{
    private const string ValueName = "DebugMode";
    private readonly string KeyPath;

    public DebugOpenGL(string productName)
    {
        KeyPath = $@"Software\{productName}\OpenGL";
    }

    public DebugModeOpenGL Mode
    {
        get
        {
            using RegistryKey key = Registry.CurrentUser.OpenSubKey(KeyPath);
            return (DebugModeOpenGL)(int)(key?.GetValue(ValueName) ?? (int)DebugModeOpenGL.Disabled);
        }
        set
        {
            using RegistryKey key = Registry.CurrentUser.CreateSubKey(KeyPath);
            key.SetValue(ValueName, (int)value, RegistryValueKind.DWord);
        }
    }
}
