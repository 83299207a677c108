/*
 * Holds one immutable set of contour display options: a list of contour levels plus opacity,
 * label, line-width, color-scheme and visibility settings. Constructors chain down to the full
 * one, filling in defaults on the way. Every later change goes through a With method that clones
 * the object, edits the clone and returns it. The DataContract serializer reads and writes the
 * same private fields, with the contour list routed through an array property. Equality compares
 * all ten stored values, and the hash code is computed once and cached per instance.
 */
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;

using Valrefen.Core.CalcPoints;

#pragma warning disable IDE0090

namespace Valrefen.Core;

/// <summary>
/// After construction, fields are written only on clones made by ShallowCopyWith or by the
/// serializer.
/// </summary>
[DataContract(Namespace = "")]
[ImmutableObject(true)]
public class ContourStyle : IEquatable<ContourStyle>
{
    /// <summary>
    /// Backing list of contour levels. Replacing it through WithContourSettings leaves the original
    /// instance's array untouched.
    /// </summary>
    private ImmutableArray<ContourSettings> _ContourSettings;
    // Stored as a plain array: the DataContract serializer can't fill an ImmutableArray.
    [DataMember(Name = "ContourSettings")]
    private ContourSettings[] _ContourSettingsArray { get => _ContourSettings.ToArray(); set => _ContourSettings = value.ToImmutableArray(); }
    [DataMember(Name = "IsolineOpacity")]
    private double _IsolineOpacity;
    [DataMember(Name = "SpatialMapOpacity")]
    private double _SpatialMapOpacity;
    [DataMember(Name = "LabelDensity")]
    private double _LabelDensity;
    [DataMember(Name = "LabelSize")]
    private double _LabelSize;
    [DataMember(Name = "LabelVisible")]
    private bool _LabelVisible;
    [DataMember(Name = "LineWidth")]
    private double _LineWidth;
    [DataMember(Name = "SmartColorScheme")]
    private int _SmartColorScheme;
    [DataMember(Name = "IsolineVisible")]
    private bool _IsolineVisible;
    [DataMember(Name = "SpatialMapVisible")]
    private bool _SpatialMapVisible;

    /// <summary>
    /// Not a DataMember, so it is never serialized; null means the hash has not yet been computed
    /// for this instance.
    /// </summary>
    private int? _hashCodeCache;

    public ContourStyle() : this(contourSettings: null)
    {
    }

    /// <summary>
    /// Defaults are smart color scheme 0, isolines shown and the spatial map hidden. The full
    /// constructor may still raise the scheme to 1 when there are two or fewer levels.
    /// </summary>
    public ContourStyle(IEnumerable<ContourSettings>? contourSettings) : this(contourSettings, 0, true, false)
    {
    }

    /// <summary>
    /// Fills the display defaults in parameter order: isoline opacity 1, spatial map opacity 0.5,
    /// label density 2, label size 1, labels visible and line width 2.
    /// </summary>
    public ContourStyle(
        IEnumerable<ContourSettings>? contourSettings,
        int smartColorScheme,
        bool isolineVisible,
        bool spatialMapVisible)
        : this(
              contourSettings,
              1,
              0.5,
              2,
              1,
              true,
              2,
              smartColorScheme,
              isolineVisible,
              spatialMapVisible)
    {
    }

    public ContourStyle(IEnumerable<ContourSettings>? contourSettings,
        double isolineOpacity,
        double spatialMapOpacity,
        double labelDensity,
        double labelSize,
        bool labelVisible,
        double width,
        int smartColorScheme,
        bool isolineVisible,
        bool spatialMapVisible)
    {
        _ContourSettings = contourSettings.EmptyIfNullValrefen().ToImmutableArray();

        _IsolineOpacity = isolineOpacity;
        _SpatialMapOpacity = spatialMapOpacity;
        _LabelDensity = labelDensity;
        _LabelSize = labelSize;
        _LabelVisible = labelVisible;
        _LineWidth = width;
        // A requested scheme of 0 becomes 1 when there are at most two levels. Two levels with
        // scheme 0 give 1, three levels with scheme 0 keep 0, and any nonzero scheme is kept as
        // given. WithSmartColorScheme does not apply this rule.
        _SmartColorScheme = smartColorScheme == 0 && _ContourSettings.Count() <= 2 ? 1 : smartColorScheme;
        _IsolineVisible = isolineVisible;
        _SpatialMapVisible = spatialMapVisible;
    }

    /// <summary>
    /// Every With method goes through here. The action edits only the clone, so the instance it was
    /// called on keeps its values and its cached hash.
    /// </summary>
    private ContourStyle ShallowCopyWith(Action<ContourStyle> action)
    {
        // MemberwiseClone copies field values only, so the copy shares the same immutable contour
        // array; the cached hash code is cleared because the copy's fields may differ.
        ContourStyle copy = (ContourStyle)MemberwiseClone();
        copy._hashCodeCache = null;
        action(copy);
        return copy;
    }

    #region Properties

    public ImmutableArray<ContourSettings> ContourSettings => _ContourSettings;

    public ContourStyle WithContourSettings(ImmutableArray<ContourSettings> value)
    {
        return ShallowCopyWith(copy => copy._ContourSettings = value);
    }

