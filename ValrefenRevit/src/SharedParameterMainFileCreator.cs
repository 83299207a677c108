/*
 * Builds the add-in's main shared parameter file by filling in the two overrides of
 * SharedParameterFileCreator. DefineFileInfo supplies the file location, and
 * AddNewParametersToFile registers the parameter definitions under eight group names. Each group
 * name is formatted once, in a static initializer, from ApplicationData.ProductNameId plus a fixed
 * suffix, so every instance writes into the same groups. The two overrides fail differently. A
 * failure while locating the file is logged and becomes a null return, while a failure during
 * registration is logged and rethrown. This lets a caller tell a missing path apart from an
 * interrupted definition run.
 */
namespace Valrefen.Revit
{
    using Valrefen.Core;

    using Autodesk.Revit.DB;
    using System;
    using System.IO;

    /// <summary>
    /// The platform attribute lets the .NET platform-compatibility analyzer warn when code that may
    /// run on non-Windows targets calls into this class. It has no effect at run time: it marks the
    /// requirement rather than enforcing it, and removing it would let such callers compile without
    /// the warning.
    /// </summary>
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class SharedParameterMainFileCreator : SharedParameterFileCreator
    {
        #region Public Fields

        /// <summary>
        /// The Revit shared parameter group name for the View component parameters.
        /// </summary>
        public static readonly string ViewGroupName = string.Format("{0} {1}", ApplicationData.ProductNameId, "View");

        /// <summary>
        /// The Revit shared parameter group name for the LuminaireInstance component parameters.
        /// </summary>
        public static readonly string LuminaireInstanceGroupName = string.Format("{0} {1}", ApplicationData.ProductNameId, "Luminaire Instance");

        /// <summary>
        /// The Revit shared parameter group name for the LuminaireType component parameters.
        /// </summary>
        public static readonly string LuminaireTypeGroupName = string.Format("{0} {1}", ApplicationData.ProductNameId, "Luminaire Type");

        /// <summary>
        /// The Revit shared parameter group name for the CalcPointsDefinition component parameters.
        /// </summary>
        public static readonly string CalcPointsDefinitionGroupName = string.Format("{0} {1}", ApplicationData.ProductNameId, "Calc Points Definition");

        /// <summary>
        /// The Revit shared parameter group name for the CalcPointsResults component parameters.
        /// </summary>
        public static readonly string CalcPointsResultsGroupName = string.Format("{0} {1}", ApplicationData.ProductNameId, "Calc Points Results");

        /// <summary>
        /// The Revit shared parameter group name for the CalcPointsResults.ResultsDefinition (Nested) parameters.
        /// </summary>
        public static readonly string CalcPointsResultsNestedGroupName = string.Format("{0} {1}", ApplicationData.ProductNameId, "Calc Points Results (Nested)");

        /// <summary>
        /// The Revit shared parameter group name for the CalculationBoundaryElement component parameters.
        /// </summary>
        public static readonly string CalculationBoundaryElementGroupName = string.Format("{0} {1}", ApplicationData.ProductNameId, "Calculation Boundary Element");
 
        /// <summary>
        /// The Revit shared parameter group name for the obsolete parameters (used to track changes using the same parameter name for different things)
        /// </summary>
        public static readonly string ObsoleteGroupName = string.Format("{0} {1}", ApplicationData.ProductNameId, "Obsolete");

        #endregion Public Fields

        #region Public Constructors

        /// <summary>
        /// The constructor takes no arguments, holds no state and has an empty body. C# still runs
        /// the base class's parameterless constructor before this body, so any setup in
        /// SharedParameterFileCreator completes first. Everything this subclass adds lives in the
        /// static group names and the two overrides, so one instance behaves like any other.
        /// </summary>
        public SharedParameterMainFileCreator()
        {

        }

        #endregion Public Constructors

        #region Protected Methods

        /// <summary>
        /// Defines the file info required to create a new shared param file.
        /// </summary>
        /// <returns>Null if the file info could not be determined.</returns>
        protected override FileInfo DefineFileInfo()
        {
            // The try block turns any exception raised while reading the application data into a
            // null result. Callers of DefineFileInfo therefore handle a single failure shape, a
            // null FileInfo, whether the lookup returned nothing or threw.
            try
            {
                // The path comes entirely from ApplicationData.SharedParametersFileInfo, and this
                // method builds no path of its own. Moving the main shared parameter file means
                // changing what that property returns, not editing this override.
                var fileInfo = ApplicationData.SharedParametersFileInfo;
                // A null value is logged but not converted into an exception; execution falls
                // through to the return below, so the null still reaches the caller. Both null
                // paths leave a log line, and their differing message text tells a null property
                // apart from a thrown lookup.
                if (fileInfo == null)
                {
                    "SharedParameterMainFileCreator.DefineFileInfo: ApplicationData.SharedParametersFileInfo returned null".Log();
                }
                // The property's value is returned unchanged, null included. The null contract in
                // the doc comment therefore covers two cases: a property that yielded null and a
                // lookup that threw.
                return fileInfo;
            }
            catch (Exception ex)
            {
                // The exception object and a context message go to the Log extension method.
                // Unlike the catch in AddNewParametersToFile, this handler does not rethrow, so
                // the exception ends here and only the null return signals the failure.
                ex.Log("SharedParameterMainFileCreator.DefineFileInfo: Exception getting shared parameters file info");
                // Returning null after a fault matches the null-property path above, so one null
                // check in the caller covers both. A caller that skips the check meets the null
                // later, away from the logged cause.
                return null;
            }
        }

        /// <summary>
        /// Adds some new parameters required by the add-in.  Called from base class when added a new shared parameter file.
        /// </summary>
        protected override void AddNewParametersToFile()
        {
            // The whole registration sequence sits in one try block, and the calls run in source
            // order. If any AddParameter call throws, the definitions before it have already been
            // passed on, the ones after it are skipped, and the catch at the end logs and
            // rethrows. Nothing in this method undoes the earlier calls.
            try
            {
                // ViewGroupName is the product name id, a space, then "View"; with a product name
                // id of "P" the group reads "P View". All six View entries are text and passed
                // visible: true. They differ only in the user flag, which is true for the metric,
                // the calculation mode and the light component.
                AddParameter(ViewGroupName, SharedParameter.ViewCalcPointsMetric, SpecTypeId.String.Text, visible: true, user: true);

                // Calculation mode is stored as text, like the metric above it, rather than as a
                // numeric or integer spec. Values written to it must be read back and parsed as
                // strings, and changing the spec here changes the stored data type for newly
                // created files.
                AddParameter(ViewGroupName, SharedParameter.ViewCalculationMode, SpecTypeId.String.Text, visible: true, user: true);

                // This is the first entry in the View group to pass user: false, as the groups and
                // results-mode entries that follow also do. The flag is a plain bool argument, so
                // changing it here affects only this one definition.
                AddParameter(ViewGroupName, SharedParameter.ViewDaylightFunction, SpecTypeId.String.Text, visible: true, user: false);

                // Groups is a single text definition even though its name is plural. Any
                // collection it carries must therefore be packed into one string by whatever code
                // writes it.
                AddParameter(ViewGroupName, SharedParameter.ViewGroups, SpecTypeId.String.Text, visible: true, user: false);

                // Results mode keeps the user: false of the two entries before it, so the View
                // group's user: false entries sit together in the middle of the block.
                AddParameter(ViewGroupName, SharedParameter.ViewResultsMode, SpecTypeId.String.Text, visible: true, user: false);

                // Light component closes the View block with user: true, the same flag pair as the
                // first two View entries.
                AddParameter(ViewGroupName, SharedParameter.ViewLightComponent, SpecTypeId.String.Text, visible: true, user: true);

                // LuminaireInstanceGroupName is the product name id followed by "Luminaire
                // Instance". Its four entries pass visible: true and user: true, and they use two
                // specs: YesNo for the switch-on and emergency flags, Number for dimming and the
                // emergency output factor.
                AddParameter(LuminaireInstanceGroupName, SharedParameter.LuminaireInstanceSwitchOn, SpecTypeId.Boolean.YesNo, visible: true, user: true);

                // Dimming uses SpecTypeId.Number, which carries no unit, so the value is stored as
                // a bare double. The definition sets no range, so any limits on dimming values
                // must be enforced where they are written.
                AddParameter(LuminaireInstanceGroupName, SharedParameter.LuminaireInstanceDimming, SpecTypeId.Number, visible: true, user: true);

                // The instance-level emergency flag is YesNo. A separate type-level emergency flag
                // is registered later under LuminaireTypeGroupName, so the two are distinct
                // definitions that can hold different values.
                AddParameter(LuminaireInstanceGroupName, SharedParameter.LuminaireInstanceEmergency, SpecTypeId.Boolean.YesNo, visible: true, user: true);

                // The instance emergency output factor likewise has a type-level counterpart
                // further down under a different SharedParameter member. Both are unitless Number
                // entries.
                AddParameter(LuminaireInstanceGroupName, SharedParameter.LuminaireInstanceEmergencyOutputFactor, SpecTypeId.Number, visible: true, user: true);

                // LuminaireTypeGroupName is the product name id followed by "Luminaire Type", the
                // largest luminaire group. The photometric file name and file data are both text
                // and both passed visible: false. The emergency photometric file name below breaks
                // that pattern: it is passed visible: true, while its data companion stays hidden.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricFileName, SpecTypeId.String.Text, visible: false, user: true);

                // The file data entry pairs with the file name above it: same group, same text
                // spec, same visible: false and user: true flags.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricFileData, SpecTypeId.String.Text, visible: false, user: true);

                // Emergency and emergency-only are two separate YesNo definitions at type level,
                // so each has its own stored flag.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireEmergency, SpecTypeId.Boolean.YesNo, visible: true, user: true);

                // Emergency-only follows the emergency flag with identical flags and spec. A type
                // can therefore hold any combination of the two booleans, since the definitions
                // themselves link nothing.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireEmergencyOnly, SpecTypeId.Boolean.YesNo, visible: true, user: true);

                // The type-level emergency output factor is unitless Number, like its
                // instance-level namesake registered earlier in the instance group.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireEmergencyOutputFactor, SpecTypeId.Number, visible: true, user: true);

                // This is the only photometric file entry in the group passed visible: true. Its
                // data entry on the next call, and the main photometric name and data above, pass
                // visible: false.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireEmergencyPhotometricFileName, SpecTypeId.String.Text, visible: true, user: true);

                // The emergency photometric file data mirrors the main file data: text, visible:
                // false, user: true.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireEmergencyPhotometricFileData, SpecTypeId.String.Text, visible: false, user: true);

                // Lamp count uses SpecTypeId.Int.Integer, so stored values are whole numbers. The
                // lumen entries that follow use LuminousFlux, which attaches a unit instead of
                // storing a bare number.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireLampCount, SpecTypeId.Int.Integer, visible: true, user: true);

                // Lamp lumens is the first LuminousFlux entry. Revit converts such values between
                // its internal unit and the display unit, so raw doubles read through the API are
                // in internal units, not necessarily those shown in the user interface.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireLampLumens, SpecTypeId.LuminousFlux, visible: true, user: true);

                // The proration factor is a unitless Number with user: true. It sits between the
                // per-lamp lumens and the total lamp lumens.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireProrationFactor, SpecTypeId.Number, visible: true, user: true);

                // Total lamp lumens is LuminousFlux and user: true, unlike the luminaire lumens
                // entry that follows, which passes user: false.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireTotalLampLumens, SpecTypeId.LuminousFlux, visible: true, user: true);

                // Luminaire lumens, efficiency, efficacy rating and CIE type are the four
                // LuminaireType entries passed user: false; the rest of the type group passes
                // user: true. Lumens is LuminousFlux here, while efficiency and efficacy rating
                // are unitless Number.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireLumens, SpecTypeId.LuminousFlux, visible: true, user: false);

                // Efficiency is Number with user: false, the second of the four user: false
                // entries in this group.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireEfficiency, SpecTypeId.Number, visible: true, user: false);

                // Input watts is the group's only Wattage entry and passes user: true, while the
                // efficacy rating right after it passes user: false.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireInputWatts, SpecTypeId.Wattage, visible: true, user: true);

                // The efficacy rating is a plain Number, so no unit such as lumens per watt is
                // attached by the definition. Any such meaning lives in the code that writes the
                // value.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireEfficacyRating, SpecTypeId.Number, visible: true, user: false);

                // CIE type is text with user: false, the last user: false entry in the luminaire
                // type group.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireCieType, SpecTypeId.String.Text, visible: true, user: false);

                // Luminous area display mode is an integer passed visible: false. As an
                // Int.Integer spec it holds whole-number codes, and their meaning is defined by
                // whatever code reads them, not by the definition.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireLuminousAreaDisplayMode, SpecTypeId.Int.Integer, visible: false, user: true);

                // The three luminous box dimensions use SpecTypeId.Length. Revit stores lengths
                // internally in feet, so code reading the raw double gets feet: a 600 mm length
                // reads back as about 1.9685.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireLuminousBoxLength, SpecTypeId.Length, visible: true, user: true);

                // Width has the same Length spec and flags as length and height, so all three box
                // dimensions appear together in Revit's parameter lists.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireLuminousBoxWidth, SpecTypeId.Length, visible: true, user: true);

                // Height completes the box dimensions. Like length and width it is visible, user:
                // true and stored in internal feet.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireLuminousBoxHeight, SpecTypeId.Length, visible: true, user: true);

                // Color output factor is a unitless Number. The YesNo override entry registered
                // next is a separate definition, so the factor and its override flag are stored
                // independently.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireColorOutputFactor, SpecTypeId.Number, visible: true, user: true);

                // The override flag is YesNo with visible and user both true, matching the factor
                // it accompanies.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireColorOutputFactorOverride, SpecTypeId.Boolean.YesNo, visible: true, user: true);

                // From here through the last expression entry the photometric offset block passes
                // visible: false on every call. It holds a YesNo offset-from-origin flag, X/Y/Z
                // lengths, four angles, then seven text expressions for the same seven axes.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetFromOrigin, SpecTypeId.Boolean.YesNo, visible: false, user: true);

                // The X offset is Length and so is stored internally in feet: an offset of 0.3048
                // m reads back as 1.0.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetX, SpecTypeId.Length, visible: false, user: true);

                // The Y offset shares the X offset's spec and flags.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetY, SpecTypeId.Length, visible: false, user: true);

                // The Z offset completes the three Length offsets. The four angular offsets
                // follow.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetZ, SpecTypeId.Length, visible: false, user: true);

                // The four rotation entries use SpecTypeId.Angle, which Revit stores internally in
                // radians. A 90° orient reads back as about 1.5708 when taken as a raw double.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetOrient, SpecTypeId.Angle, visible: false, user: true);

                // Tilt is an Angle, stored in radians like orient, roll and spin.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetTilt, SpecTypeId.Angle, visible: false, user: true);

                // Roll is an Angle, hidden and user: true like the rest of the offset block.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetRoll, SpecTypeId.Angle, visible: false, user: true);

                // Spin is the last numeric offset. The seven text expression entries that follow
                // pair one to one with X, Y, Z, Orient, Tilt, Roll and Spin.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetSpin, SpecTypeId.Angle, visible: false, user: true);

                // The expression entries mirror the seven numeric offsets but are text, so they
                // can hold strings the numeric entries cannot. Keeping the one-to-one pairing
                // means adding both a numeric and an expression entry for any new axis.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetExpressionX, SpecTypeId.String.Text, visible: false, user: true);

                // The Y expression is text, hidden, user: true.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetExpressionY, SpecTypeId.String.Text, visible: false, user: true);

                // The Z expression is text, hidden, user: true.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetExpressionZ, SpecTypeId.String.Text, visible: false, user: true);

                // The orient expression pairs with the Angle orient entry, but as text it carries
                // no angle unit of its own.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetExpressionOrient, SpecTypeId.String.Text, visible: false, user: true);

                // The tilt expression pairs with the tilt Angle entry.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetExpressionTilt, SpecTypeId.String.Text, visible: false, user: true);

                // The roll expression pairs with the roll Angle entry.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetExpressionRoll, SpecTypeId.String.Text, visible: false, user: true);

                // The spin expression is the last hidden entry in the offset block. The entries
                // that follow return to visible: true.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotometricOffsetExpressionSpin, SpecTypeId.String.Text, visible: false, user: true);

                // User approved is a YesNo flag with visible and user both true, so it appears
                // alongside the other type parameters.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireUserApproved, SpecTypeId.Boolean.YesNo, visible: true, user: true);

                // Horticulture and horticulture-only form a pair of YesNo flags with the same
                // shape as the emergency and emergency-only pair above.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireHorticulture, SpecTypeId.Boolean.YesNo, visible: true, user: true);

                // Horticulture-only is a separate boolean from horticulture, and the definitions
                // tie the two together in no way.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireHorticultureOnly, SpecTypeId.Boolean.YesNo, visible: true, user: true);

                // Photosynthetic photon flux is a unitless Number. No photometric spec is
                // attached, so its unit is a convention of the writing code.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotosyntheticPhotonFlux, SpecTypeId.Number, visible: true, user: true);

                // The flux factor is also Number, user: true, next to the flux value it
                // accompanies.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminairePhotosyntheticPhotonFluxFactor, SpecTypeId.Number, visible: true, user: true);

                // Notes is free text, visible and user: true, and closes the luminaire type group.
                AddParameter(LuminaireTypeGroupName, SharedParameter.LuminaireNotes, SpecTypeId.String.Text, visible: true, user: true);

                // CalcPointsDefinitionGroupName is the product name id followed by "Calc Points
                // Definition". Every entry from here through the line aiming point Z passes
                // visible: true and user: false. Name, metrics and calculation modes are text, so
                // plural values must be packed into one string.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsName, SpecTypeId.String.Text, visible: true, user: false);

                // Metrics is one text definition, so a list of metrics must share a single string.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsMetrics, SpecTypeId.String.Text, visible: true, user: false);

                // Calculation modes is also a single text entry, with the same packing requirement
                // as metrics.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsCalculationModes, SpecTypeId.String.Text, visible: true, user: false);

                // The daylight exterior flag is YesNo within the definition group.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsIsDaylightExterior, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                // The area points block starts with U and V spacing, then U, V and W offsets, all
                // Length and so stored in internal feet. A 1 m spacing reads back as about 3.2808.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaPointsSpacingU, SpecTypeId.Length, visible: true, user: false);

                // V spacing mirrors U spacing in spec and flags.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaPointsSpacingV, SpecTypeId.Length, visible: true, user: false);

                // The U offset is Length. Three offsets follow the two spacings, and W has an
                // offset but no spacing.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaPointsOffsetU, SpecTypeId.Length, visible: true, user: false);

                // The V offset is Length.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaPointsOffsetV, SpecTypeId.Length, visible: true, user: false);

                // The W offset is the only W-axis entry in the area block.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaPointsOffsetW, SpecTypeId.Length, visible: true, user: false);

                // The area boundary offset is Length, distinct from the U/V/W point offsets above.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaBoundaryOffset, SpecTypeId.Length, visible: true, user: false);

                // Area points rotation is an Angle, so it is stored in radians: a 45° rotation
                // reads back as about 0.7854.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaPointsRotation, SpecTypeId.Angle, visible: true, user: false);

                // Auto-rotate, center points, include points in holes and include points on
                // boundary are four independent YesNo flags for the area points.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaAutoRotatePoints, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                // Center points is one of the four area YesNo flags.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaCenterPoints, SpecTypeId.Boolean.YesNo, visible: true, user: false);
                 
                // Include points in holes is YesNo, user: false like the rest of the definition
                // group.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaIncludePointsInHoles, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                // Include points on boundary is the last of the area YesNo flags.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaIncludePointsOnBoundary, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                // Area meter aiming has a text mode, orient and tilt angles, then an X/Y/Z aiming
                // point in Length. The line-points block repeats the same six-entry pattern under
                // Line names, so the area and line aiming sets are separate definitions.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaMeterAimingMode, SpecTypeId.String.Text, visible: true, user: false);

                // Meter orient is an Angle stored in radians.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaMeterOrient, SpecTypeId.Angle, visible: true, user: false);

                // Meter tilt is an Angle stored in radians.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaMeterTilt, SpecTypeId.Angle, visible: true, user: false);

                // The aiming point X is Length, in internal feet.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaMeterAimingPointX, SpecTypeId.Length, visible: true, user: false);

                // The aiming point Y is Length, in internal feet.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaMeterAimingPointY, SpecTypeId.Length, visible: true, user: false);

                // The aiming point Z closes the area aiming set.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsAreaMeterAimingPointZ, SpecTypeId.Length, visible: true, user: false);

                // Line points start with a spacing in Length, then a YesNo flag for centering
                // points within segments and an integer count of offset lines.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsLinePointsSpacing, SpecTypeId.Length, visible: true, user: false);

                // Center points within segments is YesNo, line-specific with no area counterpart.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsLineCenterPointsWithinSegments, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                // The offset lines count is Int.Integer, so it holds whole numbers only.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsLineOffsetLinesCount, SpecTypeId.Int.Integer, visible: true, user: false);

                // The line meter aiming block repeats the area aiming shape: text mode, orient,
                // tilt, then X/Y/Z Length aiming point.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsLineMeterAimingMode, SpecTypeId.String.Text, visible: true, user: false);

                // Line meter orient is an Angle.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsLineMeterOrient, SpecTypeId.Angle, visible: true, user: false);

                // Line meter tilt is an Angle.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsLineMeterTilt, SpecTypeId.Angle, visible: true, user: false);

                // The line aiming point X is Length.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsLineMeterAimingPointX, SpecTypeId.Length, visible: true, user: false);

                // The line aiming point Y is Length.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsLineMeterAimingPointY, SpecTypeId.Length, visible: true, user: false);

                // The line aiming point Z is the last definition-group entry. The results group
                // follows.
                AddParameter(CalcPointsDefinitionGroupName, SharedParameter.CalcPointsLineMeterAimingPointZ, SpecTypeId.Length, visible: true, user: false);

                // CalcPointsResultsGroupName is the product name id followed by "Calc Points
                // Results". Every entry from here through the last cylindrical-to-illuminance
                // ratio passes visible: true and user: false. The group opens with an integer
                // point count and two text entries, daylighting site and condition, then
                // per-metric blocks prefixed Default, Emergency, Daylighting or Horticulture.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsCount, SpecTypeId.Int.Integer, visible: true, user: false);

                // Daylighting site is text. The obsolete group later registers an entry of the
                // same kind under a separate SharedParameter member.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingSite, SpecTypeId.String.Text, visible: true, user: false);

                // Daylighting condition is text, paired with the site entry above.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCondition, SpecTypeId.String.Text, visible: true, user: false);

                // A full metric block has eleven entries in fixed order: Enabled and Calculated
                // (YesNo), Updated (text), then Average, Minimum, Maximum, RangeMinimum and
                // RangeMaximum in the metric's own spec, PointsInRange (integer),
                // MaximumUniformityGradient and CoefficientOfVariation (Number). Default
                // illuminance uses SpecTypeId.Illuminance for its five value entries.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                // Calculated is a separate YesNo from Enabled, so the two flags can differ.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                // Updated is stored as text rather than as a date or number spec, so its format is
                // whatever string the writer chooses. Comparisons on it are string comparisons
                // unless the value is parsed.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                // Average is the first of the five Illuminance value entries in this block.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceAverage, SpecTypeId.Illuminance, visible: true, user: false);

                // Minimum is Illuminance.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                // Maximum is Illuminance.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                // RangeMinimum and RangeMaximum share the metric's Illuminance spec, so they carry
                // units like the measured values. PointsInRange beside them is Int.Integer, which
                // holds no fraction and no unit.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                // RangeMaximum is Illuminance, matching RangeMinimum.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                // PointsInRange is an integer count.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                // Maximum uniformity gradient and coefficient of variation are unitless Number
                // entries, the same in every full block whatever the metric's spec.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                // The coefficient of variation closes the eleven-entry default illuminance block.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Direct illuminance blocks have eight entries, Average through
                // CoefficientOfVariation, and lack Enabled, Calculated and Updated entries of
                // their own. Code that walks these blocks cannot assume every prefix has the flag
                // trio.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceAverage, SpecTypeId.Illuminance, visible: true, user: false);

                // Direct minimum is Illuminance.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                // Direct maximum is Illuminance.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                // Direct range minimum is Illuminance.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                // Direct range maximum is Illuminance.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                // Direct points in range is an integer.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                // Direct maximum uniformity gradient is Number.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                // The direct coefficient of variation ends the eight-entry block.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Default cylindrical illuminance returns to the full eleven-entry shape with
                // Illuminance specs. Emergency and Daylighting cylindrical blocks follow with the
                // same shape, giving three cylindrical sets before the cylindrical-to-illuminance
                // ones.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceAverage, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // The Emergency cylindrical block repeats the eleven-entry shape and specs of the
                // Default cylindrical block.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceAverage, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // The Daylighting cylindrical block is the third cylindrical set and has the same
                // eleven entries.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceAverage, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Cylindrical-to-illuminance blocks keep the eleven-entry shape but use
                // SpecTypeId.Factor for the five value entries. Factor suits a quotient of two
                // illuminances, which carries no unit: 150 lx over 300 lx gives 0.5 in any unit
                // system.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverage, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceRangeMinimum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceRangeMaximum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // The Emergency cylindrical-to-illuminance block uses Factor values like the
                // Default one above.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverage, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceRangeMinimum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceRangeMaximum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // The Daylighting cylindrical-to-illuminance block completes the three
                // Factor-valued sets.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverage, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceRangeMinimum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceRangeMaximum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Default diffuse luminance uses SpecTypeId.Luminance for its value entries, the
                // first block in this group on that spec. Its Emergency and Daylighting
                // counterparts later use the same spec.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseAverage, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseMinimum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseRangeMinimum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseRangeMaximum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffusePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Exitance blocks store their value entries with SpecTypeId.Illuminance, the same
                // spec as illuminance, so Revit shows them in illuminance units.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceAverage, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceRangeMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceRangeMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Unified glare rating blocks keep the eleven-entry shape but use plain Number for
                // the value entries, so they carry no unit and display as bare numbers.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingAverage, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMinimum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingRangeMinimum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingRangeMaximum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingPointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // The Emergency blocks begin here in the order illuminance, direct illuminance,
                // diffuse luminance, exitance, glare rating: the Default order without the
                // cylindrical sets, which are registered above.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceAverage, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Emergency direct illuminance is an eight-entry block without Enabled, Calculated
                // or Updated, like Default direct.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceAverage, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Emergency diffuse luminance uses the Luminance spec, as the Default one does.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseAverage, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMinimum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseRangeMinimum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseRangeMaximum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffusePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Emergency exitance uses the Illuminance spec, like the Default exitance block.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceAverage, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceRangeMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceRangeMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // The Emergency glare rating uses Number values, like the Default glare rating
                // block.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingAverage, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMinimum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingRangeMinimum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingRangeMaximum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingPointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Daylighting has illuminance, diffuse luminance, exitance and daylight factor
                // blocks, but no direct illuminance or glare rating block.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceAverage, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Daylighting diffuse luminance uses the Luminance spec.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseAverage, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMinimum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseRangeMinimum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseRangeMaximum, SpecTypeId.Luminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffusePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // Daylighting exitance uses the Illuminance spec.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceAverage, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceRangeMinimum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceRangeMaximum, SpecTypeId.Illuminance, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitancePointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // The daylight factor block uses SpecTypeId.Factor for its value entries, the same
                // spec as the cylindrical-to-illuminance blocks.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorAverage, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorMinimum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorMaximum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorRangeMinimum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorRangeMaximum, SpecTypeId.Factor, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorPointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // The horticulture photon flux density block uses Number for its value entries, so
                // no photometric unit is attached. The luminaire type photon flux entries are
                // Number too.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityEnabled, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityCalculated, SpecTypeId.Boolean.YesNo, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityUpdated, SpecTypeId.String.Text, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverage, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityRangeMinimum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityRangeMaximum, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityPointsInRange, SpecTypeId.Int.Integer, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumUniformityGradient, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityCoefficientOfVariation, SpecTypeId.Number, visible: true, user: false);

                // The ratio section starts here with six Number entries per metric, from
                // AverageToMaximum through MinimumToMaximum. Pairs are reciprocal by name: a
                // minimum of 150 over an average of 300 gives MinimumToAverage 0.5 and
                // AverageToMinimum 2. Both entries are defined separately rather than one being
                // derived from the other.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultIlluminanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Default direct illuminance ratios follow, also Number, even though the direct
                // block itself has no Enabled flag.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultDirectIlluminanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // The ratio order puts exitance before diffuse luminance, the reverse of the
                // metric blocks above. Matching ratios to blocks by position would therefore pair
                // the wrong metrics.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultExitanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Default diffuse luminance ratios are Number, though the luminance values they
                // relate use the Luminance spec.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultLuminanceDiffuseMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Default glare rating ratios are Number, like the glare rating values.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultUnifiedGlareRatingMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Emergency ratios begin here: illuminance, direct illuminance, exitance, diffuse
                // luminance, glare rating, the same order as the Default ratios.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyIlluminanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Emergency direct illuminance ratios are six Number entries.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyDirectIlluminanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Emergency exitance ratios come before Emergency luminance ratios, following the
                // Default ratio order.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyExitanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Emergency diffuse luminance ratios are Number.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyLuminanceDiffuseMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Emergency glare rating ratios close the Emergency ratio run.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Daylighting ratios cover illuminance, exitance, diffuse luminance and daylight
                // factor, and no direct illuminance, matching the Daylighting metric blocks.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingIlluminanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Daylighting exitance ratios are Number.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingExitanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Daylighting diffuse luminance ratios are Number.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingLuminanceDiffuseMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Daylight factor ratios are Number even though the factor values themselves use
                // Factor.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingDaylightFactorMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Horticulture photon flux density ratios are Number, like the values they relate.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Cylindrical illuminance ratios come after horticulture, apart from the other
                // Default ratios, in Default, Emergency, Daylighting order.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Emergency cylindrical ratios are six Number entries.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Daylighting cylindrical ratios are six Number entries.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // Cylindrical-to-illuminance ratios relate values that are already quotients, so
                // each is a ratio of two Factor values stored as Number.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // The Emergency cylindrical-to-illuminance ratios follow the same six-name order.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // The Daylighting cylindrical-to-illuminance ratios are the last block of the flat
                // results group.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverageToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverageToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio, SpecTypeId.Number, visible: true, user: false);

                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimumToAverageRatio, SpecTypeId.Number, visible: true, user: false);

                // The MinimumToMaximum ratio is the last entry passed literal visible: true, user:
                // false. The calls after it take the two locals instead.
                AddParameter(CalcPointsResultsGroupName, SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio, SpecTypeId.Number, visible: true, user: false);

                // nested CalcPointsResults.ResultsDefinition
                bool visible = true;
                // visible and user are both true and feed every remaining call: the nested
                // results, calculation boundary and obsolete groups. Changing either local changes
                // all those definitions at once, while the earlier groups keep their literal
                // flags.
                bool user = true;

                // CalcPointsResultsNestedGroupName is the product name id followed by "Calc Points
                // Results (Nested)". Unlike the flat results group, the names here carry no mode
                // or metric prefix; the mode and metric are stored as separate text entries.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsNameNested, SpecTypeId.String.Text, visible: visible, user: user);

                // The calculation mode is text in the nested group.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsResultsCalculationMode, SpecTypeId.String.Text, visible: visible, user: user);

                // The metric is text, the nested counterpart to the mode entry above.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsResultsMetric, SpecTypeId.String.Text, visible: visible, user: user);

                // Updated, CoefficientOfVariation, MaximumUniformityGradient and PointsInRange
                // appear once in the nested group, not once per metric as in the flat blocks.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsUpdated, SpecTypeId.String.Text, visible: visible, user: user);

                // The coefficient of variation is Number, defined once for the nested group.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsCoefficientOfVariation, SpecTypeId.Number, visible: visible, user: user);

                // The maximum uniformity gradient is Number, defined once.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsMaximumUniformityGradient, SpecTypeId.Number, visible: visible, user: user);

                // Points in range is an integer, defined once.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsPointsInRange, SpecTypeId.Int.Integer, visible: visible, user: user);

                // Each nested metric gets five entries, Average through RangeMaximum, with the
                // same spec as its flat counterpart: Illuminance, Luminance, Factor for daylight
                // factor and cylindrical-to-illuminance, Number for glare rating and photon flux
                // density.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsIlluminanceAverage, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsIlluminanceMinimum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsIlluminanceMaximum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: visible, user: user);

                // Nested direct illuminance has five Illuminance entries.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsDirectIlluminanceAverage, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsDirectIlluminanceMinimum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsDirectIlluminanceMaximum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsDirectIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsDirectIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: visible, user: user);

                // Nested diffuse luminance uses the Luminance spec.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsLuminanceDiffuseAverage, SpecTypeId.Luminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsLuminanceDiffuseMinimum, SpecTypeId.Luminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsLuminanceDiffuseMaximum, SpecTypeId.Luminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsLuminanceDiffuseRangeMinimum, SpecTypeId.Luminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsLuminanceDiffuseRangeMaximum, SpecTypeId.Luminance, visible: visible, user: user);

                // Nested exitance uses Illuminance, as the flat exitance blocks do.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsExitanceAverage, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsExitanceMinimum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsExitanceMaximum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsExitanceRangeMinimum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsExitanceRangeMaximum, SpecTypeId.Illuminance, visible: visible, user: user);

                // Nested daylight factor uses Factor.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsDaylightFactorAverage, SpecTypeId.Factor, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsDaylightFactorMinimum, SpecTypeId.Factor, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsDaylightFactorMaximum, SpecTypeId.Factor, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsDaylightFactorRangeMinimum, SpecTypeId.Factor, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsDaylightFactorRangeMaximum, SpecTypeId.Factor, visible: visible, user: user);

                // The nested glare rating uses Number.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsUnifiedGlareRatingAverage, SpecTypeId.Number, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsUnifiedGlareRatingMinimum, SpecTypeId.Number, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsUnifiedGlareRatingMaximum, SpecTypeId.Number, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsUnifiedGlareRatingRangeMinimum, SpecTypeId.Number, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsUnifiedGlareRatingRangeMaximum, SpecTypeId.Number, visible: visible, user: user);

                // Nested photon flux density uses Number.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityAverage, SpecTypeId.Number, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityMinimum, SpecTypeId.Number, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityMaximum, SpecTypeId.Number, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityRangeMinimum, SpecTypeId.Number, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityRangeMaximum, SpecTypeId.Number, visible: visible, user: user);

                // Nested cylindrical illuminance uses Illuminance.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsCylindricalIlluminanceAverage, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsCylindricalIlluminanceMinimum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsCylindricalIlluminanceMaximum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsCylindricalIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsCylindricalIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: visible, user: user);

                // Nested cylindrical-to-illuminance uses Factor, the last nested metric.
                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceAverage, SpecTypeId.Factor, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceMinimum, SpecTypeId.Factor, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceMaximum, SpecTypeId.Factor, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceRangeMinimum, SpecTypeId.Factor, visible: visible, user: user);

                AddParameter(CalcPointsResultsNestedGroupName, SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceRangeMaximum, SpecTypeId.Factor, visible: visible, user: user);

                // calculation boundary

                AddParameter(CalculationBoundaryElementGroupName, SharedParameter.UpperOffset, SpecTypeId.Length, visible: visible, user: user);

                // The calculation boundary group is the product name id followed by "Calculation
                // Boundary Element". Its upper and lower offsets are Length, stored in internal
                // feet, and both take the shared visible and user locals.
                AddParameter(CalculationBoundaryElementGroupName, SharedParameter.LowerOffset, SpecTypeId.Length, visible: visible, user: user);

                // Region name is text and the last calculation boundary entry.
                AddParameter(CalculationBoundaryElementGroupName, SharedParameter.RegionName, SpecTypeId.String.Text, visible: visible, user: user);

                // obsolete

                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteElumToolsProjectVersion, SpecTypeId.String.Text, visible: visible, user: user);


