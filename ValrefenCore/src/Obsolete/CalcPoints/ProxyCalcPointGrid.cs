/*
 * Receives the per-mode results of a calculation point grid: for each of Default, Daylighting and
 * Emergency it keeps a calculation id, a status and a UTC time. CalculationId, Status and
 * CalculatedUtc route reads and writes to the slot selected by Mode. ClearResults resets all three
 * slots together. The members without DataMember are not filled by deserialization.
 */
using System;
using System.Linq;
using System.Runtime.Serialization;
using System.Collections.Generic;
using Valrefen.Core.CalcPoints;

namespace Valrefen.Core.Obsolete.CalcPoints;


// The purpose of this shell class is to deserialize into, not to be used in running programs
[DataContract(Namespace = "")]
public class ProxyCalcPointGrid : ICalcPointsEntity
{
    [DataMember]
    public String Id
    { get; set; }
    [DataMember]
    public String Name
    { get; set; }
    [DataMember]
    public CalcPointsMode Mode
    { get; set; }
    [DataMember]
    public bool Enabled
    { get; set; }
    /// <summary>
    /// With no setter or initializer this always reads false.
    /// </summary>
    public bool HasCalcPoints { get; }

    /// <summary>
    /// Example: with Mode Emergency, setting "c1" stores it in EmergencyCalculationId; in any mode
    /// other than the three listed, reading gives null and writing is ignored.
    /// </summary>
    public string CalculationId {
        get {
            switch (Mode) {
                default:
                    return null;

                case CalcPointsMode.Default:
                    return DefaultCalculationId;

                case CalcPointsMode.Daylighting:
                    return DaylightingCalculationId;

                case CalcPointsMode.Emergency:
                    return EmergencyCalculationId;
            }
        }
        set {
            switch (Mode) {
                default:
                    return;

                case CalcPointsMode.Default:
                    DefaultCalculationId = value;
                    return;

                case CalcPointsMode.Daylighting:
                    DaylightingCalculationId = value;
                    return;

                case CalcPointsMode.Emergency:
                    EmergencyCalculationId = value;
                    return;
            }
        }
    }

    /// <summary>
    /// The three ids go through WhereNotNullValrefen in the order Default, Daylighting, Emergency,
    /// and the result is returned as a new list.
    /// </summary>
    public List<string> GetAllCalculationIds() {
        return new List<string?> { DefaultCalculationId, DaylightingCalculationId, EmergencyCalculationId }.WhereNotNullValrefen().ToList();
    }

    [DataMember]
    public string? DefaultCalculationId
    { get; set; }
    [DataMember]
    public string? EmergencyCalculationId
    { get; set; }
    [DataMember]
    public string? DaylightingCalculationId
    { get; set; }

    /// <summary>
    /// Follows the same routing as CalculationId; an unlisted mode reads None and ignores writes.
    /// </summary>
    public CalcPointsStatus Status {
        get {
            switch (Mode) {
                default:
                    return CalcPointsStatus.None;

                case CalcPointsMode.Default:
                    return DefaultStatus;

                case CalcPointsMode.Daylighting:
                    return DaylightingStatus;

                case CalcPointsMode.Emergency:
                    return EmergencyStatus;
            }
        }
        set {
            switch (Mode) {
                default:
                    return;

                case CalcPointsMode.Default:
                    DefaultStatus = value;
                    return;

                case CalcPointsMode.Daylighting:
                    DaylightingStatus = value;
                    return;

                case CalcPointsMode.Emergency:
                    EmergencyStatus = value;
                    return;
            }
        }
    }

    [DataMember]
    public CalcPointsStatus DefaultStatus
    { get; set; }

    [DataMember]
    public CalcPointsStatus EmergencyStatus
    { get; set; }

    [DataMember]
    public CalcPointsStatus DaylightingStatus
    { get; set; }

