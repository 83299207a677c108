/*
 * Holds a text style made of font, colour and mode, kept in private fields that are the
 * data-contract members used for serialization. The With methods never modify the instance: each
 * clones it through ShallowCopyWith and sets one field on the clone. Equality needs the same
 * runtime type and compares the three fields with MemberwiseSingleObjectComparer. The hash code is
 * computed once and then cached.
 */
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core;

[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class TextStyle : IEquatable<TextStyle?>
{
    [DataMember(Name = "Font")] private FontSettings _Font;
    [DataMember(Name = "Color")] private Color4 _Color;
    [DataMember(Name = "Mode")] private TextMode _Mode;

    /// <summary>
    /// The constructors chain to their defaults: a Consolas font at size 1.0, opaque black, and
    /// single-sided mode.
    /// </summary>
    public TextStyle() : this(new FontSettings("Consolas", 1.0)) { }
    public TextStyle(FontSettings font) : this(font, new Color4(0, 0, 0, 1)) { }
    public TextStyle(FontSettings font, Color4 color) : this(font, color, TextMode.SingleSided) { }
    public TextStyle(FontSettings font, Color4 color, TextMode mode)
    {
        _Font = font;
        _Color = color;
        _Mode = mode;
    }

    private TextStyle ShallowCopyWith(Action<TextStyle> action)
    {
        var copy = (TextStyle)MemberwiseClone();
        // MemberwiseClone also copies the cached hash, so the cache is cleared before the field
        // change; otherwise the copy would report the original's hash.
        copy._hashCodeCache = null;
        action(copy);
        return copy;
    }

    public FontSettings Font => _Font;
    public TextStyle WithFont(FontSettings value) => ShallowCopyWith(copy => copy._Font = value);
    public Color4 Color => _Color;
    public TextStyle WithColor(Color4 value) => ShallowCopyWith(copy => copy._Color = value);
    public TextMode Mode => _Mode;
    public TextStyle WithMode(TextMode value) => ShallowCopyWith(copy => copy._Mode = value);

    public override string ToString() => $"{Font}, {Color}, {Mode}";

    public override bool Equals(object? other)
    {
        // The GetType check keeps an instance of a derived type from comparing equal to a base
        // instance.
        return ReferenceEquals(this, other) || (other is not null && GetType() == other.GetType() && Equals((TextStyle?)other));
    }

    public bool Equals(TextStyle? other)
    {
        if (other is null)
            return false;

        var comparer = new MemberwiseSingleObjectComparer();

        if (!comparer.Equals(_Font, other._Font)) return false;
        if (!comparer.Equals(_Color, other._Color)) return false;
        if (!comparer.Equals(_Mode, other._Mode)) return false;

        return true;
    }

    private int? _hashCodeCache;

    public override int GetHashCode()
    {
        if (_hashCodeCache.HasValue)
            return _hashCodeCache.Value;

        _hashCodeCache = HashCodeCreator.Create(_Font?.GetHashCode() ?? 0, _Color?.GetHashCode() ?? 0, _Mode.GetHashCode());
        return _hashCodeCache.Value;
    }
}