                // ObsoleteGroupName is the product name id followed by "Obsolete". These entries
                // take the shared locals, so they are created visible and user: true like the
                // nested group. The enabled flag is YesNo, and status and updated are text.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsEnabled, SpecTypeId.Boolean.YesNo, visible: visible, user: user);
                
                // Obsolete status is text.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsStatus, SpecTypeId.String.Text, visible: visible, user: user);

                // Obsolete updated is text, the same spec as the current Updated entries.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsUpdated, SpecTypeId.String.Text, visible: visible, user: user);

                // The obsolete name is text.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsName, SpecTypeId.String.Text, visible: visible, user: user);

                // The obsolete metric is text.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsMetric, SpecTypeId.String.Text, visible: visible, user: user);

                // Obsolete spacing and offsets along U and V are Length.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsSpacingU, SpecTypeId.Length, visible: visible, user: user);

                // Obsolete V spacing is Length.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsSpacingV, SpecTypeId.Length, visible: visible, user: user);

                // Obsolete U offset is Length.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsOffsetU, SpecTypeId.Length, visible: visible, user: user);

                // Obsolete V offset is Length.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsOffsetV, SpecTypeId.Length, visible: visible, user: user);

                // Obsolete grid offset is Length.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsGridOffset, SpecTypeId.Length, visible: visible, user: user);

