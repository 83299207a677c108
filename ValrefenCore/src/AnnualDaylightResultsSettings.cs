/*
 * Immutable settings that pair an identifier and display name with annual daylight metric
 * settings, a yearly occupancy schedule and a factory-default flag, all serialized through data
 * contracts. A set of static presets is built once and gathered into Defaults, keyed by Id. The
 * With methods never change the instance they are called on: they return either the same instance
 * or a shallow memberwise copy with one field replaced. Equality compares all five serialized
 * fields through a memberwise comparer, and the hash over those same fields is computed on first
 * use and cached per instance.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core;

#region Valrefen Core

[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class AnnualDaylightResultsSettings : IEquatable<AnnualDaylightResultsSettings>
{
    /// <summary>
    /// Passes nulls through to the main constructor, which turns id and name into empty strings via
    /// EmptyIfNull and stores null metric settings and schedule as given.
    /// </summary>
    private AnnualDaylightResultsSettings() : this(
                                                    null,
                                                    null
                                                ) { }

    /// <summary>
    /// Uses a fresh default metric settings object and the always-occupied schedule; FactoryDefault
    /// keeps its default of false.
    /// </summary>
    public AnnualDaylightResultsSettings(string id, string name)
        : this(
            id,
            name,
            new(),
            YearlySchedule.AlwaysOccupied
        ) { }

    public AnnualDaylightResultsSettings(
        string id,
        string name,
        AnnualDaylightMetricSettings metricSettings,
        YearlySchedule occupancySchedule
    )
    {
        // Only the strings are normalized here; the metric settings and the schedule references
        // are stored as passed, including null.
        _Id = id.EmptyIfNull();
        _Name = name.EmptyIfNull();
        _MetricSettings = metricSettings;
        _OccupancySchedule = occupancySchedule;
    }

    /// <summary>
    /// Each preset is built and then copied by WithFactoryDefault(true), so the stored instance
    /// carries the flag and the intermediate instance is discarded.
    /// </summary>
    public static AnnualDaylightResultsSettings AlwaysOccupied { get; } =
        new AnnualDaylightResultsSettings(
            "3CE4E55E-F66D-4FE7-8961-A2C22669FC44",
            "<Always Occupied>",
            AnnualDaylightMetricSettings.IES_LM_83_2012,
            YearlySchedule.AlwaysOccupied
        ).WithFactoryDefault(true);

    public static AnnualDaylightResultsSettings CommonOffice { get; } =
        new AnnualDaylightResultsSettings(
            "F83EECE0-0F34-4FA5-94B6-64D442FB36E3",
            "<Common Office>",
            AnnualDaylightMetricSettings.IES_LM_83_2012,
            YearlySchedule.CommonOffice
        ).WithFactoryDefault(true);

    public static AnnualDaylightResultsSettings IES_LM_83_2012 { get; } =
        new AnnualDaylightResultsSettings(
            "B69DEA93-BFA2-415A-93B5-A261B665718A",
            "<IES LM-83-2012>",
            AnnualDaylightMetricSettings.IES_LM_83_2012,
            YearlySchedule.IES_LM_83_2012
        ).WithFactoryDefault(true);

    public static AnnualDaylightResultsSettings PSBP_2015 { get; } =
        new AnnualDaylightResultsSettings(
            "4F5AE26B-B145-4BC8-803D-193539F92D52",
            "<PSBP 2015>",
            AnnualDaylightMetricSettings.PSBP_2015,
            YearlySchedule.PSBP_2015
        ).WithFactoryDefault(true);

    public static AnnualDaylightResultsSettings LEED_V4_EQC7_OPTION1_55 { get; } =
        new AnnualDaylightResultsSettings(
            "1C415842-860E-44D4-80D6-DE74EADAB67B",
            "<LEED v4 EQc7 Option 1 (55%, 10%)>",
            AnnualDaylightMetricSettings.LEED_V4_EQC7_OPTION1_55,
            YearlySchedule.IES_LM_83_2012
        ).WithFactoryDefault(true);

    public static AnnualDaylightResultsSettings LEED_V4_EQC7_OPTION1_75 { get; } =
        new AnnualDaylightResultsSettings(
            "A85AE845-CAEE-4890-A646-FFEA7191CE8A",
            "<LEED v4 EQc7 Option 1 (75%, 10%)>",
            AnnualDaylightMetricSettings.LEED_V4_EQC7_OPTION1_75,
            YearlySchedule.IES_LM_83_2012
        ).WithFactoryDefault(true);

    public static AnnualDaylightResultsSettings LEED_V4_EQC7_OPTION1_90 { get; } =
        new AnnualDaylightResultsSettings(
            "980E6F00-8223-4B40-B105-E596ABB8354D",
            "<LEED v4 EQc7 Option 1 (90%, 10%)>",
            AnnualDaylightMetricSettings.LEED_V4_EQC7_OPTION1_90,
            YearlySchedule.IES_LM_83_2012
        ).WithFactoryDefault(true);

    /// <summary>
    /// Static initializers run in textual order, so this must stay below the presets it lists or it
    /// would capture nulls. ToImmutableDictionary throws on duplicate keys, so a new preset reusing
    /// an existing Id would make type initialization fail.
    /// </summary>
    public static ImmutableDictionary<string, AnnualDaylightResultsSettings> Defaults { get; } =
        ImmutableDictionary.ToImmutableDictionary(
            [
                AlwaysOccupied,
                CommonOffice,
                IES_LM_83_2012,
                PSBP_2015,
                LEED_V4_EQC7_OPTION1_55,
                LEED_V4_EQC7_OPTION1_75,
                LEED_V4_EQC7_OPTION1_90
            ],
            item => item.Id
        );

    [DataMember(Name = "Id")]
    private string _Id;

    public string Id
    {
        get { return _Id; }
    }

    /// <summary>
    /// Unlike the constructor, this stores the value without EmptyIfNull, so a null Id stays null.
    /// </summary>
    public AnnualDaylightResultsSettings WithId(string value)
    {
        return ShallowCopyWith(
            copy =>
            {
                copy._Id = value;
            }
        );
    }

    [DataMember(Name = "Name")]
    private string _Name;

    public string Name
    {
        get { return _Name; }
    }

    public AnnualDaylightResultsSettings WithName(string value)
    {
        return ShallowCopyWith(
            copy =>
            {
                copy._Name = value;
            }
        );
    }

    /// <summary>
    /// Returns the display name, which the constructors set to an empty string when null is passed.
    /// </summary>
    public override string ToString()
    {
        return Name;
    }

    [DataMember(Name = "MetricSettings")]
    private AnnualDaylightMetricSettings _MetricSettings;

    public AnnualDaylightMetricSettings MetricSettings
    {
        get { return _MetricSettings; }
    }

    /// <summary>
    /// Replaces the whole metric settings object; the other fields and the factory-default flag are
    /// carried over unchanged.
    /// </summary>
    public AnnualDaylightResultsSettings WithDaylightAutonomy(
        AnnualDaylightMetricSettings value
    )
    {
        return ShallowCopyWith(
            copy =>
            {
                copy._MetricSettings = value;
            }
        );
    }

    [DataMember(Name = "OccupancySchedule")]
    private YearlySchedule _OccupancySchedule;

    public YearlySchedule OccupancySchedule
    {
        get { return _OccupancySchedule; }
    }

    public AnnualDaylightResultsSettings WithOccupancySchedule(YearlySchedule value)
    {
        return ShallowCopyWith(
            copy =>
            {
                copy._OccupancySchedule = value;
            }
        );
    }

    /// <summary>
    /// Replaces the schedule only when the current one equals oldSchedule under object.Equals, and
    /// otherwise returns this same instance, so settings that use other schedules are left
    /// untouched.
    /// </summary>
    public AnnualDaylightResultsSettings WithOccupancySchedule(
        YearlySchedule oldSchedule,
        YearlySchedule newSchedule
    )
    {
        return object.Equals(this.OccupancySchedule, oldSchedule)
                   ? this.WithOccupancySchedule(newSchedule)
                   : this;
    }

    /// <summary>
    /// Pairs are applied in index order to the running value, so later pairs see earlier
    /// replacements. With old [A, B] and new [B, C], a setting on A becomes B at i = 0 and then C
    /// at i = 1. newSchedules needs at least as many items as oldSchedules, or indexing it past its
    /// end throws.
    /// </summary>
    public AnnualDaylightResultsSettings WithOccupancySchedule(
        IList<YearlySchedule> oldSchedules,
        IList<YearlySchedule> newSchedules
    )
    {
        var value = this;
        for (var i = 0;
             i < oldSchedules.Count;
             i++
            )
        {
            value = value.WithOccupancySchedule(oldSchedules[i], newSchedules[i]);
        }

        return value;
    }

    [DataMember(Name = "FactoryDefault")]
    private bool _FactoryDefault;

    public bool FactoryDefault
    {
        get { return _FactoryDefault; }
    }

    public AnnualDaylightResultsSettings WithFactoryDefault(bool value)
    {
        return ShallowCopyWith(
            copy =>
            {
                copy._FactoryDefault = value;
            }
        );
    }

    /// <summary>
    /// The copy is shallow, so the metric settings and schedule instances are shared with the
    /// source. _hashCodeCache is cleared on the copy, so its hash is computed from its own fields.
    /// </summary>
    private AnnualDaylightResultsSettings ShallowCopyWith(
        Action<AnnualDaylightResultsSettings> action
    )
    {
        AnnualDaylightResultsSettings copy =
            (AnnualDaylightResultsSettings)this.MemberwiseClone();
        copy._hashCodeCache = null;
        // The action runs on the copy before it is returned, so its field write is never seen
        // through any other reference.
        action.Invoke(copy);
        return copy;
    }

    #region Equality

    public override bool Equals(object other)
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

        return Equals((AnnualDaylightResultsSettings)other);
    }

    public bool Equals(AnnualDaylightResultsSettings other)
    {
        if (other is null)
        {
            return false;
        }

        var comparer = new MemberwiseSingleObjectComparer();

        // All five fields must match. Because FactoryDefault takes part, a preset and a copy of it
        // made with WithFactoryDefault(false) are not equal.
        if (!comparer.Equals(_Id, other._Id))
        {
            return false;
        }

        if (!comparer.Equals(_Name, other._Name))
        {
            return false;
        }

        if (!comparer.Equals(_MetricSettings, other._MetricSettings))
        {
            return false;
        }

        if (!comparer.Equals(_OccupancySchedule, other._OccupancySchedule))
        {
            return false;
        }

        if (!comparer.Equals(_FactoryDefault, other._FactoryDefault))
        {
            return false;
        }

        return true;
    }

    /// <summary>
    /// Null means the hash has not been computed yet. Once ShallowCopyWith returns, nothing writes
    /// to the fields, so a cached value stays valid for the life of the instance.
    /// </summary>
    private int? _hashCodeCache;

    public override int GetHashCode()
    {
        if (_hashCodeCache != null)
        {
            return (int)_hashCodeCache;
        }
        else
        {
            // Mixes the same five fields that Equals compares, with null references contributing
            // 0, so equal instances produce equal hashes.
            _hashCodeCache = HashCodeCreator.Create(
                _Id?.GetHashCode() ?? 0,
                _Name?.GetHashCode() ?? 0,
                _MetricSettings?.GetHashCode() ?? 0,
                _OccupancySchedule?.GetHashCode() ?? 0,
                _FactoryDefault.GetHashCode()
            );
            return (int)_hashCodeCache;
        }
    }

    #endregion
}

#endregion
