/*
 * Describes how a line is drawn: foreground and background colours, width, a named dash pattern
 * and a pattern length. The constructor chain fills unset values with defaults: opaque black
 * (0,0,0,1) foreground, (0,0,0,0) background, width 1, Continuous and length 32. The pattern enum
 * is mapped to a 32-bit and a 16-bit stipple mask, and equality and hashing cover all five fields.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core;

[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class LineStyle : IEquatable<LineStyle>
{
    [DataMember(Name = "ForeColor")]
    Color4 _ForeColor;

    [DataMember(Name = "BackColor")]
    Color4 _BackColor;

    [DataMember(Name = "LineWidth")]
    double _LineWidth;

    [DataMember(Name = "LinePattern")]
    LinePattern _LinePattern;

    [DataMember(Name = "LinePatternLength")]
    double _LinePatternLength;

    /// <summary>
    /// The null literal can only bind to the Color4? overload, so the default foreground is used.
    /// </summary>
    public LineStyle()
        : this(null)
    {
    }

    public LineStyle(Color4? foreColor)
        : this(foreColor, 1)
    {
    }

    /// <summary>
    /// The default of Color4? is null, which the main constructor replaces with the default
    /// foreground.
    /// </summary>
    public LineStyle(double lineWidth)
        : this(default, lineWidth)
    {
    }

    public LineStyle(Color4? foreColor, double lineWidth)
        : this(foreColor, lineWidth, LinePattern.Continuous)
    {
    }

    public LineStyle(Color4? foreColor, double lineWidth, LinePattern linePattern)
        : this(foreColor, null, lineWidth, linePattern, 32)
    {
    }

    public LineStyle(Color4? foreColor, double lineWidth, LinePattern linePattern, double linePatternLength)
        : this(foreColor, null, lineWidth, linePattern, linePatternLength)
    {
    }

    public LineStyle(Color4? foreColor, Color4? backColor, double lineWidth, LinePattern linePattern)
        : this(foreColor, backColor, lineWidth, linePattern, 32)
    {
    }

    public LineStyle(Color4? foreColor, Color4? backColor, double lineWidth, LinePattern linePattern, double linePatternLength)
    {
        // The fallbacks are applied only here, so every overload that passes null gets the same
        // defaults.
        _ForeColor = foreColor ?? new Color4(0, 0, 0, 1);
        _BackColor = backColor ?? new Color4(0, 0, 0, 0);
        _LineWidth = lineWidth;
        _LinePattern = linePattern;
        _LinePatternLength = linePatternLength;
    }

    public Color4 ForeColor => _ForeColor;

    public Color4 BackColor => _BackColor;

    public double LineWidth => _LineWidth;

    public LinePattern LinePattern => _LinePattern;

    /// <summary>
    /// A 32-bit mask per pattern; Continuous sets all bits, and None or any undefined value throws.
    /// </summary>
    public uint StipplePattern => LinePattern switch
    {
        LinePattern.Continuous => 0b_11111111_11111111_11111111_11111111,
        LinePattern.Dash => 0b_00000000_11111111_00000000_11111111,
        LinePattern.Dot => 0b_00000011_00000011_00000011_00000011,
        LinePattern.DashDot => 0b_00000000_00011000_00000000_11111111,
        LinePattern.DashDotDot => 0b_00000001_10000001_10000000_11111111,
        LinePattern.None or _ => throw new ArgumentOutOfRangeException(),
    };

    /// <summary>
    /// The same patterns as 16-bit masks; None and undefined values throw here too.
    /// </summary>
    public ushort LegacyStipplePattern => LinePattern switch
    {
        LinePattern.Continuous => 0b_11111111_11111111,
        LinePattern.Dash => 0b_00001111_00001111,
        LinePattern.Dot => 0b_00010001_00010001,
        LinePattern.DashDot => 0b_00000100_00011111,
        LinePattern.DashDotDot => 0b_00010001_00011111,
        LinePattern.None or _ => throw new ArgumentOutOfRangeException(),
    };

    public double LinePatternLength => _LinePatternLength;

    public override string ToString() => $"{LinePattern}, {LinePatternLength}, {LineWidth}, {ForeColor}, {BackColor}";


    #region IEquatable<LineStyle>
    public override bool Equals(object? other)
    {
        // Both operands are object, so this compares references.
        if (this == other)
        {
            return true;
        }

        if (other is null)
        {
            return false;
        }

        if (GetType() != other.GetType())
        {
            return false;
        }

        return Equals((LineStyle)other);
    }

    /// <summary>
    /// Compares all five serialized fields with MemberwiseSingleObjectComparer.
    /// </summary>
    public bool Equals(LineStyle? other)
    {
        if (other is null)
        {
            return false;
        }

        var comparer = new MemberwiseSingleObjectComparer();

        if (!comparer.Equals(_ForeColor, other._ForeColor))
        {
            return false;
        }

        if (!comparer.Equals(_BackColor, other._BackColor))
        {
            return false;
        }

        if (!comparer.Equals(_LineWidth, other._LineWidth))
        {
            return false;
        }

        if (!comparer.Equals(_LinePattern, other._LinePattern))
        {
            return false;
        }

        if (!comparer.Equals(_LinePatternLength, other._LinePatternLength))
        {
            return false;
        }

        return true;
    }

    /// <summary>
    /// Not serialized and never reset, which is consistent only because no field changes after
    /// construction.
    /// </summary>
    int? _hashCodeCache;

    /// <summary>
    /// Hashes the same five fields that Equals compares, so equal styles give equal hash codes.
    /// </summary>
    public override int GetHashCode() => _hashCodeCache ??= HashCodeCreator.Create(
        _ForeColor?.GetHashCode() ?? 0,
        _BackColor?.GetHashCode() ?? 0,
        _LineWidth.GetHashCode(),
        _LinePattern.GetHashCode(),
        _LinePatternLength.GetHashCode()
    );

    #endregion
}