                // Obsolete workplane height is Length, stored in internal feet.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsWorkplaneHeight, SpecTypeId.Length, visible: visible, user: user);

                // Obsolete rotation is an Angle, stored in radians.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsRotation, SpecTypeId.Angle, visible: visible, user: user);

                // The obsolete center flag is YesNo.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsCenter, SpecTypeId.Boolean.YesNo, visible: visible, user: user);

                // The obsolete include-points-in-holes flag is YesNo.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsIncludePointsInHoles, SpecTypeId.Boolean.YesNo, visible: visible, user: user);

                // Obsolete meter aiming is text.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsMeterAiming, SpecTypeId.String.Text, visible: visible, user: user);

                // Obsolete meter orient is an Angle.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsMeterOrient, SpecTypeId.Angle, visible: visible, user: user);

                // Obsolete meter tilt is an Angle.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsMeterTilt, SpecTypeId.Angle, visible: visible, user: user);

                // The obsolete count is an integer.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsCount, SpecTypeId.Int.Integer, visible: visible, user: user);

                // Obsolete illuminance values use the Illuminance spec.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsIlluminanceAverage, SpecTypeId.Illuminance, visible: visible, user: user);

                // The obsolete illuminance minimum uses Illuminance.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsIlluminanceMinimum, SpecTypeId.Illuminance, visible: visible, user: user);