    /// <summary>
    /// Only enabled levels take part, and each color's alpha is replaced with the given opacity.
    /// Values and colors come from two separate passes over the same filtered sequence, so they
    /// stay paired in stored order. With no enabled levels, both sequences are empty.
    /// </summary>
    public ValueColorMap CreateColorMap(double opacity)
    {
        var enabledSettings = ContourSettings
                            .Where(s => s.Enabled);
        var values = enabledSettings
                    .Select(s => s.Value);
        var colors = enabledSettings
                    .Select(s => s.Color.WithA(opacity));
        return new(values, colors);
    }

    /// <summary>
    /// Counts enabled levels only: five levels with one enabled give false, and two enabled give
    /// true.
    /// </summary>
    public bool IsValidForSpatialMaps => ContourSettings.Count(s => s.Enabled) >= 2;

    public double IsolineOpacity => _IsolineOpacity;

    public ContourStyle WithIsolineOpacity(double value)
    {
        return ShallowCopyWith(copy => copy._IsolineOpacity = value);
    }

    public double SpatialMapOpacity => _SpatialMapOpacity;

    public ContourStyle WithSpatialMapOpacity(double value)
    {
        return ShallowCopyWith(copy => copy._SpatialMapOpacity = value);
    }

    public double LabelDensity => _LabelDensity;

    public ContourStyle WithLabelDensity(double value)
    {
        return ShallowCopyWith(copy => copy._LabelDensity = value);
    }

    public double LabelSize => _LabelSize;

    public ContourStyle WithLabelSize(double value)
    {
        return ShallowCopyWith(copy => copy._LabelSize = value);
    }

    public bool LabelVisible => _LabelVisible;

    public ContourStyle WithLabelVisible(bool value)
    {
        return ShallowCopyWith(copy => copy._LabelVisible = value);
    }

    public double LineWidth => _LineWidth;

    /// <summary>
    /// Sets the value exposed as LineWidth.
    /// </summary>
    public ContourStyle WithWidth(double value)
    {
        return ShallowCopyWith(copy => copy._LineWidth = value);
    }

    public int SmartColorScheme => _SmartColorScheme;

    public ContourStyle WithSmartColorScheme(int value)
    {
        return ShallowCopyWith(copy => copy._SmartColorScheme = value);
    }

    public bool IsolineVisible => _IsolineVisible;

    public ContourStyle WithIsolineVisible(bool value)
    {
        return ShallowCopyWith(copy => copy._IsolineVisible = value);
    }

    public bool SpatialMapVisible => _SpatialMapVisible;
    public ContourStyle WithSpatialMapVisible(bool value)
    {
        return ShallowCopyWith(copy => copy._SpatialMapVisible = value);
    }

    #endregion

    #region Equality

    /// <summary>
    /// The exact type check means a subclass instance never equals a base instance, even when every
    /// field matches.
    /// </summary>
    public override bool Equals(object? other)
    {
        if (ReferenceEquals(this, other))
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
        return Equals((ContourStyle)other);
    }

    /// <summary>
    /// Compares the contour list first, then each scalar field, and returns false at the first
    /// difference.
    /// </summary>
    public bool Equals(ContourStyle? other)
    {
        if (other is null)
        {
            return false;
        }
        var objectComparer = new MemberwiseSingleObjectComparer();
        if (!objectComparer.Equals(_ContourSettings, other._ContourSettings))
        {
            return false;
        }
        if (!objectComparer.Equals(_IsolineOpacity, other._IsolineOpacity))
        {
            return false;
        }
        if (!objectComparer.Equals(_SpatialMapOpacity, other._SpatialMapOpacity))
        {
            return false;
        }
        if (!objectComparer.Equals(_LabelDensity, other._LabelDensity))
        {
            return false;
        }
        if (!objectComparer.Equals(_LabelSize, other._LabelSize))
        {
            return false;
        }
        if (!objectComparer.Equals(_LabelVisible, other._LabelVisible))
        {
            return false;
        }
        if (!objectComparer.Equals(_LineWidth, other._LineWidth))
        {
            return false;
        }
        if (!objectComparer.Equals(_SmartColorScheme, other._SmartColorScheme))
        {
            return false;
        }
        if (!objectComparer.Equals(_IsolineVisible, other._IsolineVisible))
        {
            return false;
        }
        if (!objectComparer.Equals(_SpatialMapVisible, other._SpatialMapVisible))
        {
            return false;
        }
        return true;
    }

    /// <summary>
    /// The contour list is left out of the hash, so styles that differ only in their levels share a
    /// hash code. Equal styles still agree, because every hashed field is also compared in Equals.
    /// The cache stays valid because fields change only on clones, and ShallowCopyWith clears the
    /// clone's cache.
    /// </summary>
    public override int GetHashCode()
    {
        if (_hashCodeCache is not null)
        {
            return (int)_hashCodeCache;
        }
        _hashCodeCache = HashCodeCreator.Create(
                _IsolineOpacity.GetHashCode(),
                _SpatialMapOpacity.GetHashCode(),
                _LabelDensity.GetHashCode(),
                _LabelSize.GetHashCode(),
                _LabelVisible.GetHashCode(),
                _LineWidth.GetHashCode(),
                _SmartColorScheme.GetHashCode(),
                _IsolineVisible.GetHashCode(),
                _SpatialMapVisible.GetHashCode());
        return (int)_hashCodeCache;
    }

    #endregion
}
