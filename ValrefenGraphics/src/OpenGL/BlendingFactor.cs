namespace Valrefen.Graphics.OpenGL;

/// <summary>
/// The blend factors BlendingOptions takes, with their GL values. OpenTK 2.0 splits them into
/// BlendingFactorSrc and BlendingFactorDest; BlendingOptions casts at GL.BlendFunc.
/// </summary>
public enum BlendingFactor
{
    One = 1,
    SrcAlpha = 0x0302,
    OneMinusSrcAlpha = 0x0303,
    ConstantAlpha = 0x8003,
}
