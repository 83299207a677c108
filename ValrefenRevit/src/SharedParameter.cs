/*
 * An int-backed enum gives every shared field a fixed numeric identity, in groups: view settings,
 * luminaire instance and type fields, calculation point settings, per-mode indication results,
 * ratios, mode-neutral values, retired fields, catalogue attributes, and finally aliases that
 * reuse earlier values. The enum holds no logic or state. Each member's value is its position
 * counted from None, so the listed order is the contract. Several families repeat one suffix
 * pattern, but the order of modes and metrics changes from family to family, so each family has to
 * be read as laid out.
 */
using System;

namespace Valrefen.Revit
{
    /// <summary>
    /// Names every shared data field the add-in reads or writes on model elements. Members take
    /// implicit values in declaration order, with None as 0 and each later member one higher.
    /// Inserting, removing or reordering a member therefore renumbers every member after it. New
    /// members belong at the end unless nothing depends on the numeric values.
    /// </summary>
    public enum SharedParameter
    {
        //
        // Types
        //

        // Calculation Plane View
        None,
        /// <summary>
        /// ViewCalculationMode is 1, because None above it is 0 and is also
        /// default(SharedParameter). A zero or unset value reads as None, not as a real field.
        /// </summary>
        ViewCalculationMode,
        /// <summary>
        /// ViewCalcPointsMetric is 2. It is its own field, apart from CalcPointsMetrics (56) and
        /// CalcPointsResultsMetric in the Values section, so setting one leaves the others as they
        /// were.
        /// </summary>
        ViewCalcPointsMetric,
        /// <summary>
        /// ViewDaylightFunction is 3. The alias DaylightViewType at the end of the enum is assigned
        /// this member, so the two names compare equal and either one selects the same field.
        /// </summary>
        ViewDaylightFunction,
        ViewGroups,
        /// <summary>
        /// ViewResultsMode is 5 and is also reachable as ViewResultsToUse, the last alias in the
        /// enum.
        /// </summary>
        ViewResultsMode,
        /// <summary>
        /// ViewLightComponent is 6, shared with the alias LightComponent. It is also the value an
        /// uninitialised member would get if it were placed after ViewResultsToUse (5 + 1).
        /// </summary>
        ViewLightComponent,

        // Luminaire Instance Type
        LuminaireInstanceSwitchOn,
        /// <summary>
        /// The per-instance switch, dimming and emergency fields sit beside the type-level fields
        /// below. Both levels can carry a value for the same luminaire.
        /// </summary>
        LuminaireInstanceDimming,
        /// <summary>
        /// LuminaireInstanceEmergency is 9, while the type-level LuminaireEmergency is 13. They are
        /// separate values, so code that reads one does not see the other.
        /// </summary>
        LuminaireInstanceEmergency,
        LuminaireInstanceEmergencyOutputFactor,
        /// <summary>
        /// The instance-level photometric file name and data sit at 11 and 12. Their emergency
        /// type-level counterparts are at 16 and 17, each again a name followed by its data.
        /// </summary>
        LuminairePhotometricFileName,
        LuminairePhotometricFileData,

        // Luminaire Type
        LuminaireEmergency,
        /// <summary>
        /// LuminaireEmergencyOnly (14) directly follows LuminaireEmergency (13). The same
        /// flag-then-Only pair appears for horticulture under Both.
        /// </summary>
        LuminaireEmergencyOnly,
        LuminaireEmergencyOutputFactor,
        LuminaireEmergencyPhotometricFileName,
        LuminaireEmergencyPhotometricFileData,
        /// <summary>
        /// LampCount, LampLumens, TotalLampLumens and LuminaireLumens are four independent fields
        /// (18, 19, 21, 22). The enum does not tie the total to the count and per-lamp value.
        /// </summary>
        LuminaireLampCount,
        LuminaireLampLumens,
        LuminaireProrationFactor,
        LuminaireTotalLampLumens,
        LuminaireLumens,
        LuminaireEfficiency,
        LuminaireInputWatts,
        LuminaireEfficacyRating,
        LuminaireCieType,
        /// <summary>
        /// LuminousAreaDisplayMode (27) precedes the three luminous box dimensions Length, Width
        /// and Height (28 to 30), in that order.
        /// </summary>
        LuminaireLuminousAreaDisplayMode,
        LuminaireLuminousBoxLength,
        LuminaireLuminousBoxWidth,
        LuminaireLuminousBoxHeight,
        LuminaireColorOutputFactor,
        /// <summary>
        /// The override (32) is a separate field from ColorOutputFactor (31), so both can hold
        /// values at once.
        /// </summary>
        LuminaireColorOutputFactorOverride,
        /// <summary>
        /// The offset comes in numeric form (X to Spin) and in Expression form (ExpressionX to
        /// ExpressionSpin), each with seven components in the same order. Code that pairs them by
        /// position needs both lists kept in step.
        /// </summary>
        LuminairePhotometricOffsetFromOrigin,
        /// <summary>
        /// The numeric offsets run from X at 34 to Spin at 40, and their Expression twins run from
        /// 41 to 47. For example, LuminairePhotometricOffsetX (34) + 7 gives
        /// LuminairePhotometricOffsetExpressionX (41).
        /// </summary>
        LuminairePhotometricOffsetX,
        LuminairePhotometricOffsetY,
        LuminairePhotometricOffsetZ,
        LuminairePhotometricOffsetOrient,
        LuminairePhotometricOffsetTilt,
        LuminairePhotometricOffsetRoll,
        LuminairePhotometricOffsetSpin,
        /// <summary>
        /// ExpressionX is 41, seven above X. Adding a member anywhere between 34 and 47 breaks that
        /// fixed distance of 7.
        /// </summary>
        LuminairePhotometricOffsetExpressionX,
        LuminairePhotometricOffsetExpressionY,
        LuminairePhotometricOffsetExpressionZ,
        LuminairePhotometricOffsetExpressionOrient,
        LuminairePhotometricOffsetExpressionTilt,
        LuminairePhotometricOffsetExpressionRoll,
        LuminairePhotometricOffsetExpressionSpin,

        // Both
        LuminaireUserApproved,
        /// <summary>
        /// LuminaireHorticulture (49) and LuminaireHorticultureOnly (50) mirror the Emergency and
        /// EmergencyOnly pair in the type group.
        /// </summary>
        LuminaireHorticulture,
        LuminaireHorticultureOnly,
        LuminairePhotosyntheticPhotonFluxFactor,
        LuminairePhotosyntheticPhotonFlux,
        /// <summary>
        /// LuminaireNotes is 53 and closes the Both group. CalcPointsName follows at 54.
        /// </summary>
        LuminaireNotes,

