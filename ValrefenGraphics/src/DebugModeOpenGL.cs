using System.ComponentModel;
using Valrefen.Core;

namespace Valrefen.Graphics;

/// <summary>
/// Describes the debug mode
/// </summary>
[TypeConverter(typeof(EnumLocalizationConverter))]
public enum DebugModeOpenGL
{
    /// <summary>
    /// Is disabled.
    /// </summary>
    Disabled = 0,

    /// <summary>
    /// Basic 32-Bit Debug Mode
    /// </summary>
    Enabled32BitBasic = 1,

    /// <summary>
    /// Full 32-Bit Debug Mode
    /// </summary>
    Enabled32BitFull = 2,

    /// <summary>
    /// Basic 64-Bit Debug Mode
    /// </summary>
    Enabled64BitBasic = 3,

    /// <summary>
    /// Full 64-Bit Debug Mode
    /// </summary>
    Enabled64BitFull = 4,
}
