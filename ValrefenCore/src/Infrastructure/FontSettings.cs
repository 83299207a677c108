/*
 * Holds the six parameters of a System.Drawing font as an immutable value that data contract
 * serialization and Json.NET can store. WithSize gives a copy with another size, and CreateFont
 * turns the stored values into a Font. Two instances are equal when all six fields match, so they
 * can be used as dictionary keys.
 */
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;

namespace Valrefen.Core;

[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class FontSettings : IEquatable<FontSettings>
{
    [DataMember(Name = "Name")] private string _Name;
    [DataMember(Name = "Size")] private double _Size;
    [DataMember(Name = "Style")] private FontStyle _Style;
    [DataMember(Name = "Unit")] private GraphicsUnit _Unit;
    [DataMember(Name = "GdiCharSet")] private byte _GdiCharSet;
    [DataMember(Name = "GdiVerticalFont")] private bool _GdiVerticalFont;

    /// <summary>
    /// Json.NET builds the instance through this private constructor and then fills the fields
    /// marked as data members.
    /// </summary>
    [Newtonsoft.Json.JsonConstructor]
    private FontSettings() { }

    /// <summary>
    /// The defaults are a regular style, point units, character set 1 and horizontal text.
    /// </summary>
    public FontSettings(string name, double size) : this(name, size, FontStyle.Regular, GraphicsUnit.Point, 1, false) { }

    public FontSettings(string name, double size, FontStyle style, GraphicsUnit unit, byte gdiCharSet, bool gdiVerticalFont)
    {
        _Name = name;
        _Size = size;
        _Style = style;
        _Unit = unit;
        _GdiCharSet = gdiCharSet;
        _GdiVerticalFont = gdiVerticalFont;
    }

    public string Name => _Name;
    public double Size => _Size;
    public FontStyle Style => _Style;
    public GraphicsUnit Unit => _Unit;
    public byte GdiCharSet => _GdiCharSet;
    public bool GdiVerticalFont => _GdiVerticalFont;

    public FontSettings WithSize(double value)
    {
        // MemberwiseClone copies all six fields, so only the size differs and the original stays
        // unchanged.
        var copy = (FontSettings)MemberwiseClone();
        copy._Size = value;
        return copy;
    }

    /// <summary>
    /// The size is narrowed from double to float here, so very close sizes can give the same Font.
    /// </summary>
    public Font CreateFont() => new Font(_Name, (float)_Size, _Style, _Unit, _GdiCharSet, _GdiVerticalFont);

    public bool Equals(FontSettings other) => other is not null && _Name == other._Name && _Size.Equals(other._Size) && _Style == other._Style && _Unit == other._Unit && _GdiCharSet == other._GdiCharSet && _GdiVerticalFont == other._GdiVerticalFont;

    public override bool Equals(object obj) => Equals(obj as FontSettings);

    /// <summary>
    /// Only name, size and style are hashed. Equal objects still get equal hashes, but settings
    /// that differ only in unit, character set or vertical flag collide.
    /// </summary>
    public override int GetHashCode() => (_Name?.GetHashCode() ?? 0) ^ _Size.GetHashCode() ^ (int)_Style;
}