        // Calculation Points Type
        CalcPointsName,
        CalcPointsNameNested,
        /// <summary>
        /// CalcPointsMetrics is 56 and is aliased by CalcPointsMetric. The singular name therefore
        /// does not add a separate field.
        /// </summary>
        CalcPointsMetrics,
        /// <summary>
        /// CalcPointsCalculationModes is 57 and is aliased by CalcPointsCalculationMode. It is
        /// separate from CalcPointsResultsCalculationMode in the Values section.
        /// </summary>
        CalcPointsCalculationModes,

        // Area Points
        CalcPointsAreaPointsSpacingU,
        CalcPointsAreaPointsSpacingV,
        CalcPointsAreaPointsOffsetU,
        CalcPointsAreaPointsOffsetV,
        CalcPointsAreaPointsOffsetW,
        CalcPointsAreaBoundaryOffset,
        /// <summary>
        /// CalcPointsAreaPointsRotation (64) holds an angle. CalcPointsAreaAutoRotatePoints (65) is
        /// a separate field, and the enum does not link the two.
        /// </summary>
        CalcPointsAreaPointsRotation,
        CalcPointsAreaAutoRotatePoints,
        CalcPointsAreaCenterPoints,
        CalcPointsAreaIncludePointsInHoles,
        CalcPointsAreaIncludePointsOnBoundary,

        // Area Meter Coordinates
        CalcPointsAreaMeterAimingMode,
        /// <summary>
        /// The area meter fields run from 69 to 74: AimingMode, Orient, Tilt, then AimingPoint X, Y
        /// and Z.
        /// </summary>
        CalcPointsAreaMeterOrient,
        CalcPointsAreaMeterTilt,
        CalcPointsAreaMeterAimingPointX,
        CalcPointsAreaMeterAimingPointY,
        CalcPointsAreaMeterAimingPointZ,

        // Line Points
        CalcPointsLinePointsSpacing,
        CalcPointsLineCenterPointsWithinSegments,
        CalcPointsLineOffsetLinesCount,

        // Line Meter
        CalcPointsLineMeterAimingMode,
        CalcPointsLineMeterOrient,
        CalcPointsLineMeterTilt,
        CalcPointsLineMeterAimingPointX,
        CalcPointsLineMeterAimingPointY,
        CalcPointsLineMeterAimingPointZ,

        /// <summary>
        /// CalcPointsCount (84) stands alone between the line meter group and the Daylighting
        /// settings.
        /// </summary>
        CalcPointsCount,

        // Daylighting
        CalcPointsDaylightingSite,
        CalcPointsDaylightingCondition,

        //
        // Indication
        //

        // Calculation Plane View
        CalcPointsIsDaylightExterior,

        // Default
        CalcPointsDefaultIlluminanceEnabled,
        /// <summary>
        /// Each metric block follows one layout: Enabled, Calculated and Updated flags first, then
        /// Average, Minimum and Maximum, then RangeMinimum and RangeMaximum, then PointsInRange,
        /// MaximumUniformityGradient and CoefficientOfVariation. Code that builds these names from
        /// a mode, a metric and a suffix relies on every block keeping this pattern.
        /// </summary>
        CalcPointsDefaultIlluminanceCalculated,
        CalcPointsDefaultIlluminanceUpdated,

        CalcPointsDefaultIlluminanceAverage,
        CalcPointsDefaultIlluminanceMinimum,
        CalcPointsDefaultIlluminanceMaximum,

        CalcPointsDefaultIlluminanceRangeMinimum,
        CalcPointsDefaultIlluminanceRangeMaximum,

        /// <summary>
        /// The last three suffixes of each full block are PointsInRange, MaximumUniformityGradient
        /// and CoefficientOfVariation, at Enabled + 8, + 9 and + 10.
        /// </summary>
        CalcPointsDefaultIlluminancePointsInRange,
        CalcPointsDefaultIlluminanceMaximumUniformityGradient,
        CalcPointsDefaultIlluminanceCoefficientOfVariation,

        /// <summary>
        /// The DirectIlluminance blocks have no Enabled, Calculated or Updated members of their
        /// own. They start at Average, so a name built with those suffixes for direct illuminance
        /// matches no member.
        /// </summary>
        CalcPointsDefaultDirectIlluminanceAverage,
        CalcPointsDefaultDirectIlluminanceMinimum,
        CalcPointsDefaultDirectIlluminanceMaximum,

        CalcPointsDefaultDirectIlluminanceRangeMinimum,
        CalcPointsDefaultDirectIlluminanceRangeMaximum,

        CalcPointsDefaultDirectIlluminancePointsInRange,
        CalcPointsDefaultDirectIlluminanceMaximumUniformityGradient,
        CalcPointsDefaultDirectIlluminanceCoefficientOfVariation,

        /// <summary>
        /// The direct illuminance block has only 8 members, so cylindrical Enabled lands at 88 + 11
        /// + 8 = 107, not at 88 + 22.
        /// </summary>
        CalcPointsDefaultCylindricalIlluminanceEnabled,
        CalcPointsDefaultCylindricalIlluminanceCalculated,
        CalcPointsDefaultCylindricalIlluminanceUpdated,

        CalcPointsDefaultCylindricalIlluminanceAverage,
        CalcPointsDefaultCylindricalIlluminanceMinimum,
        CalcPointsDefaultCylindricalIlluminanceMaximum,

        CalcPointsDefaultCylindricalIlluminanceRangeMinimum,
        CalcPointsDefaultCylindricalIlluminanceRangeMaximum,

        CalcPointsDefaultCylindricalIlluminancePointsInRange,
        CalcPointsDefaultCylindricalIlluminanceMaximumUniformityGradient,
        CalcPointsDefaultCylindricalIlluminanceCoefficientOfVariation,

        /// <summary>
        /// CylindricalIlluminanceToIlluminance is its own full 11-member block, 118 to 128 under
        /// Default. It is not derived from the cylindrical or illuminance blocks.
        /// </summary>
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceEnabled,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceCalculated,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceUpdated,

        CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverage,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimum,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximum,

        CalcPointsDefaultCylindricalIlluminanceToIlluminanceRangeMinimum,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceRangeMaximum,

        CalcPointsDefaultCylindricalIlluminanceToIlluminancePointsInRange,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumUniformityGradient,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceCoefficientOfVariation,