    /// <summary>
    /// Follows the same routing; an unlisted mode reads null and ignores writes.
    /// </summary>
    public DateTime? CalculatedUtc {
        get {
            switch (Mode) {
                default:
                    return null;

                case CalcPointsMode.Default:
                    return DefaultCalculatedUtc;

                case CalcPointsMode.Daylighting:
                    return DaylightingCalculatedUtc;

                case CalcPointsMode.Emergency:
                    return EmergencyCalculatedUtc;
            }
        }
        set {
            switch (Mode) {
                default:
                    return;

                case CalcPointsMode.Default:
                    DefaultCalculatedUtc = value;
                    return;

                case CalcPointsMode.Daylighting:
                    DaylightingCalculatedUtc = value;
                    return;

                case CalcPointsMode.Emergency:
                    EmergencyCalculatedUtc = value;
                    return;
            }
        }
    }

    public DateTime? CalculatedLocal {
        get { return CalculateCalulatedLocal(); }
    }

    private DateTime? CalculateCalulatedLocal() {
        // Converts the current mode's UTC time to the machine's local zone; ConvertTimeFromUtc
        // throws if the stored DateTime has Kind Local.
        return CalculatedUtc == null ? null : (DateTime?)TimeZoneInfo.ConvertTimeFromUtc(CalculatedUtc.Value, TimeZoneInfo.Local);
    }

    [DataMember]
    public DateTime? DefaultCalculatedUtc { get; set; }
    [DataMember]
    public DateTime? EmergencyCalculatedUtc { get; set; }
    [DataMember]
    public DateTime? DaylightingCalculatedUtc { get; set; }

    /// <summary>
    /// Resets all three modes regardless of Mode, while Mode, Enabled and the settings below keep
    /// their values.
    /// </summary>
    public void ClearResults() {
        // Delete calculation results
        DefaultCalcPoints = null;
        DaylightingCalcPoints = null;
        EmergencyCalcPoints = null;

        // Clear calculation ids
        DefaultCalculationId = null;
        DaylightingCalculationId = null;
        EmergencyCalculationId = null;

        // Status management
        DefaultStatus = CalcPointsStatus.None;
        DaylightingStatus = CalcPointsStatus.None;
        EmergencyStatus = CalcPointsStatus.None;

        // Clear calc timestamps
        DefaultCalculatedUtc = null;
        DaylightingCalculatedUtc = null;
        EmergencyCalculatedUtc = null;
    }
    /// <summary>
    /// This property and every member below have no DataMember, so after deserialization they hold
    /// their defaults.
    /// </summary>
    public CalcPointSet CalcPoints { get; set; }

    public CalcPointSet DefaultCalcPoints { get; set; }
    public CalcPointSet EmergencyCalcPoints { get; set; }
    public CalcPointSet DaylightingCalcPoints { get; set; }

    public bool DaylightExterior { get; set; }

    public string? DaylightingConditionStamp { get; set; }
    /// <summary>
    /// Get-only with no initializer, so this and the other get-only members below always read their
    /// default value.
    /// </summary>
    public string? DaylightingConditionStampText { get; }

    public string? DaylightingSiteStamp { get; set; }
    public string? DaylightingSiteStampText { get; }

    public MeterAimingMode MeterAiming { get; set; }

    public bool MeterAimingPointEnabled { get; set; }
    public double MeterAimingPointX { get; set; }
    public double MeterAimingPointY { get; set; }
    public double MeterAimingPointZ { get; set; }

    public bool MeterDirectionEnabled { get; set; }
    public bool MeterDirectionReadOnly { get; set; }
    public double MeterOrient { get; set; }
    public double MeterTilt { get; set; }

    public Metric Metric { get; set; }
    public double RangeMaximum { get; set; }
    public double RangeMinimum { get; set; }
    public string? StatusText { get; }
    public OrientTiltRollSpin? TextOrientation { get; }
    public double TextSize { get; }
}
