/*
 * Anti-alias levels, each numbered as in its name and shown through a localizing type converter.
 */
using System.ComponentModel;
using Valrefen.Core;

namespace Valrefen.Graphics.OpenGL;

[TypeConverter(typeof(EnumLocalizationConverter))]
public enum AntiAliasLevel
{
    Jitter00 = 0,

    Jitter02 = 2,

    Jitter04 = 4,

    Jitter08 = 8,

    Jitter15 = 15,

    Jitter24 = 24,

    Jitter66 = 66,
}