        /// <summary>
        /// Within Default, LuminanceDiffuse (129) comes before Exitance (140). The ratio section
        /// below uses the opposite order.
        /// </summary>
        CalcPointsDefaultLuminanceDiffuseEnabled,
        CalcPointsDefaultLuminanceDiffuseCalculated,
        CalcPointsDefaultLuminanceDiffuseUpdated,

        CalcPointsDefaultLuminanceDiffuseAverage,
        CalcPointsDefaultLuminanceDiffuseMinimum,
        CalcPointsDefaultLuminanceDiffuseMaximum,

        CalcPointsDefaultLuminanceDiffuseRangeMinimum,
        CalcPointsDefaultLuminanceDiffuseRangeMaximum,

        CalcPointsDefaultLuminanceDiffusePointsInRange,
        CalcPointsDefaultLuminanceDiffuseMaximumUniformityGradient,
        CalcPointsDefaultLuminanceDiffuseCoefficientOfVariation,

        CalcPointsDefaultExitanceEnabled,
        CalcPointsDefaultExitanceCalculated,
        CalcPointsDefaultExitanceUpdated,

        CalcPointsDefaultExitanceAverage,
        CalcPointsDefaultExitanceMinimum,
        CalcPointsDefaultExitanceMaximum,

        CalcPointsDefaultExitanceRangeMinimum,
        CalcPointsDefaultExitanceRangeMaximum,

        CalcPointsDefaultExitancePointsInRange,
        CalcPointsDefaultExitanceMaximumUniformityGradient,
        CalcPointsDefaultExitanceCoefficientOfVariation,

        /// <summary>
        /// UnifiedGlareRating blocks exist under Default and Emergency only. Default UGR runs from
        /// 151 to 161.
        /// </summary>
        CalcPointsDefaultUnifiedGlareRatingEnabled,
        CalcPointsDefaultUnifiedGlareRatingCalculated,
        CalcPointsDefaultUnifiedGlareRatingUpdated,

        CalcPointsDefaultUnifiedGlareRatingAverage,
        CalcPointsDefaultUnifiedGlareRatingMinimum,
        CalcPointsDefaultUnifiedGlareRatingMaximum,

        CalcPointsDefaultUnifiedGlareRatingRangeMinimum,
        CalcPointsDefaultUnifiedGlareRatingRangeMaximum,

        CalcPointsDefaultUnifiedGlareRatingPointsInRange,
        CalcPointsDefaultUnifiedGlareRatingMaximumUniformityGradient,
        CalcPointsDefaultUnifiedGlareRatingCoefficientOfVariation,

        // Emergency
        CalcPointsEmergencyIlluminanceEnabled,
        CalcPointsEmergencyIlluminanceCalculated,
        CalcPointsEmergencyIlluminanceUpdated,

        CalcPointsEmergencyIlluminanceAverage,
        CalcPointsEmergencyIlluminanceMinimum,
        CalcPointsEmergencyIlluminanceMaximum,

        CalcPointsEmergencyIlluminanceRangeMinimum,
        CalcPointsEmergencyIlluminanceRangeMaximum,

        CalcPointsEmergencyIlluminancePointsInRange,
        CalcPointsEmergencyIlluminanceMaximumUniformityGradient,
        CalcPointsEmergencyIlluminanceCoefficientOfVariation,

        /// <summary>
        /// Emergency direct illuminance also starts at Average with no flags, matching the Default
        /// direct block. This keeps the + 74 distance intact.
        /// </summary>
        CalcPointsEmergencyDirectIlluminanceAverage,
        CalcPointsEmergencyDirectIlluminanceMinimum,
        CalcPointsEmergencyDirectIlluminanceMaximum,

        CalcPointsEmergencyDirectIlluminanceRangeMinimum,
        CalcPointsEmergencyDirectIlluminanceRangeMaximum,

        CalcPointsEmergencyDirectIlluminancePointsInRange,
        CalcPointsEmergencyDirectIlluminanceMaximumUniformityGradient,
        CalcPointsEmergencyDirectIlluminanceCoefficientOfVariation,

        CalcPointsEmergencyCylindricalIlluminanceEnabled,
        CalcPointsEmergencyCylindricalIlluminanceCalculated,
        CalcPointsEmergencyCylindricalIlluminanceUpdated,

        CalcPointsEmergencyCylindricalIlluminanceAverage,
        CalcPointsEmergencyCylindricalIlluminanceMinimum,
        CalcPointsEmergencyCylindricalIlluminanceMaximum,

        CalcPointsEmergencyCylindricalIlluminanceRangeMinimum,
        CalcPointsEmergencyCylindricalIlluminanceRangeMaximum,

        CalcPointsEmergencyCylindricalIlluminancePointsInRange,
        CalcPointsEmergencyCylindricalIlluminanceMaximumUniformityGradient,
        CalcPointsEmergencyCylindricalIlluminanceCoefficientOfVariation,

        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceEnabled,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceCalculated,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceUpdated,

        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverage,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimum,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximum,

        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceRangeMinimum,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceRangeMaximum,

        CalcPointsEmergencyCylindricalIlluminanceToIlluminancePointsInRange,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumUniformityGradient,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceCoefficientOfVariation,

        CalcPointsEmergencyLuminanceDiffuseEnabled,
        CalcPointsEmergencyLuminanceDiffuseCalculated,
        CalcPointsEmergencyLuminanceDiffuseUpdated,

        CalcPointsEmergencyLuminanceDiffuseAverage,
        CalcPointsEmergencyLuminanceDiffuseMinimum,
        CalcPointsEmergencyLuminanceDiffuseMaximum,

        CalcPointsEmergencyLuminanceDiffuseRangeMinimum,
        CalcPointsEmergencyLuminanceDiffuseRangeMaximum,

        CalcPointsEmergencyLuminanceDiffusePointsInRange,
        CalcPointsEmergencyLuminanceDiffuseMaximumUniformityGradient,
        CalcPointsEmergencyLuminanceDiffuseCoefficientOfVariation,

        CalcPointsEmergencyExitanceEnabled,
        CalcPointsEmergencyExitanceCalculated,
        CalcPointsEmergencyExitanceUpdated,

        CalcPointsEmergencyExitanceAverage,
        CalcPointsEmergencyExitanceMinimum,
        CalcPointsEmergencyExitanceMaximum,

        CalcPointsEmergencyExitanceRangeMinimum,
        CalcPointsEmergencyExitanceRangeMaximum,

