/*
 * Holds one contour's enabled flag, level value and colour as an immutable value that can be
 * serialized by data contract. Changes go through the With methods, which clone the instance and
 * set one field on the clone. Equality compares the three fields with a memberwise comparer. The
 * hash code is computed once per instance and cached, so every clone must clear that cache.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core;

/// <summary>
/// Immutable class to represent a single contour setting.
/// </summary>
[ImmutableObject(true)]
[TypeConverter(typeof(SerializableExpandableObjectConverter))]
[DataContract(Namespace = "")]
public class ContourSettings : IEquatable<ContourSettings>
{
    [DataMember(Name = nameof(Enabled))]
    private bool _Enabled;

    [DataMember(Name = nameof(Value))]
    private double _Value;

    [DataMember(Name = nameof(Color))]
    private Color4 _Color;

    public ContourSettings() : this(true, default, new Color4(0, 0, 0, 1))
    {
    }

    public ContourSettings(bool enabled, double value, Color4 color)
    {
        this._Enabled = enabled;
        this._Value = value;
        this._Color = color;
    }

    /// <summary>
    /// MemberwiseClone also copies hashCodeCache, so it is cleared before the action changes a
    /// field; otherwise the copy would return the original's stale hash.
    /// </summary>
    private ContourSettings ShallowCopyWith(Action<ContourSettings> action)
    {
        var copy = (ContourSettings)this.MemberwiseClone();
        copy.hashCodeCache = null;
        action(copy);
        return copy;
    }
    #region Properties

    public bool Enabled => this._Enabled;

    public ContourSettings WithEnabled(bool value) => this.ShallowCopyWith(copy => copy._Enabled = value);

    public double Value => this._Value;

    public ContourSettings WithValue(double value) => this.ShallowCopyWith(copy => copy._Value = value);

    public Color4 Color => this._Color;

    public ContourSettings WithColor(Color4 value) => this.ShallowCopyWith(copy => copy._Color = value);
    #endregion

    #region Methods

    /// <summary>
    /// Zip pairs values and colours by position and stops at the shorter sequence, so a map with 3
    /// values and 2 colours yields 2 enabled settings.
    /// </summary>
    public static List<ContourSettings> CreateContourSettings(ValueColorMap map) =>map.Values.Zip(map.Colors, (v, c) => new ContourSettings(true, v, c)).ToList();
    #endregion

    #region Overrides

    public override string ToString()
    {
        return $"{this.Enabled}, {this.Value}, {this.Color}";
    }

    public override bool Equals(object? other)
    {
        if (ReferenceEquals(this, other)) { return true; }
        if (other is null) { return false; }
        // Requiring the exact runtime type keeps a derived instance from comparing equal to a base
        // instance.
        if (this.GetType() != other.GetType()) { return false; }
        return this.Equals((ContourSettings)other);
    }

    public bool Equals(ContourSettings? other)
    {
        if (other is null) { return false; }

        var comparer = new MemberwiseSingleObjectComparer();

        if (!comparer.Equals(this._Enabled, other._Enabled)) { return false; }
        if (!comparer.Equals(this._Value, other._Value)) { return false; }
        if (!comparer.Equals(this._Color, other._Color)) { return false; }

        return true;
    }

    int? hashCodeCache;

    public override int GetHashCode()
    {
        // The cache stays valid because fields change only on a fresh clone whose cache was reset.
        if (this.hashCodeCache is not null) { return this.hashCodeCache!.Value; }

        this.hashCodeCache = HashCodeCreator.Create
        (
            this._Enabled.GetHashCode(),
            this._Value.GetHashCode(),
            this._Color?.GetHashCode() ?? 0
        );

        return this.hashCodeCache!.Value;
    }
    #endregion
}
