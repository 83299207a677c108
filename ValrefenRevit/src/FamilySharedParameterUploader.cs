/*
 * Adds shared parameters from a shared parameter definition file to an open Revit family document,
 * choosing the set from a CalcPointsFamilyKind. AddCalcPointsFamilyParameters checks the document
 * and dispatches. The two main kinds get a long fixed list of settings and aggregated results
 * parameters. Each metric kind gets seven generic nested-results parameters plus its own
 * statistics. Every path fetches the main shared parameter file from the injected
 * SharedParameterManager, finds a definition group by name and sends each entry through
 * AddParameterToFamily, which adds a missing parameter or replaces an existing one. Failures are
 * logged and returned as false or null; only the constructor throws.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    /// <summary>
    /// The platform attribute marks the class as Windows-only for the .NET platform-compatibility
    /// analyzer. The only state an instance keeps is the manager reference, which never changes
    /// after construction. One instance can therefore be used for several family documents one
    /// after another, with nothing carried over between calls.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class FamilySharedParameterUploader
    {
        /// <summary>
        /// Source of the main shared parameter file that every Add*Parameters method reads from. It
        /// is readonly and assigned only in the constructor, after the null check there, so an
        /// instance built through that constructor never holds null here.
        /// </summary>
        private readonly SharedParameterManager _sharedParametersManager;
        /// <summary>
        /// A null manager is logged and then rejected with ArgumentNullException. This is the only
        /// throwing path in the class; every other failure below is logged and reported as false or
        /// null instead.
        /// </summary>
        public FamilySharedParameterUploader(SharedParameterManager sharedParametersManager)
        {
            if (sharedParametersManager == null)
            {
                "FamilySharedParameterUploader constructor: sharedParametersManager is null".Log();
                // nameof keeps the reported parameter name in step with the constructor signature
                // if the parameter is ever renamed.
                throw new ArgumentNullException(nameof(sharedParametersManager), "SharedParameterManager cannot be null");
            }
            // The assignment happens only after the null check. As a result, the
            // `_sharedParametersManager == null` guards in the private methods do not fire for an
            // instance created here.
            _sharedParametersManager = sharedParametersManager;
        }

        /// <summary>
        /// Public entry point. It returns true when the chosen parameter set was processed without
        /// an unhandled exception. It returns false for a null or non-family document, an unmatched
        /// kind, or an exception. The methods it calls discard each AddParameterToFamily result, so
        /// true does not mean every single parameter landed. No transaction is started here, so the
        /// caller must have one open on familyDoc. Otherwise each Revit add or replace call throws
        /// and is caught inside AddParameterToFamily.
        /// </summary>
        public bool AddCalcPointsFamilyParameters(Document familyDoc, CalcPointsFamilyKind kind)
        {
            // Checked before the switch so no branch runs without a document; kind goes into the
            // log text so the failed request can still be traced. The private methods repeat this
            // check, but reached through here it always passes.
            if (familyDoc == null)
            {
                $"FamilySharedParameterUploader.AddCalcPointsFamilyParameters: familyDoc is null for kind '{kind}', returning false".Log();
                return false;
            }
            // IsFamilyDocument is false for a project document. Such a document is turned away
            // here with false before any shared file lookup or FamilyManager call is made.
            if (!familyDoc.IsFamilyDocument)
            {
                $"FamilySharedParameterUploader.AddCalcPointsFamilyParameters: familyDoc is not a family document for kind '{kind}', returning false".Log();
                return false;
            }

            try
            {
                // Each case returns the private method's own bool directly. Those methods catch
                // their own exceptions, so the catch around this switch only sees what escapes
                // them.
                switch (kind)
                {
                    // The level-hosted and face-hosted main kinds fall through to the same method
                    // and receive exactly the same settings and results parameters. A main kind
                    // that needs a different set would need its own case.
                    case CalcPointsFamilyKind.LevelHostedMain:
                    case CalcPointsFamilyKind.FaceHostedMain:
                        return AddParentCalcPointsFamilyParameters(familyDoc);
                    // Illuminance is the only metric kind whose method adds two statistic sets,
                    // total and direct, which gives ten metric parameters instead of five.
                    case CalcPointsFamilyKind.Illuminance:
                        return AddIlluminanceFamilyParameters(familyDoc);
                    case CalcPointsFamilyKind.Luminance:
                        return AddLuminanceFamilyParameters(familyDoc);
                    case CalcPointsFamilyKind.Exitance:
                        return AddExitanceFamilyParameters(familyDoc);
                    case CalcPointsFamilyKind.DaylightFactor:
                        return AddDaylightFactorParameters(familyDoc);
                    // The kind-to-method mapping is written by hand, and the names do not line up:
                    // UnifiedGlareRating goes to AddUGRParameters and Horticulture to
                    // AddPPFDParameters. An enum member without a case here falls to the default
                    // branch.
                    case CalcPointsFamilyKind.UnifiedGlareRating:
                        return AddUGRParameters(familyDoc);
                    case CalcPointsFamilyKind.Horticulture:
                        return AddPPFDParameters(familyDoc);
                    case CalcPointsFamilyKind.CylindricalIlluminance:
                        return AddCylindricalIlluminanceParameters(familyDoc);
                    // The cylindrical-to-illuminance kind has its own method rather than sharing
                    // the cylindrical one. Its statistics are separate SharedParameter members
                    // with their own definitions.
                    case CalcPointsFamilyKind.CylindricalIlluminanceToIlluminance:
                        return AddCylindricalIlluminanceToIlluminanceParameters(familyDoc);
                    // Reached for an enum member that has no case, or an integer cast to the enum
                    // that matches no member. It is logged and returns false without touching the
                    // document.
                    default:
                        $"FamilySharedParameterUploader.AddCalcPointsFamilyParameters: Unknown kind '{kind}', returning false".Log();
                        return false;
                }
            }
            catch (Exception ex)
            {
                // The exception is logged together with the kind and turned into false, so this
                // method never throws to its caller.
                ex.Log($"FamilySharedParameterUploader.AddCalcPointsFamilyParameters: Exception for kind '{kind}'");
                return false;
            }
        }


        /// <summary>
        /// Builds the main calc-points family. It adds settings parameters under the Constraints
        /// group and aggregated results parameters under Analysis Results, all as instance
        /// parameters, then sorts the family parameters. It reads two definition groups by name,
        /// the calc points group and the results group. It does not use the nested results group or
        /// AddGenericResultsParameters, so main families get none of the generic metric-family
        /// parameters.
        /// </summary>
        private bool AddParentCalcPointsFamilyParameters(Document familyDoc)
        {
            if (familyDoc == null)
            {
                "FamilySharedParameterUploader.AddParentCalcPointsFamilyParameters: familyDoc is null, returning false".Log();
                return false;
            }

            if (!familyDoc.IsFamilyDocument)
            {
                "FamilySharedParameterUploader.AddParentCalcPointsFamilyParameters: familyDoc is not a family document, returning false".Log();
                return false;
            }

            // The document checks repeat the dispatcher's. The manager check cannot fail for a
            // constructed instance, because the constructor rejects null and the field is
            // readonly.
            if (_sharedParametersManager == null)
            {
                "FamilySharedParameterUploader.AddParentCalcPointsFamilyParameters: _sharedParametersManager is null, returning false".Log();
                return false;
            }

            try
            {
                // The file is requested with createNew set to true. A null result still returns
                // false before any parameter is touched, so an unavailable file leaves the family
                // unchanged.
                var file = _sharedParametersManager.GetMainSharedParametersFile(createNew: true);
                if (file == null)
                {
                    "FamilySharedParameterUploader.AddParentCalcPointsFamilyParameters: GetMainSharedParametersFile returned null, returning false".Log();
                    return false;
                }

                // Assigned from GetParameterGroup below. When that lookup yields null,
                // AddParameterToFamily's own definitionGroup check logs and skips each of the
                // thirty settings calls. The method then carries on to the results group.
                DefinitionGroup? calcPointsDefinitionGroup;

                // ForgeTypeId for the Constraints group. This single variable is passed to every
                // call in the method and is reassigned to AnalysisResults before the first results
                // call. Where that reassignment sits therefore decides which group each parameter
                // appears under.
                var group = GroupTypeId.Constraints;

                // Calc Points group parameters
                calcPointsDefinitionGroup = ParameterManagerBase.GetParameterGroup(file, SharedParameterMainFileCreator.CalcPointsDefinitionGroupName);
                // Thirty settings parameters follow, from name through line meter aiming point Z,
                // all passed true for instance so each placed instance carries its own values.
                // Their order here mostly matters for logging, because SortParameters reorders the
                // family at the end when it succeeds.
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsName, group, true); // Name
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsMetrics, group, true); // Metrics
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsCalculationModes, group, true); // CalculationModes
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsIsDaylightExterior, group, true); // IsDaylightExterior
                // The area settings are U and V pairs for spacing and offset plus a W offset, then
                // boundary offset, rotation and flags. A new entry needs both a SharedParameter
                // member and a matching definition in the calc points group of the shared file.
                // Otherwise GetParameterDefinition returns null and the call logs and skips.
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaPointsSpacingU, group, true); // AreaPointsSpacingU
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaPointsSpacingV, group, true); // AreaPointsSpacingV
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaPointsOffsetU, group, true); // AreaPointsOffsetU
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaPointsOffsetV, group, true); // AreaPointsOffsetV
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaPointsOffsetW, group, true); // AreaPointsOffsetW
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaBoundaryOffset, group, true); // AreaBoundaryOffset
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaPointsRotation, group, true); // AreaPointsRotation
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaAutoRotatePoints, group, true); // AreaAutoRotatePoints
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaCenterPoints, group, true); // AreaCenterPoints
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaIncludePointsInHoles, group, true); // AreaIncludePointsInHoles
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaIncludePointsOnBoundary, group, true); // AreaIncludePointsOnBoundary
                // The area meter aiming settings store the aiming point as three separate X, Y and
                // Z parameters rather than one value. Each coordinate is added, and can fail, on
                // its own.
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaMeterAimingMode, group, true); // AreaMeterAimingMode
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaMeterOrient, group, true); // AreaMeterOrient
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaMeterTilt, group, true); // AreaMeterTilt
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaMeterAimingPointX, group, true); // AreaMeterAimingPointX
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaMeterAimingPointY, group, true); // AreaMeterAimingPointY
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsAreaMeterAimingPointZ, group, true); // AreaMeterAimingPointZ
                // The line settings repeat the area meter aiming set: mode, orient, tilt and X/Y/Z
                // aiming point. They have a single spacing value instead of U/V pairs, plus
                // centring within segments and an offset line count.
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsLinePointsSpacing, group, true); // LinePointsSpacing
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsLineCenterPointsWithinSegments, group, true); // LineCenterPointsWithinSegments
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsLineOffsetLinesCount, group, true); // LineOffsetLinesCount
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsLineMeterAimingMode, group, true); // LineMeterAimingMode
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsLineMeterOrient, group, true); // LineMeterOrient
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsLineMeterTilt, group, true); // LineMeterTilt
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsLineMeterAimingPointX, group, true); // LineMeterAimingPointX
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsLineMeterAimingPointY, group, true); // LineMeterAimingPointY
                AddParameterToFamily(familyDoc, calcPointsDefinitionGroup, SharedParameter.CalcPointsLineMeterAimingPointZ, group, true); // LineMeterAimingPointZ

                // Same nullable pattern as the calc points group. If the results lookup yields
                // null, every results, Enabled, Calculated, Updated and ratio call below logs and
                // skips, yet the method still reaches SortParameters and returns true.
                DefinitionGroup? resultsDefinitionGroup;

                // Calc Points Results group parameters
                resultsDefinitionGroup = ParameterManagerBase.GetParameterGroup(file, SharedParameterMainFileCreator.CalcPointsResultsGroupName);
                // Switched before the first results call. If it came later, the results parameters
                // added before it would be filed under Constraints with the settings.
                group = GroupTypeId.AnalysisResults;

                // Three summary parameters come first. Then come eight statistic blocks, each with
                // Average, Minimum, Maximum, RangeMinimum, RangeMaximum, PointsInRange,
                // MaximumUniformityGradient and CoefficientOfVariation. That is 8 blocks × 8 = 64
                // calls, ending with the Daylighting cylindrical-to-illuminance block.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsCount, group, true); // PointsCount
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingSite, group, true); // DaylightingSite
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCondition, group, true); // DaylightingCondition
                // The Default illuminance block holds the total statistics. The block after it
                // repeats the same eight suffixes with Direct in the name, a split that appears
                // only for illuminance.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceAverage, group, true); // DefaultIlluminanceAverage
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceMinimum, group, true); // DefaultIlluminanceMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceMaximum, group, true); // DefaultIlluminanceMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceRangeMinimum, group, true); // DefaultIlluminanceRangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceRangeMaximum, group, true); // DefaultIlluminanceRangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminancePointsInRange, group, true); // DefaultIlluminancePointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceMaximumUniformityGradient, group, true); // DefaultIlluminanceMaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceCoefficientOfVariation, group, true); // DefaultIlluminanceCoefficientOfVariation
                // Direct illuminance has statistic blocks and ratios in these lists but no
                // Enabled, Calculated or Updated flag of its own among the flag lists below.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceAverage, group, true); // DefaultDirectIlluminanceAverage
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceMinimum, group, true); // DefaultDirectIlluminanceMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceMaximum, group, true); // DefaultDirectIlluminanceMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceRangeMinimum, group, true); // DefaultDirectIlluminanceRangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceRangeMaximum, group, true); // DefaultDirectIlluminanceRangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminancePointsInRange, group, true); // DefaultDirectIlluminancePointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceMaximumUniformityGradient, group, true); // DefaultDirectIlluminanceMaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceCoefficientOfVariation, group, true); // DefaultDirectIlluminanceCoefficientOfVariation
                // Cylindrical illuminance appears as Default, Emergency and Daylighting blocks of
                // eight each, in that order. The cylindrical-to-illuminance blocks that follow use
                // the same three variants in the same order.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceAverage, group, true); // DefaultCylindricalIlluminanceAverage
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMinimum, group, true); // DefaultCylindricalIlluminanceMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximum, group, true); // DefaultCylindricalIlluminanceMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceRangeMinimum, group, true); // DefaultCylindricalIlluminanceRangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceRangeMaximum, group, true); // DefaultCylindricalIlluminanceRangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminancePointsInRange, group, true); // DefaultCylindricalIlluminancePointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximumUniformityGradient, group, true); // DefaultCylindricalIlluminanceMaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceCoefficientOfVariation, group, true); // DefaultCylindricalIlluminanceCoefficientOfVariation
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceAverage, group, true); // EmergencyCylindricalIlluminanceAverage
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMinimum, group, true); // EmergencyCylindricalIlluminanceMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximum, group, true); // EmergencyCylindricalIlluminanceMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceRangeMinimum, group, true); // EmergencyCylindricalIlluminanceRangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceRangeMaximum, group, true); // EmergencyCylindricalIlluminanceRangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminancePointsInRange, group, true); // EmergencyCylindricalIlluminancePointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximumUniformityGradient, group, true); // EmergencyCylindricalIlluminanceMaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceCoefficientOfVariation, group, true); // EmergencyCylindricalIlluminanceCoefficientOfVariation
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceAverage, group, true); // DaylightingCylindricalIlluminanceAverage
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMinimum, group, true); // DaylightingCylindricalIlluminanceMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximum, group, true); // DaylightingCylindricalIlluminanceMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceRangeMinimum, group, true); // DaylightingCylindricalIlluminanceRangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceRangeMaximum, group, true); // DaylightingCylindricalIlluminanceRangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminancePointsInRange, group, true); // DaylightingCylindricalIlluminancePointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximumUniformityGradient, group, true); // DaylightingCylindricalIlluminanceMaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceCoefficientOfVariation, group, true); // DaylightingCylindricalIlluminanceCoefficientOfVariation
                // The three cylindrical-to-illuminance blocks, 3 × 8 = 24 calls. Each variant also
                // has matching Enabled, Calculated and Updated flags and six ratio parameters
                // further down.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverage, group, true); // DefaultCylindricalIlluminanceToIlluminanceAverage
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimum, group, true); // DefaultCylindricalIlluminanceToIlluminanceMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximum, group, true); // CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceRangeMinimum, group, true); // DefaultCylindricalIlluminanceToIlluminanceRangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceRangeMaximum, group, true); // DefaultCylindricalIlluminanceToIlluminanceRangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminancePointsInRange, group, true); // DefaultCylindricalIlluminanceToIlluminancePointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumUniformityGradient, group, true); // DefaultCylindricalIlluminanceToIlluminanceMaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceCoefficientOfVariation, group, true); // DefaultCylindricalIlluminanceToIlluminanceCoefficientOfVariation
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverage, group, true); // EmergencyCylindricalIlluminanceToIlluminanceAverage
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimum, group, true); // EmergencyCylindricalIlluminanceToIlluminanceMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximum, group, true); // CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceRangeMinimum, group, true); // EmergencyCylindricalIlluminanceToIlluminanceRangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceRangeMaximum, group, true); // EmergencyCylindricalIlluminanceToIlluminanceRangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminancePointsInRange, group, true); // EmergencyCylindricalIlluminanceToIlluminancePointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumUniformityGradient, group, true); // EmergencyCylindricalIlluminanceToIlluminanceMaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceCoefficientOfVariation, group, true); // EmergencyCylindricalIlluminanceToIlluminanceCoefficientOfVariation
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverage, group, true); // DaylightingCylindricalIlluminanceToIlluminanceAverage
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimum, group, true); // DaylightingCylindricalIlluminanceToIlluminanceMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximum, group, true); // CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceRangeMinimum, group, true); // DaylightingCylindricalIlluminanceToIlluminanceRangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceRangeMaximum, group, true); // DaylightingCylindricalIlluminanceToIlluminanceRangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminancePointsInRange, group, true); // DaylightingCylindricalIlluminanceToIlluminancePointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumUniformityGradient, group, true); // DaylightingCylindricalIlluminanceToIlluminanceMaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceCoefficientOfVariation, group, true); // DaylightingCylindricalIlluminanceToIlluminanceCoefficientOfVariation

                // Default Luminance Diffuse parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseAverage, group, true); // Average
                // This block and the ones after it repeat the eight-statistic pattern thirteen
                // times. Default has luminance diffuse, exitance and UnifiedGlareRating. Emergency
                // has illuminance, direct illuminance, luminance diffuse, exitance and
                // UnifiedGlareRating. Daylighting has illuminance, luminance diffuse, exitance and
                // daylight factor. Horticulture adds one more, so 13 × 8 = 104 calls.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffusePointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Default Exitance parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceAverage, group, true); // Average
                // Exitance statistics appear in all three variants, Default, Emergency and
                // Daylighting, each block using the same eight suffixes in the same order.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitancePointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Default UGR parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingAverage, group, true); // Average
                // UnifiedGlareRating has Default and Emergency blocks but no Daylighting block.
                // Its Enabled, Calculated and Updated flags and its ratios follow the same
                // two-variant pattern.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingPointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Emergency Illuminance parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceAverage, group, true); // Average
                // Emergency has a Direct illuminance block just as Default does, while Daylighting
                // has none. Daylighting instead has a DaylightFactor block that the other two
                // variants lack.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminancePointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Emergency Direct Illuminance parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceAverage, group, true); // Average
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminancePointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Emergency Luminance Diffuse parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseAverage, group, true); // Average
                // Luminance diffuse is present in all three variants. Each block contributes eight
                // statistics plus, further down, six ratios and three flags.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffusePointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Emergency Exitance parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceAverage, group, true); // Average
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitancePointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Emergency UGR parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingAverage, group, true); // Average
                // The Emergency UnifiedGlareRating block closes the Emergency statistic blocks.
                // The Daylighting blocks start next and have no UnifiedGlareRating entry.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingPointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Daylighting Illuminance parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceAverage, group, true); // Average
                // Daylighting illuminance is added without a Direct counterpart, unlike Default
                // and Emergency. It is the first of four Daylighting blocks.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminancePointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Daylighting Luminance Diffuse parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseAverage, group, true); // Average
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffusePointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Daylighting Exitance parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceAverage, group, true); // Average
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitancePointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Daylighting DaylightFactor parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorAverage, group, true); // Average
                // DaylightFactor statistics exist only in the Daylighting variant here, and the
                // same holds for its Enabled, Calculated, Updated and ratio parameters.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorPointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Horticulture PPFD parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverage, group, true); // Average
                // Horticulture has a single variant rather than Default, Emergency and
                // Daylighting. These names carry a Horticulture part; the statistics added by
                // AddPPFDParameters use CalcPointsPhotosyntheticPhotonFluxDensity without it, so
                // they are different SharedParameter members.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimum, group, true); // Minimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximum, group, true); // Maximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityRangeMinimum, group, true); // RangeMinimum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityRangeMaximum, group, true); // RangeMaximum
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityPointsInRange, group, true); // PointsInRange
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumUniformityGradient, group, true); // MaximumUniformityGradient
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityCoefficientOfVariation, group, true); // CoefficientOfVariation
                // Enabled parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceEnabled, group, true); // DefaultIlluminanceEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseEnabled, group, true); // DefaultLuminanceDiffuseEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceEnabled, group, true); // DefaultExitanceEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingEnabled, group, true); // DefaultUnifiedGlareRatingEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceEnabled, group, true); // EmergencyIlluminanceEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseEnabled, group, true); // EmergencyLuminanceDiffuseEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceEnabled, group, true); // EmergencyExitanceEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingEnabled, group, true); // EmergencyUnifiedGlareRatingEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceEnabled, group, true); // DaylightingIlluminanceEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseEnabled, group, true); // DaylightingLuminanceDiffuseEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceEnabled, group, true); // DaylightingExitanceEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorEnabled, group, true); // DaylightingDaylightFactorEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityEnabled, group, true); // HorticulturePhotosyntheticPhotonFluxDensityEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceEnabled, group, true); // DefaultCylindricalIlluminanceEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceEnabled, group, true); // EmergencyCylindricalIlluminanceEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceEnabled, group, true); // DaylightingCylindricalIlluminanceEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceEnabled, group, true); // DefaultCylindricalIlluminanceToIlluminanceEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceEnabled, group, true); // EmergencyCylindricalIlluminanceToIlluminanceEnabled
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceEnabled, group, true); // DaylightingCylindricalIlluminanceToIlluminanceEnabled
                // Calculated parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceCalculated, group, true); // DefaultIlluminanceCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseCalculated, group, true); // DefaultLuminanceDiffuseCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceCalculated, group, true); // DefaultExitanceCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingCalculated, group, true); // DefaultUnifiedGlareRatingCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceCalculated, group, true); // EmergencyIlluminanceCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseCalculated, group, true); // EmergencyLuminanceDiffuseCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceCalculated, group, true); // EmergencyExitanceCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingCalculated, group, true); // EmergencyUnifiedGlareRatingCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceCalculated, group, true); // DaylightingIlluminanceCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseCalculated, group, true); // DaylightingLuminanceDiffuseCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceCalculated, group, true); // DaylightingExitanceCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorCalculated, group, true); // DaylightingDaylightFactorCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityCalculated, group, true); // HorticulturePhotosyntheticPhotonFluxDensityCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceCalculated, group, true); // DefaultCylindricalIlluminanceCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceCalculated, group, true); // EmergencyCylindricalIlluminanceCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceCalculated, group, true); // DaylightingCylindricalIlluminanceCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceCalculated, group, true); // DefaultCylindricalIlluminanceToIlluminanceCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceCalculated, group, true); // EmergencyCylindricalIlluminanceToIlluminanceCalculated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceCalculated, group, true); // DaylightingCylindricalIlluminanceToIlluminanceCalculated
                // Updated parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceUpdated, group, true); // DefaultIlluminanceUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseUpdated, group, true); // DefaultLuminanceDiffuseUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceUpdated, group, true); // DefaultExitanceUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingUpdated, group, true); // DefaultUnifiedGlareRatingUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceUpdated, group, true); // EmergencyIlluminanceUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseUpdated, group, true); // EmergencyLuminanceDiffuseUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceUpdated, group, true); // EmergencyExitanceUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingUpdated, group, true); // EmergencyUnifiedGlareRatingUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceUpdated, group, true); // DaylightingIlluminanceUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseUpdated, group, true); // DaylightingLuminanceDiffuseUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceUpdated, group, true); // DaylightingExitanceUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorUpdated, group, true); // DaylightingDaylightFactorUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityUpdated, group, true); // HorticulturePhotosyntheticPhotonFluxDensityUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceUpdated, group, true); // DefaultCylindricalIlluminanceUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceUpdated, group, true); // EmergencyCylindricalIlluminanceUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceUpdated, group, true); // DaylightingCylindricalIlluminanceUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceUpdated, group, true); // DefaultCylindricalIlluminanceToIlluminanceUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceUpdated, group, true); // EmergencyCylindricalIlluminanceToIlluminanceUpdated
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceUpdated, group, true); // DaylightingCylindricalIlluminanceToIlluminanceUpdated

                // Holds true, just like the literal passed in every earlier call. The ratio
                // parameters are therefore instance parameters too, and no call in this method
                // creates a type parameter.
                var isInstanceParamater = true;

                // Default ratio parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultIlluminanceMinimumToMaximumRatio, group, isInstanceParamater);
                // The Default ratio set covers illuminance, direct illuminance, exitance,
                // luminance diffuse and UnifiedGlareRating, giving 5 × 6 = 30 calls. Direct
                // illuminance has ratios here even though it has no flags.
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultDirectIlluminanceMinimumToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultExitanceMinimumToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultLuminanceDiffuseMinimumToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMinimumToMaximumRatio, group, isInstanceParamater);
                // Emergency ratio parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyIlluminanceMinimumToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyDirectIlluminanceMinimumToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyExitanceMinimumToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMinimumToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMinimumToMaximumRatio, group, isInstanceParamater);
                // Daylighting ratio parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingIlluminanceMinimumToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingExitanceMinimumToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMinimumToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingDaylightFactorMinimumToMaximumRatio, group, isInstanceParamater);
                // Horticulture ratio parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimumToMaximumRatio, group, isInstanceParamater);
                // Default ratio parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMinimumToMaximumRatio, group, isInstanceParamater);
                // Emergency ratio parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMinimumToMaximumRatio, group, isInstanceParamater);
                // Daylighting ratio parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMinimumToMaximumRatio, group, isInstanceParamater);
                // Conversion default ratio parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio, group, isInstanceParamater);
                // Conversion emergency ratio parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio, group, isInstanceParamater);
                // Conversion Daylighting ratio parameters
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverageToMaximumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverageToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimumToAverageRatio, group, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsDefinitionGroup, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio, group, isInstanceParamater);

                // Sorting runs only after every add, so the new parameters are included. It has
                // its own try/catch, so a sort failure is logged and the method still returns
                // true.
                if (familyDoc.FamilyManager != null)
                {
                    try
                    {
                        // ParametersOrder.Ascending reorders the family's parameters in ascending
                        // order. The call applies to the family's parameters as a whole, not only
                        // those added here.
                        familyDoc.FamilyManager.SortParameters(ParametersOrder.Ascending);
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"FamilySharedParameterUploader.AddParentCalcPointsFamilyParameters: Exception sorting parameters");
                    }
                }

                // True means the whole sequence ran. Individual AddParameterToFamily failures were
                // logged and their null results discarded along the way.
                return true;
            }
            catch (Exception ex)
            {
                // Reached only by exceptions raised outside AddParameterToFamily's own catches,
                // such as from GetMainSharedParametersFile or GetParameterGroup. Parameters added
                // before the throw stay in the family, since nothing in this method removes them.
                ex.Log("FamilySharedParameterUploader.AddParentCalcPointsFamilyParameters: Exception adding parent calc points family parameters");
                return false;
            }
        }

        /// <summary>
        /// Adds the seven parameters every metric family shares. Metric, calculation mode and
        /// nested name go under Text; updated flag, coefficient of variation, maximum uniformity
        /// gradient and points in range go under Analysis Results; all are instance parameters. It
        /// takes the file from its caller instead of fetching it, so the shared file is read once
        /// per metric call.
        /// </summary>
        private bool AddGenericResultsParameters(Document familyDoc, DefinitionFile? file)
        {
            if (familyDoc == null)
            {
                "FamilySharedParameterUploader.AddGenericResultsParameters: familyDoc is null, returning false".Log();
                return false;
            }
            if (!familyDoc.IsFamilyDocument)
            {
                "FamilySharedParameterUploader.AddGenericResultsParameters: familyDoc is not a family document, returning false".Log();
                return false;
            }
            // The metric methods return false on a null file before calling here, so reached
            // through them this check always passes.
            if (file == null)
            {
                "FamilySharedParameterUploader.AddGenericResultsParameters: file is null, returning false".Log();
                return false;
            }

            try
            {
                // Uses the nested results group rather than the results group the main families
                // use. Generic and metric parameters therefore come from separate definitions in
                // the same shared file.
                var resultsNestedDefinitionGroup = ParameterManagerBase.GetParameterGroup(file, SharedParameterMainFileCreator.CalcPointsResultsNestedGroupName);
                // A null group returns false before any add. The metric methods ignore this bool
                // and look up the same group themselves, so that miss is logged again by the
                // caller.
                if (resultsNestedDefinitionGroup == null)
                {
                    "FamilySharedParameterUploader.AddGenericResultsParameters: GetParameterGroup returned null, returning false".Log();
                    return false;
                }

                // Generic results parameters
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsResultsMetric, GroupTypeId.Text, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsResultsCalculationMode, GroupTypeId.Text, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsUpdated, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsCoefficientOfVariation, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsMaximumUniformityGradient, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsPointsInRange, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsNameNested, GroupTypeId.Text, true);
                // True even when single adds returned null. The bool reports only the nested group
                // lookup and unexpected exceptions.
                return true;
            }
            catch (Exception ex)
            {
                ex.Log("FamilySharedParameterUploader.AddGenericResultsParameters: Exception adding generic results parameters");
                return false;
            }
        }

        /// <summary>
        /// Adds the seven generic parameters, then five illuminance and five direct illuminance
        /// statistics (Average, Minimum, Maximum, RangeMinimum, RangeMaximum). At most 7 + 10 = 17
        /// parameters reach the family. Unlike the main family method it does not sort the family
        /// parameters afterwards.
        /// </summary>
        private bool AddIlluminanceFamilyParameters(Document familyDoc)
        {
            if (familyDoc == null)
            {
                "FamilySharedParameterUploader.AddIlluminanceFamilyParameters: familyDoc is null, returning false".Log();
                return false;
            }

            if (!familyDoc.IsFamilyDocument)
            {
                "FamilySharedParameterUploader.AddIlluminanceFamilyParameters: familyDoc is not a family document, returning false".Log();
                return false;
            }

            // The document checks repeat the dispatcher's, and the manager check cannot fail after
            // the constructor's own null check. The later metric methods fold these three tests
            // into one condition.
            if (_sharedParametersManager == null)
            {
                "FamilySharedParameterUploader.AddIlluminanceFamilyParameters: _sharedParametersManager is null, returning false".Log();
                return false;
            }

            try
            {
                // Fetched once here and passed into AddGenericResultsParameters, which uses this
                // reference rather than fetching the file again.
                var file = _sharedParametersManager.GetMainSharedParametersFile(createNew: true);
                if (file == null)
                {
                    "FamilySharedParameterUploader.AddIlluminanceFamilyParameters: GetMainSharedParametersFile returned null, returning false".Log();
                    return false;
                }

                // Instance flag for the ten illuminance calls. The other metric methods pass the
                // literal true instead, which has the same effect.
                var isInstanceParamater = true;

                // Generic parameters go in first. This call's bool is ignored, so a failure there
                // does not stop the illuminance parameters from being attempted.
                AddGenericResultsParameters(familyDoc, file);

                // Looked up again rather than returned from AddGenericResultsParameters; both
                // lookups pass CalcPointsResultsNestedGroupName. If it is null, both this method
                // and the generic one log the miss.
                var resultsNestedDefinitionGroup = ParameterManagerBase.GetParameterGroup(file, SharedParameterMainFileCreator.CalcPointsResultsNestedGroupName);
                if (resultsNestedDefinitionGroup == null)
                {
                    "FamilySharedParameterUploader.AddIlluminanceFamilyParameters: GetParameterGroup returned null, returning false".Log();
                    return false;
                }

                // These names have no Default, Emergency or Daylighting part, unlike the main
                // family lists. The generic calculation mode parameter is the only mode-related
                // entry this family receives.
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsIlluminanceAverage, GroupTypeId.AnalysisResults, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsIlluminanceMinimum, GroupTypeId.AnalysisResults, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsIlluminanceMaximum, GroupTypeId.AnalysisResults, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsIlluminanceRangeMinimum, GroupTypeId.AnalysisResults, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsIlluminanceRangeMaximum, GroupTypeId.AnalysisResults, isInstanceParamater);
                // Direct illuminance adds its own five statistics. No other metric method adds a
                // second set like this.
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsDirectIlluminanceAverage, GroupTypeId.AnalysisResults, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsDirectIlluminanceMinimum, GroupTypeId.AnalysisResults, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsDirectIlluminanceMaximum, GroupTypeId.AnalysisResults, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsDirectIlluminanceRangeMinimum, GroupTypeId.AnalysisResults, isInstanceParamater);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsDirectIlluminanceRangeMaximum, GroupTypeId.AnalysisResults, isInstanceParamater);
                // Returns true once all ten calls have been made, whatever each of them returned.
                return true;
            }
            catch (Exception ex)
            {
                // Only exceptions raised outside AddParameterToFamily's own catches reach here,
                // for example from the file or group lookup. They become false for the dispatcher.
                ex.Log("FamilySharedParameterUploader.AddIlluminanceFamilyParameters: Exception adding illuminance family parameters");
                return false;
            }
        }

        /// <summary>
        /// Luminance family: the generic seven plus five luminance diffuse statistics, at most 12
        /// parameters. It follows the illuminance method's steps with one combined input check.
        /// </summary>
        private bool AddLuminanceFamilyParameters(Document familyDoc)
        {
            // || short-circuits, so IsFamilyDocument is never read on a null document. In the log
            // text, `familyDoc?.IsFamilyDocument` yields a null bool in that case and prints
            // nothing, while the other two flags show which test failed.
            if (familyDoc == null || !familyDoc.IsFamilyDocument || _sharedParametersManager == null)
            {
                $"FamilySharedParameterUploader.AddLuminanceFamilyParameters: Invalid inputs (familyDoc null: {familyDoc == null}, is family: {familyDoc?.IsFamilyDocument}, manager null: {_sharedParametersManager == null}), returning false".Log();
                return false;
            }

            try
            {
                // Same fetch as every other method here, with createNew set to true. A null file
                // ends the method before even the generic parameters are attempted.
                var file = _sharedParametersManager.GetMainSharedParametersFile(createNew: true);
                if (file == null)
                {
                    "FamilySharedParameterUploader.AddLuminanceFamilyParameters: GetMainSharedParametersFile returned null, returning false".Log();
                    return false;
                }

                AddGenericResultsParameters(familyDoc, file);

                var resultsNestedDefinitionGroup = ParameterManagerBase.GetParameterGroup(file, SharedParameterMainFileCreator.CalcPointsResultsNestedGroupName);
                if (resultsNestedDefinitionGroup == null)
                {
                    "FamilySharedParameterUploader.AddLuminanceFamilyParameters: GetParameterGroup returned null, returning false".Log();
                    return false;
                }
                // PointsInRange, MaximumUniformityGradient and CoefficientOfVariation are not
                // repeated per metric here. This family gets them once, without a metric part,
                // from the generic set.
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsLuminanceDiffuseAverage, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsLuminanceDiffuseMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsLuminanceDiffuseMaximum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsLuminanceDiffuseRangeMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsLuminanceDiffuseRangeMaximum, GroupTypeId.AnalysisResults, true);
                return true;
            }
            catch (Exception ex)
            {
                // Any exception not caught inside AddParameterToFamily lands here and becomes
                // false for the dispatcher.
                ex.Log("FamilySharedParameterUploader.AddLuminanceFamilyParameters: Exception adding luminance family parameters");
                return false;
            }
        }

        /// <summary>
        /// Exitance family: the generic seven plus five exitance statistics. Checks, lookups and
        /// failure handling are the same as in the luminance method.
        /// </summary>
        private bool AddExitanceFamilyParameters(Document familyDoc)
        {
            if (familyDoc == null || !familyDoc.IsFamilyDocument || _sharedParametersManager == null)
            {
                $"FamilySharedParameterUploader.AddExitanceFamilyParameters: Invalid inputs (familyDoc null: {familyDoc == null}, is family: {familyDoc?.IsFamilyDocument}, manager null: {_sharedParametersManager == null}), returning false".Log();
                return false;
            }

            try
            {
                var file = _sharedParametersManager.GetMainSharedParametersFile(createNew: true);
                if (file == null)
                {
                    "FamilySharedParameterUploader.AddExitanceFamilyParameters: GetMainSharedParametersFile returned null, returning false".Log();
                    return false;
                }

                // The generic parameters are added again every time a metric method runs. An entry
                // that get_Parameter finds already in the family goes through ReplaceParameter
                // rather than AddParameter.
                AddGenericResultsParameters(familyDoc, file);

                var resultsNestedDefinitionGroup = ParameterManagerBase.GetParameterGroup(file, SharedParameterMainFileCreator.CalcPointsResultsNestedGroupName);
                if (resultsNestedDefinitionGroup == null)
                {
                    "FamilySharedParameterUploader.AddExitanceFamilyParameters: GetParameterGroup returned null, returning false".Log();
                    return false;
                }
                // Exitance statistics with the same five suffixes every metric method uses, all
                // passed to the AnalysisResults group as instance parameters.
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsExitanceAverage, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsExitanceMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsExitanceMaximum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsExitanceRangeMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsExitanceRangeMaximum, GroupTypeId.AnalysisResults, true);
                return true;
            }
            catch (Exception ex)
            {
                ex.Log("FamilySharedParameterUploader.AddExitanceFamilyParameters: Exception adding exitance family parameters");
                return false;
            }
        }

        /// <summary>
        /// Daylight factor family: the generic seven plus five CalcPointsDaylightFactor statistics.
        /// These are different SharedParameter members from the CalcPointsDaylightingDaylightFactor
        /// ones used for the main family.
        /// </summary>
        private bool AddDaylightFactorParameters(Document familyDoc)
        {
            if (familyDoc == null || !familyDoc.IsFamilyDocument || _sharedParametersManager == null)
            {
                $"FamilySharedParameterUploader.AddDaylightFactorParameters: Invalid inputs (familyDoc null: {familyDoc == null}, is family: {familyDoc?.IsFamilyDocument}, manager null: {_sharedParametersManager == null}), returning false".Log();
                return false;
            }

            try
            {
                // If the file is unavailable nothing is added, not even the generic parameters,
                // because this return comes before AddGenericResultsParameters.
                var file = _sharedParametersManager.GetMainSharedParametersFile(createNew: true);
                if (file == null)
                {
                    "FamilySharedParameterUploader.AddDaylightFactorParameters: GetMainSharedParametersFile returned null, returning false".Log();
                    return false;
                }

                AddGenericResultsParameters(familyDoc, file);

                var resultsNestedDefinitionGroup = ParameterManagerBase.GetParameterGroup(file, SharedParameterMainFileCreator.CalcPointsResultsNestedGroupName);
                // When this fires, AddGenericResultsParameters has already hit the same null group
                // and returned false. A missing nested group therefore gives two log lines and no
                // additions.
                if (resultsNestedDefinitionGroup == null)
                {
                    "FamilySharedParameterUploader.AddDaylightFactorParameters: GetParameterGroup returned null, returning false".Log();
                    return false;
                }
                // Five daylight factor statistics. Each definition is looked up in the nested
                // group; a missing one is logged and skipped without affecting the others.
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsDaylightFactorAverage, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsDaylightFactorMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsDaylightFactorMaximum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsDaylightFactorRangeMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsDaylightFactorRangeMaximum, GroupTypeId.AnalysisResults, true);
                return true;
            }
            catch (Exception ex)
            {
                ex.Log("FamilySharedParameterUploader.AddDaylightFactorParameters: Exception adding daylight factor parameters");
                return false;
            }
        }

        /// <summary>
        /// UGR family: the generic seven plus five UnifiedGlareRating statistics. Validation,
        /// lookup and failure handling are the same as in the other metric methods.
        /// </summary>
        private bool AddUGRParameters(Document familyDoc)
        {
            if (familyDoc == null || !familyDoc.IsFamilyDocument || _sharedParametersManager == null)
            {
                $"FamilySharedParameterUploader.AddUGRParameters: Invalid inputs (familyDoc null: {familyDoc == null}, is family: {familyDoc?.IsFamilyDocument}, manager null: {_sharedParametersManager == null}), returning false".Log();
                return false;
            }

            try
            {
                var file = _sharedParametersManager.GetMainSharedParametersFile(createNew: true);
                if (file == null)
                {
                    "FamilySharedParameterUploader.AddUGRParameters: GetMainSharedParametersFile returned null, returning false".Log();
                    return false;
                }

                // Generic parameters first, with the bool ignored. The group lookup below decides
                // whether the five statistics are attempted.
                AddGenericResultsParameters(familyDoc, file);

                var resultsNestedDefinitionGroup = ParameterManagerBase.GetParameterGroup(file, SharedParameterMainFileCreator.CalcPointsResultsNestedGroupName);
                if (resultsNestedDefinitionGroup == null)
                {
                    "FamilySharedParameterUploader.AddUGRParameters: GetParameterGroup returned null, returning false".Log();
                    return false;
                }
                // Whether each of these ends up in the family depends on the nested group holding
                // a matching external definition. Missing ones are logged inside
                // AddParameterToFamily and skipped.
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsUnifiedGlareRatingAverage, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsUnifiedGlareRatingMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsUnifiedGlareRatingMaximum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsUnifiedGlareRatingRangeMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsUnifiedGlareRatingRangeMaximum, GroupTypeId.AnalysisResults, true);
                return true;
            }
            catch (Exception ex)
            {
                ex.Log("FamilySharedParameterUploader.AddUGRParameters: Exception adding UGR parameters");
                return false;
            }
        }

        /// <summary>
        /// PPFD family: the generic seven plus five CalcPointsPhotosyntheticPhotonFluxDensity
        /// statistics. Checks, lookups and failure handling are the same as in the other metric
        /// methods.
        /// </summary>
        private bool AddPPFDParameters(Document familyDoc)
        {
            if (familyDoc == null || !familyDoc.IsFamilyDocument || _sharedParametersManager == null)
            {
                $"FamilySharedParameterUploader.AddPPFDParameters: Invalid inputs (familyDoc null: {familyDoc == null}, is family: {familyDoc?.IsFamilyDocument}, manager null: {_sharedParametersManager == null}), returning false".Log();
                return false;
            }

            try
            {
                var file = _sharedParametersManager.GetMainSharedParametersFile(createNew: true);
                if (file == null)
                {
                    "FamilySharedParameterUploader.AddPPFDParameters: GetMainSharedParametersFile returned null, returning false".Log();
                    return false;
                }

                // Adds the seven generic parameters before the metric-specific ones, with the
                // return value ignored as in the sibling methods.
                AddGenericResultsParameters(familyDoc, file);

                var resultsNestedDefinitionGroup = ParameterManagerBase.GetParameterGroup(file, SharedParameterMainFileCreator.CalcPointsResultsNestedGroupName);
                if (resultsNestedDefinitionGroup == null)
                {
                    "FamilySharedParameterUploader.AddPPFDParameters: GetParameterGroup returned null, returning false".Log();
                    return false;
                }
                // These names lack the Horticulture part used in the main family lists, so they
                // resolve to different definitions.
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityAverage, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityMaximum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityRangeMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityRangeMaximum, GroupTypeId.AnalysisResults, true);
                return true;
            }
            catch (Exception ex)
            {
                ex.Log("FamilySharedParameterUploader.AddPPFDParameters: Exception adding PPFD parameters");
                return false;
            }
        }

        /// <summary>
        /// Cylindrical illuminance family: the generic seven plus five cylindrical statistics,
        /// following the same fetch, generic add, group lookup and add sequence as the other metric
        /// methods.
        /// </summary>
        private bool AddCylindricalIlluminanceParameters(Document familyDoc)
        {
            if (familyDoc == null || !familyDoc.IsFamilyDocument || _sharedParametersManager == null)
            {
                $"FamilySharedParameterUploader.AddCylindricalIlluminanceParameters: Invalid inputs (familyDoc null: {familyDoc == null}, is family: {familyDoc?.IsFamilyDocument}, manager null: {_sharedParametersManager == null}), returning false".Log();
                return false;
            }
            try
            {
                var file = _sharedParametersManager.GetMainSharedParametersFile(createNew: true);
                if (file == null)
                {
                    "FamilySharedParameterUploader.AddCylindricalIlluminanceParameters: GetMainSharedParametersFile returned null, returning false".Log();
                    return false;
                }

                // Same ordering as its siblings: generic parameters first, then a second lookup of
                // the nested group for the metric statistics.
                AddGenericResultsParameters(familyDoc, file);

                var resultsNestedDefinitionGroup = ParameterManagerBase.GetParameterGroup(file, SharedParameterMainFileCreator.CalcPointsResultsNestedGroupName);
                if (resultsNestedDefinitionGroup == null)
                {
                    "FamilySharedParameterUploader.AddCylindricalIlluminanceParameters: GetParameterGroup returned null, returning false".Log();
                    return false;
                }
                // Cylindrical statistics without a Default, Emergency or Daylighting part, unlike
                // the three cylindrical blocks in the main family lists.
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsCylindricalIlluminanceAverage, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsCylindricalIlluminanceMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsCylindricalIlluminanceMaximum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsCylindricalIlluminanceRangeMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsCylindricalIlluminanceRangeMaximum, GroupTypeId.AnalysisResults, true);
                return true;
            }
            catch (Exception ex)
            {
                ex.Log("FamilySharedParameterUploader.AddCylindricalIlluminanceParameters: Exception adding cylindrical illuminance parameters");
                return false;
            }
        }

        /// <summary>
        /// Cylindrical-to-illuminance family: the generic seven plus five
        /// CalcPointsCylindricalIlluminanceToIlluminance statistics, handled the same way as the
        /// other metric methods.
        /// </summary>
        private bool AddCylindricalIlluminanceToIlluminanceParameters(Document familyDoc)
        {
            if (familyDoc == null || !familyDoc.IsFamilyDocument || _sharedParametersManager == null)
            {
                $"FamilySharedParameterUploader.AddCylindricalIlluminanceToIlluminanceParameters: Invalid inputs (familyDoc null: {familyDoc == null}, is family: {familyDoc?.IsFamilyDocument}, manager null: {_sharedParametersManager == null}), returning false".Log();
                return false;
            }

            try
            {
                var file = _sharedParametersManager.GetMainSharedParametersFile(createNew: true);
                if (file == null)
                {
                    "FamilySharedParameterUploader.AddCylindricalIlluminanceToIlluminanceParameters: GetMainSharedParametersFile returned null, returning false".Log();
                    return false;
                }

                // The generic parameters are attempted even if they already exist; those found by
                // get_Parameter are replaced with the requested group and instance setting.
                AddGenericResultsParameters(familyDoc, file);

                var resultsNestedDefinitionGroup = ParameterManagerBase.GetParameterGroup(file, SharedParameterMainFileCreator.CalcPointsResultsNestedGroupName);
                if (resultsNestedDefinitionGroup == null)
                {
                    "FamilySharedParameterUploader.AddCylindricalIlluminanceToIlluminanceParameters: GetParameterGroup returned null, returning false".Log();
                    return false;
                }
                // As in the other metric methods, a null return from any of these five is logged
                // inside AddParameterToFamily and ignored here.
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceAverage, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceMaximum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceRangeMinimum, GroupTypeId.AnalysisResults, true);
                AddParameterToFamily(familyDoc, resultsNestedDefinitionGroup, SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceRangeMaximum, GroupTypeId.AnalysisResults, true);
                return true;
            }
            catch (Exception ex)
            {
                // Exceptions from the file or group lookup end here as false. Parameters already
                // added in this call remain in the family.
                ex.Log("FamilySharedParameterUploader.AddCylindricalIlluminanceToIlluminanceParameters: Exception adding cylindrical illuminance to illuminance parameters");
                return false;
            }
        }

        /// <summary>
        /// Add-or-replace step used by every list above. It resolves the definition for
        /// sharedParameter in definitionGroup. Then it adds it to the family, or replaces the
        /// family parameter already tied to that definition, using the given group and instance
        /// flag. It returns the resulting FamilyParameter, or null after logging for a missing
        /// input, a missing or non-external definition, or a Revit exception. Being protected, it
        /// is also reachable from derived classes.
        /// </summary>
        protected FamilyParameter? AddParameterToFamily(Document doc, DefinitionGroup? definitionGroup, SharedParameter sharedParameter, ForgeTypeId group, bool instanceParameter)
        {
            if (doc == null)
            {
                $"FamilySharedParameterUploader.AddParameterToFamily: doc is null for parameter '{sharedParameter}', returning null".Log();
                return null;
            }

            // A null group is what every call receives when a GetParameterGroup lookup missed in
            // the main family method. Each such call ends here with one log line naming its
            // parameter.
            if (definitionGroup == null)
            {
                $"FamilySharedParameterUploader.AddParameterToFamily: definitionGroup is null for parameter '{sharedParameter}', returning null".Log();
                return null;
            }

            // All reads and writes below go through FamilyManager, so without it nothing can be
            // looked up or added and the call returns null.
            if (doc.FamilyManager == null)
            {
                $"FamilySharedParameterUploader.AddParameterToFamily: doc.FamilyManager is null for parameter '{sharedParameter}', returning null".Log();
                return null;
            }

            try
            {
                // GetParameterDefinition resolves the SharedParameter value within the given
                // group. A null result is logged with the enum value, and nothing is added for it.
                var definition = ParameterManagerBase.GetParameterDefinition(definitionGroup, sharedParameter);
                if (definition == null)
                {
                    $"FamilySharedParameterUploader.AddParameterToFamily: GetParameterDefinition returned null for parameter '{sharedParameter}', returning null".Log();
                    return null;
                }

                // FamilyManager.AddParameter and ReplaceParameter both take an ExternalDefinition,
                // the definition type read from a shared parameter file. The pattern match both
                // tests the type and binds externalDefinition for those calls.
                if (!(definition is ExternalDefinition externalDefinition))
                {
                    $"FamilySharedParameterUploader.AddParameterToFamily: Definition is not an ExternalDefinition for parameter '{sharedParameter}', returning null".Log();
                    return null;
                }

                // Starts null, so a failed lookup counts as not present and the method moves on to
                // AddParameter.
                FamilyParameter? existingParameter = null;
                try
                {
                    // get_Parameter is the C# form of FamilyManager's indexed Parameter property
                    // taking a Definition. It gives the family parameter already using this
                    // definition, or null when there is none.
                    existingParameter = doc.FamilyManager.get_Parameter(definition);
                }
                catch (Exception ex)
                {
                    // The lookup exception is logged but not rethrown. existingParameter stays
                    // null, so the add path is tried next.
                    ex.Log($"FamilySharedParameterUploader.AddParameterToFamily: Exception getting existing parameter '{sharedParameter}'");
                }

                // Picks between the two FamilyManager calls: absent parameters are added, present
                // ones replaced. Running the upload again on a prepared family takes the replace
                // path for every entry it finds.
                if (existingParameter == null)
                {
                    try
                    {
                        // AddParameter with an ExternalDefinition creates a shared family
                        // parameter in the given ForgeTypeId group. It is an instance parameter
                        // when instanceParameter is true and a type parameter otherwise.
                        return doc.FamilyManager.AddParameter(externalDefinition, group, instanceParameter);
                    }
                    catch (Exception ex)
                    {
                        // Each Revit call has its own catch, so the log says whether the add or
                        // the replace failed. The caller gets null rather than an exception.
                        ex.Log($"FamilySharedParameterUploader.AddParameterToFamily: Exception adding parameter '{sharedParameter}'");
                        return null;
                    }
                }
                else
                {
                    try
                    {
                        // ReplaceParameter swaps the existing family parameter for the shared one
                        // and passes the requested group and instance flag along with it.
                        return doc.FamilyManager.ReplaceParameter(existingParameter, externalDefinition, group, instanceParameter);
                    }
                    catch (Exception ex)
                    {
                        // A replace failure is logged with the parameter name and returns null.
                        // The calling list continues with its next entry.
                        ex.Log($"FamilySharedParameterUploader.AddParameterToFamily: Exception replacing parameter '{sharedParameter}'");
                        return null;
                    }
                }
            }
            catch (Exception ex)
            {
                // Catches anything from the definition lookup or type test above, since the
                // FamilyManager calls already have their own catches. Whatever lands here is
                // logged and returned as null like every other failure.
                ex.Log($"FamilySharedParameterUploader.AddParameterToFamily: Unexpected exception for parameter '{sharedParameter}'");
                return null;
            }
        }
    }
}
