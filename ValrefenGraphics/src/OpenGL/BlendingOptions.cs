/*
 * Holds one fixed set of OpenGL blending settings and applies them to the current GL state on
 * demand. Values are set only in the constructors and read back through getters.
 */
using Valrefen.Core;
using OpenTK.Graphics.OpenGL;
namespace Valrefen.Graphics.OpenGL;

public class BlendingOptions
{
    private bool _Enabled;
    private BlendingFactor _SourceFactor;
    private BlendingFactor _DestinationFactor;
    private BlendEquationMode _Equation;
    private Color4 _Color;

    public BlendingOptions() : this(true) { }

    public BlendingOptions(bool enabled) : this(enabled, BlendingFactor.SrcAlpha, BlendingFactor.OneMinusSrcAlpha) { }

    /// <summary>
    /// Passes the enum's default equation and a null color, which EnableBlending treats as "leave
    /// unchanged".
    /// </summary>
    public BlendingOptions(bool enabled, BlendingFactor sourceFactor, BlendingFactor destinationFactor) : this(enabled, sourceFactor, destinationFactor, default, null) { }

    public BlendingOptions(bool enabled, BlendingFactor sourceFactor, BlendingFactor destinationFactor, BlendEquationMode equation, Color4 color)
    {
        this._Enabled = enabled;
        this._SourceFactor = sourceFactor;
        this._DestinationFactor = destinationFactor;
        this._Equation = equation;
        this._Color = color;
    }

    public bool Enabled
    {
        get { return this._Enabled; }
    }

    public BlendingFactor SourceFactor
    {
        get { return this._SourceFactor; }
    }

    public BlendingFactor DestinationFactor
    {
        get { return this._DestinationFactor; }
    }

    public BlendEquationMode Equation
    {
        get { return this._Equation; }
    }

    public Color4 Color
    {
        get { return this._Color; }
    }

    public void EnableBlending()
    {
        if (this.Enabled)
        {
            GL.Enable(EnableCap.Blend);
            // The stored factors are cast to the source- and destination-specific enum types that
            // this BlendFunc overload takes.
            GL.BlendFunc((BlendingFactorSrc)this.SourceFactor, (BlendingFactorDest)this.DestinationFactor);
            // An equation equal to the enum default is skipped, so whatever blend equation GL
            // already has stays in effect.
            if (this.Equation != default)
            {
                GL.BlendEquation(this.Equation);
            }
            // The blend color is sent only when one was given; the shorter constructors leave it
            // null.
            if (this.Color is not null)
            {
                GL.BlendColor(this.Color.ToColor4f());
            }
        }
        else
        {
            // Disabled options still change GL state: they switch blending off rather than leaving
            // it as it was.
            this.DisableBlending();
        }
    }

    public void DisableBlending()
    {
        GL.Disable(EnableCap.Blend);
    }
}