        CalcPointsEmergencyExitancePointsInRange,
        CalcPointsEmergencyExitanceMaximumUniformityGradient,
        CalcPointsEmergencyExitanceCoefficientOfVariation,

        CalcPointsEmergencyUnifiedGlareRatingEnabled,
        CalcPointsEmergencyUnifiedGlareRatingCalculated,
        CalcPointsEmergencyUnifiedGlareRatingUpdated,

        CalcPointsEmergencyUnifiedGlareRatingAverage,
        CalcPointsEmergencyUnifiedGlareRatingMinimum,
        CalcPointsEmergencyUnifiedGlareRatingMaximum,

        CalcPointsEmergencyUnifiedGlareRatingRangeMinimum,
        CalcPointsEmergencyUnifiedGlareRatingRangeMaximum,

        CalcPointsEmergencyUnifiedGlareRatingPointsInRange,
        CalcPointsEmergencyUnifiedGlareRatingMaximumUniformityGradient,
        CalcPointsEmergencyUnifiedGlareRatingCoefficientOfVariation,

        // Daylighting
        CalcPointsDaylightingIlluminanceEnabled,
        CalcPointsDaylightingIlluminanceCalculated,
        CalcPointsDaylightingIlluminanceUpdated,

        CalcPointsDaylightingIlluminanceAverage,
        CalcPointsDaylightingIlluminanceMinimum,
        CalcPointsDaylightingIlluminanceMaximum,

        CalcPointsDaylightingIlluminanceRangeMinimum,
        CalcPointsDaylightingIlluminanceRangeMaximum,

        CalcPointsDaylightingIlluminancePointsInRange,
        CalcPointsDaylightingIlluminanceMaximumUniformityGradient,
        CalcPointsDaylightingIlluminanceCoefficientOfVariation,

        CalcPointsDaylightingCylindricalIlluminanceEnabled,
        CalcPointsDaylightingCylindricalIlluminanceCalculated,
        CalcPointsDaylightingCylindricalIlluminanceUpdated,

        CalcPointsDaylightingCylindricalIlluminanceAverage,
        CalcPointsDaylightingCylindricalIlluminanceMinimum,
        CalcPointsDaylightingCylindricalIlluminanceMaximum,

        CalcPointsDaylightingCylindricalIlluminanceRangeMinimum,
        CalcPointsDaylightingCylindricalIlluminanceRangeMaximum,

        CalcPointsDaylightingCylindricalIlluminancePointsInRange,
        CalcPointsDaylightingCylindricalIlluminanceMaximumUniformityGradient,
        CalcPointsDaylightingCylindricalIlluminanceCoefficientOfVariation,

        CalcPointsDaylightingLuminanceDiffuseEnabled,
        CalcPointsDaylightingLuminanceDiffuseCalculated,
        CalcPointsDaylightingLuminanceDiffuseUpdated,

        CalcPointsDaylightingLuminanceDiffuseAverage,
        CalcPointsDaylightingLuminanceDiffuseMinimum,
        CalcPointsDaylightingLuminanceDiffuseMaximum,

        CalcPointsDaylightingLuminanceDiffuseRangeMinimum,
        CalcPointsDaylightingLuminanceDiffuseRangeMaximum,

        CalcPointsDaylightingLuminanceDiffusePointsInRange,
        CalcPointsDaylightingLuminanceDiffuseMaximumUniformityGradient,
        CalcPointsDaylightingLuminanceDiffuseCoefficientOfVariation,

        CalcPointsDaylightingExitanceEnabled,
        CalcPointsDaylightingExitanceCalculated,
        CalcPointsDaylightingExitanceUpdated,

        CalcPointsDaylightingExitanceAverage,
        CalcPointsDaylightingExitanceMinimum,
        CalcPointsDaylightingExitanceMaximum,

        CalcPointsDaylightingExitanceRangeMinimum,
        CalcPointsDaylightingExitanceRangeMaximum,

        CalcPointsDaylightingExitancePointsInRange,
        CalcPointsDaylightingExitanceMaximumUniformityGradient,
        CalcPointsDaylightingExitanceCoefficientOfVariation,

        /// <summary>
        /// DaylightFactor appears only under Daylighting. The mode-neutral CalcPointsDaylightFactor
        /// values further down hold it for display.
        /// </summary>
        CalcPointsDaylightingDaylightFactorEnabled,
        CalcPointsDaylightingDaylightFactorCalculated,
        CalcPointsDaylightingDaylightFactorUpdated,

        CalcPointsDaylightingDaylightFactorAverage,
        CalcPointsDaylightingDaylightFactorMinimum,
        CalcPointsDaylightingDaylightFactorMaximum,

        CalcPointsDaylightingDaylightFactorRangeMinimum,
        CalcPointsDaylightingDaylightFactorRangeMaximum,

        CalcPointsDaylightingDaylightFactorPointsInRange,
        CalcPointsDaylightingDaylightFactorMaximumUniformityGradient,
        CalcPointsDaylightingDaylightFactorCoefficientOfVariation,

        /// <summary>
        /// Under Daylighting, CylindricalToIlluminance comes after DaylightFactor. Under Default
        /// and Emergency it directly follows Cylindrical.
        /// </summary>
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceEnabled,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceCalculated,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceUpdated,

        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverage,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimum,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximum,

        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceRangeMinimum,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceRangeMaximum,

        CalcPointsDaylightingCylindricalIlluminanceToIlluminancePointsInRange,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumUniformityGradient,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceCoefficientOfVariation,

        // Horticulture
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityEnabled,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityCalculated,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityUpdated,

        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverage,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimum,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximum,

        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityRangeMinimum,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityRangeMaximum,

        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityPointsInRange,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumUniformityGradient,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityCoefficientOfVariation,

        // Ratios
        CalcPointsDefaultIlluminanceAverageToMaximumRatio,
        CalcPointsDefaultIlluminanceAverageToMinimumRatio,
        CalcPointsDefaultIlluminanceMaximumToAverageRatio,
        CalcPointsDefaultIlluminanceMaximumToMinimumRatio,
        CalcPointsDefaultIlluminanceMinimumToAverageRatio,
        CalcPointsDefaultIlluminanceMinimumToMaximumRatio,

        /// <summary>
        /// Direct illuminance has ratio sets even though its indication blocks lack Enabled,
        /// Calculated and Updated.
        /// </summary>
        CalcPointsDefaultDirectIlluminanceAverageToMaximumRatio,
        CalcPointsDefaultDirectIlluminanceAverageToMinimumRatio,
        CalcPointsDefaultDirectIlluminanceMaximumToAverageRatio,
        CalcPointsDefaultDirectIlluminanceMaximumToMinimumRatio,
        CalcPointsDefaultDirectIlluminanceMinimumToAverageRatio,
        CalcPointsDefaultDirectIlluminanceMinimumToMaximumRatio,

