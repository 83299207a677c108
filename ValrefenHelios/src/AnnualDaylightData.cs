using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;
using Valrefen.Core;

namespace Valrefen.Helios;

/// <summary>
/// Represents a set of analysis results.
/// </summary>
[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class AnnualDaylightData : IEquatable<AnnualDaylightData>
{
    /// <summary>
    /// The data contract serializer writes these fields directly and runs no constructor. A stored
    /// file without ViewSettings therefore leaves the field null, not empty.
    /// </summary>
    [DataMember(Name = "Name")]
    string? _Name;
    [DataMember(Name = "ViewSettings")]
    ImmutableDictionary<string, AnnualDaylightViewSettings> _ViewSettings;
    /// <summary>
    /// Not a data member. It starts empty after construction, copying or deserialization, and the
    /// first GetHashCode call fills it.
    /// </summary>
    int? _hashCodeCache;

    /// <summary>
    /// Initializes a new instance of the <see cref="AnnualDaylightData"/> class.
    /// </summary>
    public AnnualDaylightData()
        : this(null, null)
    {
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="AnnualDaylightData"/> class.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <param name="viewSettings">View settings.</param>
    public AnnualDaylightData(
        string? name,
        IDictionary<string, AnnualDaylightViewSettings>? viewSettings
        )
    {
        _Name = name;
        // A null argument becomes an empty set. The input is copied, so later edits to the
        // caller's dictionary do not reach this instance.
        _ViewSettings = (viewSettings ?? new Dictionary<string, AnnualDaylightViewSettings>()).ToImmutableDictionary();
    }

    AnnualDaylightData ShallowCopyWith(Action<AnnualDaylightData> action)
    {
        var copy = (AnnualDaylightData)MemberwiseClone();
        // MemberwiseClone also copies the cached hash. Clearing it before the change keeps the
        // copy from reporting the source's hash.
        copy._hashCodeCache = null;
        action(copy);
        return copy;
    }

    /// <summary>
    /// Gets the name.
    /// </summary>
    public string? Name => _Name;

    /// <summary>
    /// Returns a copy with the given name.
    /// </summary>
    public AnnualDaylightData WithName(string? value)
        => ShallowCopyWith(copy => copy._Name = value);

    /// <summary>
    /// Gets the view settings.
    /// </summary>
    public ImmutableDictionary<string, AnnualDaylightViewSettings> ViewSettings => _ViewSettings;

    /// <summary>
    /// Returns a copy with the given view settings.
    /// </summary>
    public AnnualDaylightData WithViewSettings(ImmutableDictionary<string, AnnualDaylightViewSettings> value)
        => ShallowCopyWith(copy => copy._ViewSettings = value);

    /// <inheritdoc/>
    public bool Equals(AnnualDaylightData? other)
    {
        if (ReferenceEquals(this, other))
            return true;
        if (other is null)
            return false;

        var comparer = new MemberwiseSingleObjectComparer();
        return comparer.Equals(_Name, other._Name)
            && comparer.Equals(_ViewSettings, other._ViewSettings);
    }

    /// <inheritdoc/>
    public override bool Equals(object? obj) => Equals(obj as AnnualDaylightData);

    /// <inheritdoc/>
    public override int GetHashCode()
    {
        if (_hashCodeCache.HasValue)
            return _hashCodeCache.Value;

        // Only the name feeds the hash. Two instances that differ only in view settings share a
        // hash but still compare unequal.
        int hash = HashCodeCreator.Create(new[] { _Name?.GetHashCode() ?? 0 });
        _hashCodeCache = hash;
        return hash;
    }
}
