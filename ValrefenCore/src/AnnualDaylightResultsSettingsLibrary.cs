/*
 * Holds an immutable library of annual daylight results settings together with the yearly and
 * daily schedules they draw on. Every constructor funnels into the one taking three immutable hash
 * sets, which substitutes built-in models for any set that fails the emptiness check. The With
 * methods never mutate; each builds a new library through that same constructor, so the default
 * substitution applies to their input too. Equality compares the three sets in turn, and the hash
 * code is computed once and cached per instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.ComponentModel;
namespace Valrefen.Core
{
[ImmutableObject(true)]
[DataContract(Namespace = "")]
//Immutable |---| http://blogs.msdn.com/b/ericlippert/archive/2007/11/13/immutability-in-c-part-one-kinds-of-immutability.aspx
//Serializable |---| https://www.safaribooksonline.com/library/view/c-sharp-4-0/9781449320102/ch06s02.html
public class AnnualDaylightResultsSettingsLibrary : IEquatable<AnnualDaylightResultsSettingsLibrary>
{
    /// <summary>
    /// Serialized under the name "ResultsSettings"; the other two sets follow the same pattern with
    /// their own names.
    /// </summary>
    [DataMember(Name = "ResultsSettings")]
    private System.Collections.Immutable.ImmutableHashSet<AnnualDaylightResultsSettings> _ResultsSettings;
    [DataMember(Name = "YearlySchedules")]
    private System.Collections.Immutable.ImmutableHashSet<YearlySchedule> _YearlySchedules;
    [DataMember(Name = "DailySchedules")]
    private System.Collections.Immutable.ImmutableHashSet<DailySchedule> _DailySchedules;

    /// <summary>
    /// Null until the first GetHashCode call; it has no DataMember attribute, so it is not
    /// serialized.
    /// </summary>
    private int? _hashCodeCache = null;

    /// <summary>
    /// Passes three empty sequences so that the main constructor's default-filling branches supply
    /// every built-in model.
    /// </summary>
    public AnnualDaylightResultsSettingsLibrary() : this(Enumerable.Empty<AnnualDaylightResultsSettings>(), Enumerable.Empty<YearlySchedule>(), Enumerable.Empty<DailySchedule>()) { }
    /// <summary>
    /// Converts each sequence to an immutable hash set, which drops elements that are equal under
    /// the element type's default comparer.
    /// </summary>
    public AnnualDaylightResultsSettingsLibrary(IEnumerable<AnnualDaylightResultsSettings> resultsSettings, IEnumerable<YearlySchedule> yearlySchedules, IEnumerable<DailySchedule> dailySchedules) : this(System.Collections.Immutable.ImmutableHashSet.ToImmutableHashSet(resultsSettings), System.Collections.Immutable.ImmutableHashSet.ToImmutableHashSet(yearlySchedules), System.Collections.Immutable.ImmutableHashSet.ToImmutableHashSet(dailySchedules)) { }
    /// <summary>
    /// The three sets are checked independently, so callers can supply their own results settings
    /// and still get the built-in schedules.
    /// </summary>
    public AnnualDaylightResultsSettingsLibrary(System.Collections.Immutable.ImmutableHashSet<AnnualDaylightResultsSettings> resultsSettings, System.Collections.Immutable.ImmutableHashSet<YearlySchedule> yearlySchedules, System.Collections.Immutable.ImmutableHashSet<DailySchedule> dailySchedules)
    {
        //add mandotary built in models:
        if (resultsSettings.IsNullOrEmptyValrefen())
        {
            // Built-in results settings used when the caller gives none.
            resultsSettings = System.Collections.Immutable.ImmutableHashSet.ToImmutableHashSet(new[]
            {
                Core.AnnualDaylightResultsSettings.AlwaysOccupied,
                Core.AnnualDaylightResultsSettings.CommonOffice,
                Core.AnnualDaylightResultsSettings.IES_LM_83_2012,
                Core.AnnualDaylightResultsSettings.PSBP_2015,
                Core.AnnualDaylightResultsSettings.LEED_V4_EQC7_OPTION1_55,
                Core.AnnualDaylightResultsSettings.LEED_V4_EQC7_OPTION1_75,
                Core.AnnualDaylightResultsSettings.LEED_V4_EQC7_OPTION1_90,
            });
        }
        if (yearlySchedules.IsNullOrEmptyValrefen())
        {
            // Built-in yearly schedules; four are listed here, against seven results settings
            // above.
            yearlySchedules = System.Collections.Immutable.ImmutableHashSet.ToImmutableHashSet(new[]
            {
                Core.YearlySchedule.AlwaysOccupied,
                Core.YearlySchedule.CommonOffice,
                Core.YearlySchedule.IES_LM_83_2012,
                Core.YearlySchedule.PSBP_2015
            });
        }
        if (dailySchedules.IsNullOrEmptyValrefen())
        {
            // Built-in daily schedules, including both Always and Never.
            dailySchedules = System.Collections.Immutable.ImmutableHashSet.ToImmutableHashSet(new[]
            {
                DailySchedule.Always,
                DailySchedule.Never,
                DailySchedule.CommonOffice,
                DailySchedule.IES_LM_83_2012,
                DailySchedule.PSBP_2015,
            });
        }

        //ImmutableHashSet<T> always has unique elements.
        _ResultsSettings = System.Collections.Immutable.ImmutableHashSet.ToImmutableHashSet(resultsSettings);
        _YearlySchedules = System.Collections.Immutable.ImmutableHashSet.ToImmutableHashSet(yearlySchedules);
        _DailySchedules = System.Collections.Immutable.ImmutableHashSet.ToImmutableHashSet(dailySchedules);
    }

    /// <summary>
    /// Returns the stored set itself; it is immutable, so callers cannot change this library
    /// through it.
    /// </summary>
    public System.Collections.Immutable.ImmutableHashSet<AnnualDaylightResultsSettings> ResultsSettings { get { return _ResultsSettings; } }
    /// <summary>
    /// Keeps the current schedules; passing a set that fails the emptiness check brings back the
    /// built-in results settings rather than an empty library.
    /// </summary>
    public AnnualDaylightResultsSettingsLibrary WithResultsSettings(System.Collections.Immutable.ImmutableHashSet<AnnualDaylightResultsSettings> resultsSettings) { return new AnnualDaylightResultsSettingsLibrary(resultsSettings, this.YearlySchedules, this.DailySchedules); }

    public System.Collections.Immutable.ImmutableHashSet<YearlySchedule> YearlySchedules { get { return _YearlySchedules; } }
    public AnnualDaylightResultsSettingsLibrary WithYearlySchedules(System.Collections.Immutable.ImmutableHashSet<YearlySchedule> yearlySchedules) { return new AnnualDaylightResultsSettingsLibrary(this.ResultsSettings, yearlySchedules, this.DailySchedules); }

    public System.Collections.Immutable.ImmutableHashSet<DailySchedule> DailySchedules { get { return _DailySchedules; } }
    public AnnualDaylightResultsSettingsLibrary WithDailySchedules(System.Collections.Immutable.ImmutableHashSet<DailySchedule> dailySchedules) { return new AnnualDaylightResultsSettingsLibrary(this.ResultsSettings, this.YearlySchedules, dailySchedules); }

    #region IEquatable<AnnualDaylightResultsSettingsLibrary> Members

    public override bool Equals(object other)
    {
        // Same reference is equal without comparing any sets.
        if ((object)this == other)

        {
            return true;
        }
        else if (other == null)
        {
            return false;
        }
        else if (this.GetType() != other.GetType())
        {
            return false;
        }
        else
        {
            return this.Equals((AnnualDaylightResultsSettingsLibrary)other);
        }
    }

    public bool Equals(AnnualDaylightResultsSettingsLibrary other)
    {
        if (other == null)
        {
            return false;
        }

        // A fresh comparer is created for each call.
        var gis = new MemberwiseSingleObjectComparer();
        // The sets are compared in order: results settings, yearly schedules, daily schedules; the
        // first mismatch returns false without checking the rest.
        if (!gis.Equals(this._ResultsSettings, other._ResultsSettings))
        {
            return false;
        }
        if (!gis.Equals(this._YearlySchedules, other._YearlySchedules))
        {
            return false;
        }
        if (!gis.Equals(this._DailySchedules, other._DailySchedules))
        {
            return false;
        }
        return true;
    }

    public override int GetHashCode()
    {
        // Computed on first call and reused afterwards, which holds because the fields are never
        // reassigned after construction.
        if (!_hashCodeCache.HasValue)
        {
            // The value comes from the constant 0 alone, so every instance of this type gets the
            // same hash code.
            _hashCodeCache = HashCodeCreator.Create(
                0);
        }
        return _hashCodeCache.Value;
    }
    #endregion

}
}
