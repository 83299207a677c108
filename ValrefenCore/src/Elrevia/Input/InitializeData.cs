/*
 * Holds four string settings as an immutable value that is serialized through its private fields
 * and compared by content. Each With method goes through ShallowCopyWith: it clones the instance,
 * clears the cached hash, and sets one field on the clone, leaving the original untouched.
 * Equality and hashing read the same four fields.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.Elrevia.Input;

[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class InitializeData : IEquatable<InitializeData>
{
    public InitializeData(string inputUrl, string baseUrl, string inputMode, string instanceKey)
    {
        _InputUrl = inputUrl;
        _BaseUrl = baseUrl;
        _InputMode = inputMode;
        _InstanceKey = instanceKey;
    }

    /// <summary>
    /// The hash cache is cleared before the action runs. Otherwise the clone would keep the
    /// source's cached hash, and because GetHashCode only computes when the cache is null, it would
    /// keep returning that value after the field changed.
    /// </summary>
    private InitializeData ShallowCopyWith(Action<InitializeData> action)
    {
        var other = (InitializeData)MemberwiseClone();
        other._hashCodeCache = null;
        action.Invoke(other);
        return other;
    }

    #region InputUrl

    /// <summary>
    /// DataMember is placed on the private field, so the serializer reads and writes the field
    /// under this name and never goes through the read-only property.
    /// </summary>
    [DataMember(Name = "InputUrl")]
    private string _InputUrl;

    public string InputUrl => _InputUrl;

    public InitializeData WithInputUrl(string value) =>
        ShallowCopyWith(copy => copy._InputUrl = value);

    #endregion

    #region BaseUrl

    [DataMember(Name = "BaseUrl")]
    private string _BaseUrl;

    public string BaseUrl => _BaseUrl;

    public InitializeData WithBaseUrl(string value) =>
        ShallowCopyWith(copy => copy._BaseUrl = value);

    #endregion

    #region InputMode

    [DataMember(Name = "InputMode")]
    private string _InputMode;

    public string InputMode => _InputMode;

    public InitializeData WithInputMode(string value) =>
        ShallowCopyWith(copy => copy._InputMode = value);

    #endregion

    #region InstanceKey

    [DataMember(Name = "InstanceKey")]
    private string _InstanceKey;

    public string InstanceKey => _InstanceKey;

    public InitializeData WithInstanceKey(string value) =>
        ShallowCopyWith(copy => copy._InstanceKey = value);

    #endregion

    public override bool Equals(object other)
    {
        if (ReferenceEquals(this, other)) return true;
        if (other is null) return false;
        // Comparing exact runtime types makes a subclass instance unequal to a base instance even
        // when all four fields match.
        if (GetType() != other.GetType()) return false;
        return Equals((InitializeData)other);
    }

    public bool Equals(InitializeData other)
    {
        if (other is null) return false;

        var comparer = new MemberwiseSingleObjectComparer();
        if (!comparer.Equals(_InputUrl, other._InputUrl)) return false;
        if (!comparer.Equals(_BaseUrl, other._BaseUrl)) return false;
        if (!comparer.Equals(_InputMode, other._InputMode)) return false;
        if (!comparer.Equals(_InstanceKey, other._InstanceKey)) return false;

        return true;
    }

    private int? _hashCodeCache;

    public override int GetHashCode()
    {
        // The hash is computed on the first call and stored for later calls; a null field
        // contributes 0.
        return (_hashCodeCache ??=
            HashCodeCreator.Create(
                _InputUrl?.GetHashCode() ?? 0,
                _BaseUrl?.GetHashCode() ?? 0,
                _InputMode?.GetHashCode() ?? 0,
                _InstanceKey?.GetHashCode() ?? 0
            ));
    }
}