        /// <summary>
        /// In the ratio sets, Exitance comes before LuminanceDiffuse. This is the reverse of their
        /// order in the indication blocks, so the two families cannot be matched by metric
        /// position.
        /// </summary>
        CalcPointsDefaultExitanceAverageToMaximumRatio,
        CalcPointsDefaultExitanceAverageToMinimumRatio,
        CalcPointsDefaultExitanceMaximumToAverageRatio,
        CalcPointsDefaultExitanceMaximumToMinimumRatio,
        CalcPointsDefaultExitanceMinimumToAverageRatio,
        CalcPointsDefaultExitanceMinimumToMaximumRatio,

        CalcPointsDefaultLuminanceDiffuseAverageToMaximumRatio,
        CalcPointsDefaultLuminanceDiffuseAverageToMinimumRatio,
        CalcPointsDefaultLuminanceDiffuseMaximumToAverageRatio,
        CalcPointsDefaultLuminanceDiffuseMaximumToMinimumRatio,
        CalcPointsDefaultLuminanceDiffuseMinimumToAverageRatio,
        CalcPointsDefaultLuminanceDiffuseMinimumToMaximumRatio,

        CalcPointsDefaultUnifiedGlareRatingAverageToMaximumRatio,
        CalcPointsDefaultUnifiedGlareRatingAverageToMinimumRatio,
        CalcPointsDefaultUnifiedGlareRatingMaximumToAverageRatio,
        CalcPointsDefaultUnifiedGlareRatingMaximumToMinimumRatio,
        CalcPointsDefaultUnifiedGlareRatingMinimumToAverageRatio,
        CalcPointsDefaultUnifiedGlareRatingMinimumToMaximumRatio,

        /// <summary>
        /// Emergency ratios follow the Default ratio order: Illuminance, Direct, Exitance,
        /// LuminanceDiffuse, UnifiedGlareRating.
        /// </summary>
        CalcPointsEmergencyIlluminanceAverageToMaximumRatio,
        CalcPointsEmergencyIlluminanceAverageToMinimumRatio,
        CalcPointsEmergencyIlluminanceMaximumToAverageRatio,
        CalcPointsEmergencyIlluminanceMaximumToMinimumRatio,
        CalcPointsEmergencyIlluminanceMinimumToAverageRatio,
        CalcPointsEmergencyIlluminanceMinimumToMaximumRatio,

        CalcPointsEmergencyDirectIlluminanceAverageToMaximumRatio,
        CalcPointsEmergencyDirectIlluminanceAverageToMinimumRatio,
        CalcPointsEmergencyDirectIlluminanceMaximumToAverageRatio,
        CalcPointsEmergencyDirectIlluminanceMaximumToMinimumRatio,
        CalcPointsEmergencyDirectIlluminanceMinimumToAverageRatio,
        CalcPointsEmergencyDirectIlluminanceMinimumToMaximumRatio,

        CalcPointsEmergencyExitanceAverageToMaximumRatio,
        CalcPointsEmergencyExitanceAverageToMinimumRatio,
        CalcPointsEmergencyExitanceMaximumToAverageRatio,
        CalcPointsEmergencyExitanceMaximumToMinimumRatio,
        CalcPointsEmergencyExitanceMinimumToAverageRatio,
        CalcPointsEmergencyExitanceMinimumToMaximumRatio,

        CalcPointsEmergencyLuminanceDiffuseAverageToMaximumRatio,
        CalcPointsEmergencyLuminanceDiffuseAverageToMinimumRatio,
        CalcPointsEmergencyLuminanceDiffuseMaximumToAverageRatio,
        CalcPointsEmergencyLuminanceDiffuseMaximumToMinimumRatio,
        CalcPointsEmergencyLuminanceDiffuseMinimumToAverageRatio,
        CalcPointsEmergencyLuminanceDiffuseMinimumToMaximumRatio,

        CalcPointsEmergencyUnifiedGlareRatingAverageToMaximumRatio,
        CalcPointsEmergencyUnifiedGlareRatingAverageToMinimumRatio,
        CalcPointsEmergencyUnifiedGlareRatingMaximumToAverageRatio,
        CalcPointsEmergencyUnifiedGlareRatingMaximumToMinimumRatio,
        CalcPointsEmergencyUnifiedGlareRatingMinimumToAverageRatio,
        CalcPointsEmergencyUnifiedGlareRatingMinimumToMaximumRatio,

        /// <summary>
        /// Daylighting ratios run Illuminance, Exitance, LuminanceDiffuse, then DaylightFactor,
        /// with no Cylindrical sets here.
        /// </summary>
        CalcPointsDaylightingIlluminanceAverageToMaximumRatio,
        CalcPointsDaylightingIlluminanceAverageToMinimumRatio,
        CalcPointsDaylightingIlluminanceMaximumToAverageRatio,
        CalcPointsDaylightingIlluminanceMaximumToMinimumRatio,
        CalcPointsDaylightingIlluminanceMinimumToAverageRatio,
        CalcPointsDaylightingIlluminanceMinimumToMaximumRatio,

        CalcPointsDaylightingExitanceAverageToMaximumRatio,
        CalcPointsDaylightingExitanceAverageToMinimumRatio,
        CalcPointsDaylightingExitanceMaximumToAverageRatio,
        CalcPointsDaylightingExitanceMaximumToMinimumRatio,
        CalcPointsDaylightingExitanceMinimumToAverageRatio,
        CalcPointsDaylightingExitanceMinimumToMaximumRatio,

        CalcPointsDaylightingLuminanceDiffuseAverageToMaximumRatio,
        CalcPointsDaylightingLuminanceDiffuseAverageToMinimumRatio,
        CalcPointsDaylightingLuminanceDiffuseMaximumToAverageRatio,
        CalcPointsDaylightingLuminanceDiffuseMaximumToMinimumRatio,
        CalcPointsDaylightingLuminanceDiffuseMinimumToAverageRatio,
        CalcPointsDaylightingLuminanceDiffuseMinimumToMaximumRatio,