                // The obsolete illuminance maximum uses Illuminance.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsIlluminanceMaximum, SpecTypeId.Illuminance, visible: visible, user: user);

                // The obsolete range minimum uses Illuminance.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsIlluminanceRangeMinimum, SpecTypeId.Illuminance, visible: visible, user: user);

                // The obsolete range maximum uses Illuminance.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsIlluminanceRangeMaximum, SpecTypeId.Illuminance, visible: visible, user: user);

                // Obsolete points in range is an integer.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsPointsInRange, SpecTypeId.Int.Integer, visible: visible, user: user);

                // The obsolete daylighting site is a separate SharedParameter member from the
                // current daylighting site in the results group.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsDaylightingSite, SpecTypeId.String.Text, visible: visible, user: user);

                // The obsolete daylighting condition is the last definition passed to
                // AddParameter.
                AddParameter(ObsoleteGroupName, SharedParameter.ObsoleteCalcPointsDaylightingCondition, SpecTypeId.String.Text, visible: visible, user: user);
            }
            catch (Exception ex)
            {
                // Logging here adds the method name before the exception leaves the method.
                ex.Log("SharedParameterMainFileCreator.AddNewParametersToFile: Exception adding parameters to file");
                // The bare throw rethrows the same exception with its original stack trace, so the
                // failing AddParameter call can still be traced upstream. Definitions added before
                // the fault are not undone here, and the caller decides how to recover.
                throw;
            }
        }

        #endregion Protected Methods
    }
}
