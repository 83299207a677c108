/*
 * Pairs an optional viewpoint with optional display settings as one immutable value, serialized
 * under the member names Viewpoint and DisplaySettings. Equality compares the two parts member by
 * member, and the hash combines each part's own hash code.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;
using Valrefen.Core;

namespace Valrefen.Helios;

/// <summary>
/// A saved view of annual daylight results: where it looks from and how the results show.
/// </summary>
[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class AnnualDaylightViewSettings : IEquatable<AnnualDaylightViewSettings>
{
    [DataMember(Name = "Viewpoint")]
    Viewpoint? _Viewpoint;
    [DataMember(Name = "DisplaySettings")]
    AnnualDaylightResultsDisplaySettings? _DisplaySettings;

    /// <summary>
    /// Leaves both parts null.
    /// </summary>
    public AnnualDaylightViewSettings()
        : this(null, null)
    {
    }

    public AnnualDaylightViewSettings(Viewpoint? viewpoint, AnnualDaylightResultsDisplaySettings? displaySettings)
    {
        _Viewpoint = viewpoint;
        _DisplaySettings = displaySettings;
    }

    public Viewpoint? Viewpoint => _Viewpoint;

    public AnnualDaylightResultsDisplaySettings? DisplaySettings => _DisplaySettings;

    public bool Equals(AnnualDaylightViewSettings? other)
    {
        if (ReferenceEquals(this, other))
            return true;
        if (other is null)
            return false;

        // Each part goes through this comparer rather than its own Equals, so equality follows
        // that comparer's member rules.
        var comparer = new MemberwiseSingleObjectComparer();
        return comparer.Equals(_Viewpoint, other._Viewpoint)
            && comparer.Equals(_DisplaySettings, other._DisplaySettings);
    }

    public override bool Equals(object? obj) => Equals(obj as AnnualDaylightViewSettings);

    /// <summary>
    /// A missing part contributes 0 to the combined hash.
    /// </summary>
    public override int GetHashCode() => HashCodeCreator.Create(new[] { _Viewpoint?.GetHashCode() ?? 0, _DisplaySettings?.GetHashCode() ?? 0 });
}