        /// <summary>
        /// DaylightFactor ratios exist only under Daylighting, in line with DaylightFactor's
        /// indication block.
        /// </summary>
        CalcPointsDaylightingDaylightFactorAverageToMaximumRatio,
        CalcPointsDaylightingDaylightFactorAverageToMinimumRatio,
        CalcPointsDaylightingDaylightFactorMaximumToAverageRatio,
        CalcPointsDaylightingDaylightFactorMaximumToMinimumRatio,
        CalcPointsDaylightingDaylightFactorMinimumToAverageRatio,
        CalcPointsDaylightingDaylightFactorMinimumToMaximumRatio,

        /// <summary>
        /// The horticulture ratio set is 397 to 402. The sets after it are grouped by metric and
        /// then mode, not by mode and then metric as above.
        /// </summary>
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverageToMaximumRatio,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverageToMinimumRatio,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumToAverageRatio,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumToMinimumRatio,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimumToAverageRatio,
        CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimumToMaximumRatio,

        /// <summary>
        /// The cylindrical and cylindrical-to-illuminance ratio sets come after the horticulture
        /// set. This is not the position their metrics hold in the indication blocks. Do not derive
        /// ratio members by an offset from the metric order.
        /// </summary>
        CalcPointsDefaultCylindricalIlluminanceAverageToMaximumRatio,
        CalcPointsDefaultCylindricalIlluminanceAverageToMinimumRatio,
        CalcPointsDefaultCylindricalIlluminanceMaximumToAverageRatio,
        CalcPointsDefaultCylindricalIlluminanceMaximumToMinimumRatio,
        CalcPointsDefaultCylindricalIlluminanceMinimumToAverageRatio,
        CalcPointsDefaultCylindricalIlluminanceMinimumToMaximumRatio,

        /// <summary>
        /// The Emergency cylindrical ratios follow the Default ones directly, so within this tail
        /// each mode's set is 6 above the previous one.
        /// </summary>
        CalcPointsEmergencyCylindricalIlluminanceAverageToMaximumRatio,
        CalcPointsEmergencyCylindricalIlluminanceAverageToMinimumRatio,
        CalcPointsEmergencyCylindricalIlluminanceMaximumToAverageRatio,
        CalcPointsEmergencyCylindricalIlluminanceMaximumToMinimumRatio,
        CalcPointsEmergencyCylindricalIlluminanceMinimumToAverageRatio,
        CalcPointsEmergencyCylindricalIlluminanceMinimumToMaximumRatio,

        /// <summary>
        /// Daylighting cylindrical ratios close the cylindrical group. Daylighting is the third
        /// mode here, while in the indication blocks its cylindrical block sits before Emergency's
        /// in no shared pattern.
        /// </summary>
        CalcPointsDaylightingCylindricalIlluminanceAverageToMaximumRatio,
        CalcPointsDaylightingCylindricalIlluminanceAverageToMinimumRatio,
        CalcPointsDaylightingCylindricalIlluminanceMaximumToAverageRatio,
        CalcPointsDaylightingCylindricalIlluminanceMaximumToMinimumRatio,
        CalcPointsDaylightingCylindricalIlluminanceMinimumToAverageRatio,
        CalcPointsDaylightingCylindricalIlluminanceMinimumToMaximumRatio,

        /// <summary>
        /// No ratio set exists for horticulture's siblings beyond those listed. Daylighting has no
        /// DirectIlluminance or UnifiedGlareRating ratios, matching its indication blocks.
        /// </summary>
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverageToMaximumRatio,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverageToMinimumRatio,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumToAverageRatio,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimumToAverageRatio,
        CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio,

        /// <summary>
        /// Emergency cylindrical-to-illuminance ratios sit 6 above the Default set, in the same
        /// mode order Default, Emergency, Daylighting.
        /// </summary>
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverageToMaximumRatio,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverageToMinimumRatio,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumToAverageRatio,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimumToAverageRatio,
        CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio,

        /// <summary>
        /// This is the last ratio set in the enum. The next member,
        /// CalcPointsResultsCalculationMode, opens the Values section.
        /// </summary>
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverageToMaximumRatio,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverageToMinimumRatio,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumToAverageRatio,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimumToAverageRatio,
        CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio,

        //
        // Values
        //

        // Calculation Points Type
        CalcPointsResultsCalculationMode,
        /// <summary>
        /// These members carry no mode prefix and form one set for a single results mode and
        /// metric, chosen by CalcPointsResultsCalculationMode and CalcPointsResultsMetric.
        /// </summary>
        CalcPointsResultsMetric,
        /// <summary>
        /// CalcPointsUpdated is the only status flag in the Values section. There is no
        /// mode-neutral Enabled or Calculated.
        /// </summary>
        CalcPointsUpdated,

        /// <summary>
        /// The mode-neutral CoefficientOfVariation, MaximumUniformityGradient and PointsInRange
        /// appear once each, not once per metric as in the mode-specific blocks above.
        /// </summary>
        CalcPointsCoefficientOfVariation,

        CalcPointsMaximumUniformityGradient,

        CalcPointsPointsInRange,

        // Illuminance
        CalcPointsIlluminanceAverage,
        CalcPointsIlluminanceMinimum,
        CalcPointsIlluminanceMaximum,

        CalcPointsIlluminanceRangeMinimum,
        CalcPointsIlluminanceRangeMaximum,

        // Direct Illuminance
        CalcPointsDirectIlluminanceAverage,
        CalcPointsDirectIlluminanceMinimum,
        CalcPointsDirectIlluminanceMaximum,

        CalcPointsDirectIlluminanceRangeMinimum,
        CalcPointsDirectIlluminanceRangeMaximum,

        // Luminance (Diffuse)
        CalcPointsLuminanceDiffuseAverage,
        CalcPointsLuminanceDiffuseMinimum,
        CalcPointsLuminanceDiffuseMaximum,

        CalcPointsLuminanceDiffuseRangeMinimum,
        CalcPointsLuminanceDiffuseRangeMaximum,

        // Exitance
        CalcPointsExitanceAverage,
        CalcPointsExitanceMinimum,
        CalcPointsExitanceMaximum,

        CalcPointsExitanceRangeMinimum,
        CalcPointsExitanceRangeMaximum,

        // Daylight Factor
        CalcPointsDaylightFactorAverage,
        CalcPointsDaylightFactorMinimum,
        CalcPointsDaylightFactorMaximum,

        CalcPointsDaylightFactorRangeMinimum,
        CalcPointsDaylightFactorRangeMaximum,

        // Unified Glare Rating
        CalcPointsUnifiedGlareRatingAverage,
        CalcPointsUnifiedGlareRatingMinimum,
        CalcPointsUnifiedGlareRatingMaximum,

        CalcPointsUnifiedGlareRatingRangeMinimum,
        CalcPointsUnifiedGlareRatingRangeMaximum,

        // Photosynthetic Photon Flux
        CalcPointsPhotosyntheticPhotonFluxDensityAverage,
        CalcPointsPhotosyntheticPhotonFluxDensityMinimum,
        CalcPointsPhotosyntheticPhotonFluxDensityMaximum,

        CalcPointsPhotosyntheticPhotonFluxDensityRangeMinimum,
        CalcPointsPhotosyntheticPhotonFluxDensityRangeMaximum,

        // Cylindrical Illuminance
        CalcPointsCylindricalIlluminanceAverage,
        CalcPointsCylindricalIlluminanceMinimum,
        CalcPointsCylindricalIlluminanceMaximum,

        CalcPointsCylindricalIlluminanceRangeMinimum,
        CalcPointsCylindricalIlluminanceRangeMaximum,

        // Cylindrical Illuminance to Illuminance
        CalcPointsCylindricalIlluminanceToIlluminanceAverage,
        CalcPointsCylindricalIlluminanceToIlluminanceMinimum,
        CalcPointsCylindricalIlluminanceToIlluminanceMaximum,

        CalcPointsCylindricalIlluminanceToIlluminanceRangeMinimum,
        CalcPointsCylindricalIlluminanceToIlluminanceRangeMaximum,

        //
        // Obsoleted
        //
        ObsoleteElumToolsProjectVersion,

        /// <summary>
        /// The retired members stay in the enum. Removing them would renumber every member in the
        /// Additional section below.
        /// </summary>
        ObsoleteCalcPointsEnabled,
        /// <summary>
        /// The obsolete Enabled, Status and Updated flags are single fields, not per-mode or
        /// per-metric like the current indication flags.
        /// </summary>
        ObsoleteCalcPointsStatus,
        ObsoleteCalcPointsUpdated,
        ObsoleteCalcPointsName,
        ObsoleteCalcPointsMetric,
        /// <summary>
        /// ObsoleteCalcPointsSpacingU and the fields after it match current CalcPointsArea and
        /// CalcPoints members by name. They are still distinct values, so reading one does not
        /// return the other.
        /// </summary>
        ObsoleteCalcPointsSpacingU,
        ObsoleteCalcPointsSpacingV,
        ObsoleteCalcPointsOffsetU,
        ObsoleteCalcPointsOffsetV,
        /// <summary>
        /// GridOffset and WorkplaneHeight have no current member of the same shape.
        /// RequiredRecessDepth, LowerOffset and UpperOffset are separate fields.
        /// </summary>
        ObsoleteCalcPointsGridOffset,
        ObsoleteCalcPointsWorkplaneHeight,
        ObsoleteCalcPointsRotation,
        ObsoleteCalcPointsCenter,
        ObsoleteCalcPointsIncludePointsInHoles,
        /// <summary>
        /// ObsoleteCalcPointsMeterAiming, Orient and Tilt have no X, Y or Z aiming point fields,
        /// unlike the current area and line meter groups.
        /// </summary>
        ObsoleteCalcPointsMeterAiming,
        ObsoleteCalcPointsMeterOrient,
        ObsoleteCalcPointsMeterTilt,
        ObsoleteCalcPointsCount,
        /// <summary>
        /// The obsolete result fields cover illuminance only, with one PointsInRange. There are no
        /// other metrics or ratios among the retired members.
        /// </summary>
        ObsoleteCalcPointsIlluminanceAverage,
        ObsoleteCalcPointsIlluminanceMinimum,
        ObsoleteCalcPointsIlluminanceMaximum,
        ObsoleteCalcPointsIlluminanceRangeMinimum,
        ObsoleteCalcPointsIlluminanceRangeMaximum,
        ObsoleteCalcPointsPointsInRange,
        ObsoleteCalcPointsDaylightingSite,
        /// <summary>
        /// This is the last retired member. LowerOffset follows it directly, so every Additional
        /// value depends on the 27 Obsoleted members above staying in place.
        /// </summary>
        ObsoleteCalcPointsDaylightingCondition,

        //
        // Additional
        //
        LowerOffset,
        UpperOffset,
        RegionName,
        /// <summary>
        /// LastUpdated is a separate field from CalcPointsUpdated and the per-block Updated flags.
        /// </summary>
        LastUpdated,
        Manufacturer,
        /// <summary>
        /// ManufacturerURL is a separate field from Manufacturer, which it follows.
        /// </summary>
        ManufacturerURL,
        ProductName,
        /// <summary>
        /// Rf
        /// </summary>
        ColorRenderingIndex,
        LightSource,
        /// <summary>
        /// RatedInputPower is a separate field from LuminaireInputWatts in the luminaire type
        /// group.
        /// </summary>
        RatedInputPower,
        LuminaireHousingShape3D,
        HousingColor,
        HousingMaterial,
        Dimmable,
        /// <summary>
        /// Diemension
        /// </summary>
        Depth,
        /// <summary>
        /// These dimension members are independent fields. Diameter and Radius, or Length and
        /// LengthofLuminousArea, are not tied to each other by this enum.
        /// </summary>
        Diameter,
        DiameterofLuminousArea,
        Height,
        HeightofLuminousArea,
        /// <summary>
        /// Length and Depth are separate values, as are Height and the luminous-area heights.
        /// </summary>
        Length,
        LengthofLuminousArea,
        Radius,
        Width,
        WidthofLuminousArea,
        /// <summary>
        /// EmergencyLightingCapable and EmergencyLightingType are catalogue fields. They are
        /// distinct from LuminaireEmergency and LuminaireInstanceEmergency.
        /// </summary>
        EmergencyLightingCapable,
        EmergencyLightingType,
        MountingType,
        /// <summary>
        /// The five AccessClearance members cover Bottom, Front, Left, Right and Top, in
        /// alphabetical order.
        /// </summary>
        AccessClearanceBottom,
        AccessClearanceFront,
        AccessClearanceLeft,
        AccessClearanceRight,
        AccessClearanceTop,
        CircuitNumber,
        Description,
        ProductFamily,
        /// <summary>
        /// LightSourceIncluded, ThroughWiring and the With members that follow are separate fields.
        /// The enum groups them only by position.
        /// </summary>
        LightSourceIncluded,
        ThroughWiring,
        WithConnectingCable,
        WithDimmer,
        WithPowerPlug,
        WithSensor,
        WithSwitch,
        /// <summary>
        /// The Cuttingout Diameter, Length and Width fields and RequiredRecessDepth are independent
        /// of the luminous area and housing dimension members above.
        /// </summary>
        CuttingoutDiameter,
        CuttingoutLength,
        CuttingoutWidth,
        RequiredRecessDepth,
        /// <summary>
        /// The battery and emergency-unit attributes are separate from the luminaire emergency
        /// fields near the top. Setting one group does not set the other.
        /// </summary>
        BatteryCapacity,
        BatteryType,
        BatteryVoltage,
        EmergencyLightingLightSourceType,
        EmergencyUnitIntegrated,
        BatteryExchangePossible,
        /// <summary>
        /// BurnInTime and LampSurvivalFactor come after the battery group but are separate fields.
        /// </summary>
        BurnInTime,
        LampSurvivalFactor,
        AcousticAbsorptionAverage,
        AcousticAbsorptionTable,
        /// <summary>
        /// NumberofLightoutputs is a separate field from LuminaireLampCount in the luminaire type
        /// group.
        /// </summary>
        NumberofLightoutputs,
        HalogenFree,
        /// <summary>
        /// Lappearance
        /// </summary>
        MinimumClearance,
        OperationTemperature,
        /// <summary>
        /// Member names are the text that Enum.ToString returns and Enum.Parse accepts. Renaming
        /// one, even just its spelling, leaves its value unchanged but changes that text.
        /// </summary>
        RatedAmbientTemerature,
        Flexible,
        SealingMaterial,
        /// <summary>
        /// The four Shipping members are Height, Length, Weight and Width, in that order. They are
        /// separate from Weight and the dimension members above.
        /// </summary>
        ShippingHeight,
        ShippingLength,
        ShippingWeight,
        ShippingWidth,
        Siliconefree,
        TemperatureonLightAperture,
        Weight,
        /// <summary>
        /// DriveOverRated, WalkOverRated and VehicleRollover are three separate fields, with no
        /// link between them in the enum.
        /// </summary>
        DriveOverRated,
        WalkOverRated,
        VehicleRollover,
        /// <summary>
        /// AmbientTemperature, RatedAmbientTemerature and OperationTemperature are three distinct
        /// fields.
        /// </summary>
        AmbientTemperature,
        AmountofAddresses,
        /// <summary>
        /// Intergration
        /// </summary>
        BUGRating,
        ColorControllable,
        /// <summary>
        /// Member names in this run mix letter cases as written. Enum.Parse is case-sensitive
        /// unless the ignoreCase overload is used.
        /// </summary>
        Colourtemperaturecontrollable,
        ControlFeature,
        /// <summary>
        /// Controlgear, Controlgearincluded and Controlgearrequired are three separate fields.
        /// </summary>
        Controlgear,
        Controlgearincluded,
        Controlgearrequired,
        Controlinterface,
        Coveringofinsulationnotallowed,
        Cutoffangle,
        /// <summary>
        /// The detection members hold the area, its adjustability, its radial and tangential
        /// movement, the method and range adjustability as separate values. PresenceDetectionArea
        /// further down is yet another distinct field.
        /// </summary>
        Detectionarea,
        Detectionareaadjustable,
        DetectionAreaRadialMovement,
        DetectionAreaTangentialMovement,
        Detectionmethod,
        DetectionRangeadjustable,
        DetectorCharacteristics,
        DimmingMethodProtocol,
        DimmingRange,
        Flicker,
        /// <summary>
        /// This long member name is used exactly as written, both in code and as its enum text.
        /// </summary>
        InitialColorToleranceinstepMcAdamellipsesSCDM,
        InrushCurrent,
        LEDModuleReplaceable,
        Measurementmethod,
        Melanopicfactor,
        /// <summary>
        /// Nominalcurrent, Nominalfrequency and the later VoltageNominal are separate fields, and
        /// VoltageNominal is not next to them.
        /// </summary>
        Nominalcurrent,
        Nominalfrequency,
        Photobiologyclass13,
        Powerconsumptionofthecontrols,
        PowerFactor,
        PresenceDetectionArea,
        Productdatasheet,
        Radiationpower,
        Ratedchromaticitycoordinatevalues,
        RelativeHumidityRange,
        SocketType,
        /// <summary>
        /// The maximum ceiling thickness is listed before the minimum. Code pairing them must match
        /// them by name, not by assuming the minimum comes first.
        /// </summary>
        Thicknessofceilingmaximum,
        Thicknessofceilingminimum,
        Typeofdetector,
        VoltagetypeACDCUC,
        WithStarter,
        LEDDriveType,
        /// <summary>
        /// QuickShip and QuickShipTerms are a flag-like field and its companion, kept as two
        /// values.
        /// </summary>
        QuickShip,
        QuickShipTerms,
        /// <summary>
        /// EPDAvailable and EPDURL are separate fields, with the availability listed first.
        /// </summary>
        EPDAvailable,
        EPDURL,
        LEDSecondaryVoltage,
        /// <summary>
        /// EmergencyLuminousFlux is a catalogue attribute, distinct from
        /// LuminaireEmergencyOutputFactor and the emergency photometric file fields.
        /// </summary>
        EmergencyLuminousFlux,
        /// <summary>
        /// ProjectedLife is the second-to-last implicitly numbered member.
        /// </summary>
        ProjectedLife,
        /// <summary>
        /// VoltageNominal is the last member, so it has the highest value. Appending after it
        /// leaves every existing value unchanged.
        /// </summary>
        VoltageNominal,
        /// <summary>
        /// The aliases below take explicit values, so they add no new fields. A member added after
        /// them without an initialiser would take ViewResultsToUse + 1 = 6, which is
        /// ViewLightComponent's value. New fields therefore belong above this line, after
        /// VoltageNominal.
        /// </summary>
        CalcPointsCalculationMode = CalcPointsCalculationModes,
        CalcPointsMetric = CalcPointsMetrics,
        /// <summary>
        /// DaylightViewType shares 3 with ViewDaylightFunction. Enum.GetNames lists both names, and
        /// ToString on that value may return either one.
        /// </summary>
        DaylightViewType = ViewDaylightFunction,
        LightComponent = ViewLightComponent,
        /// <summary>
        /// Undefined equals None, so both are 0. An unset or default value matches both names, and
        /// a switch cannot have separate cases for them.
        /// </summary>
        Undefined = None,
        /// <summary>
        /// ViewResultsToUse equals ViewResultsMode (5). It is the last declaration, which is what
        /// makes the next implicit value 6.
        /// </summary>
        ViewResultsToUse = ViewResultsMode,
    }
}
