/*
 * Maps every SharedParameter value that appears in a MapGuid call to one fixed System.Guid, and
 * answers two questions from that map: which GUID belongs to a given parameter, and whether a
 * given GUID belongs to any mapped parameter. The map is a single static dictionary. It stays null
 * until the first call to either public method. That call runs the two private fill methods in a
 * set order, Valrefen before Ies, because only the first one allocates the dictionary. Both fill
 * methods add their pairs through MapGuid, and later calls read the finished dictionary without
 * rebuilding it.
 */
using System.Linq;
using Autodesk.Revit.DB;

namespace Valrefen.Revit
{
    /// <summary>
    /// Provides a mapping of shared parameter types to their unique identifiers (GUIDs).
    /// </summary>
    /// <remarks>This class is sealed and cannot be instantiated. It centralizes the management of shared parameter GUIDs, 
    /// ensuring consistent usage across the application. Use the <see cref="Guid"/> method to retrieve  the GUID associated
    /// with a specific <see cref="SharedParameter"/>.</remarks>
    public sealed class SharedParameterGuids
    {
        /// <summary>
        /// Every member of the class is static, so an instance would hold no state. The class is
        /// sealed but not declared static, so this private constructor is the only thing that stops
        /// outside code from writing new SharedParameterGuids().
        /// </summary>
        private SharedParameterGuids() { } // Prevent instantiation

        /// <summary>
        /// Retrieves the unique identifier (GUID) associated with the specified shared parameter.
        /// </summary>
        /// <remarks>This method ensures that all shared parameter GUIDs are initialized before retrieving
        /// the requested value. If the parameter is not recognized, a <see cref="System.Collections.Generic.KeyNotFoundException"/> is thrown.</remarks>
        /// <param name="parameter">The shared parameter for which the GUID is requested.</param>
        /// <returns>The <see cref="System.Guid"/> corresponding to the specified shared parameter.</returns>
        /// <exception cref="System.Collections.Generic.KeyNotFoundException">Thrown if the specified <paramref name="parameter"/> is not found in the collection of shared parameter
        /// GUIDs.</exception>
        public static System.Guid Guid(SharedParameter parameter)
        {
            // The map is filled lazily on the first lookup. A null field means it has not been
            // built yet. Valrefen_Parameters must run first because it creates the dictionary, and
            // Ies_Parameters only adds to it.
            if (_SharedParameterGuids is null)
            {
                // This call must run first because it assigns a new, empty dictionary to the
                // shared field before it adds its entries. Once it has run, the field is no longer
                // null, so later calls to Guid or Contains skip this block. If a GUID string
                // failed to parse, or a key were added twice, the exception would leave the field
                // holding a partly filled dictionary, and later calls would treat it as built.
                Initialize_Valrefen_Parameters();
                // After this call the dictionary holds both blocks of pairs. Keys must be unique
                // across the two fill methods. A parameter mapped in both would make Add throw
                // ArgumentException during this call, so a new entry belongs in exactly one of the
                // two methods.
                Initialize_Ies_Parameters();
            }

            // The dictionary indexer throws KeyNotFoundException for any SharedParameter value
            // that never went through MapGuid. Example: Guid(SharedParameter.ViewGroups) in a
            // fresh process finds the field null, fills both blocks, and returns the GUID parsed
            // from the string paired with ViewGroups in the first block. A second call with the
            // same argument skips the fill and comes straight to this lookup.
            return _SharedParameterGuids[parameter];
        }

        /// <summary>
        /// This field is the state shared by both public methods. A null value means "not built
        /// yet", and any non-null value is taken as the finished map. Nothing in this class removes
        /// entries or sets the field back to null. After the first fill, the contents stay as they
        /// are for as long as the class stays loaded.
        /// </summary>
        private static System.Collections.Generic.Dictionary<SharedParameter, System.Guid> _SharedParameterGuids;

        /// <summary>
        /// Creates the dictionary and fills the first and larger block of pairs, so it must run
        /// before Initialize_Ies_Parameters. Running it a second time would replace the field with
        /// a new dictionary holding only this block. The Ies entries would then be missing until
        /// that method ran again.
        /// </summary>
        private static void Initialize_Valrefen_Parameters()
        {
            // The collection expression [] creates a new, empty Dictionary that uses the default
            // equality comparer for the key type. This assignment, made before any MapGuid call,
            // is what makes the field non-null. Every MapGuid call below writes into this
            // instance.
            _SharedParameterGuids = [];

            // These are the entries whose names begin with View. Each MapGuid argument parses its
            // string through the Guid(string) constructor when the method runs. A malformed string
            // would therefore throw FormatException during the first Guid or Contains call, not
            // when the code is compiled.
            MapGuid(SharedParameter.ViewCalcPointsMetric, new System.Guid("28010CD0-77F5-4D79-83D4-668C1F81648C"));
            MapGuid(SharedParameter.ViewCalculationMode, new System.Guid("3C2BE252-4010-4E3E-8339-396798F6B8D0"));
            MapGuid(SharedParameter.ViewDaylightFunction, new System.Guid("002B7922-F3E5-4F36-88A8-8F9EBE0907CD"));
            MapGuid(SharedParameter.ViewGroups, new System.Guid("7BD775B6-2789-49AD-AB3A-869C9D15BD9F"));
            MapGuid(SharedParameter.ViewResultsMode, new System.Guid("493131AA-25B0-4058-9B10-7657757AAEA2"));
            MapGuid(SharedParameter.ViewLightComponent, new System.Guid("EDDC3F55-B2E2-4A52-892B-2D9B193AE946"));

            // The Luminaire entries start here. The blank lines and grouping only help reading.
            // The dictionary is keyed on the parameter, so moving a line within a block, or across
            // blocks, does not change any lookup, as long as each parameter still appears exactly
            // once.
            MapGuid(SharedParameter.LuminairePhotometricFileName, new System.Guid("F4A9FD59-9FC6-4A0A-A264-B7CCDED45595"));
            MapGuid(SharedParameter.LuminairePhotometricFileData, new System.Guid("E9E40831-91AF-4A1C-89F8-F0A8C6FFC2FD"));
            MapGuid(SharedParameter.LuminaireInstanceSwitchOn, new System.Guid("D4B10302-E1A3-4E82-B75D-6BCA7FDF5DAF"));
            MapGuid(SharedParameter.LuminaireInstanceDimming, new System.Guid("101279EA-93D6-4263-A632-8F88A80D4E9E"));
            MapGuid(SharedParameter.LuminaireInstanceEmergency, new System.Guid("ED297B5E-2D9C-46CA-9054-16D0AAD45630"));
            MapGuid(SharedParameter.LuminaireInstanceEmergencyOutputFactor, new System.Guid("D968653D-599D-4784-980D-B8D09A93A4BA"));
            // Only keys are checked for uniqueness. The dictionary rejects a repeated key but
            // accepts a repeated value. If two parameters were given the same GUID, both Add calls
            // would succeed, Guid would return that value for both parameters, and Contains would
            // report true without telling which parameter matched.
            MapGuid(SharedParameter.LuminaireEmergency, new System.Guid("3E479AC7-87BC-4689-9075-C0AEF9FC0147"));
            MapGuid(SharedParameter.LuminaireEmergencyOnly, new System.Guid("7F28564F-9BF9-4364-9AD4-C7A8A7421BCA"));
            MapGuid(SharedParameter.LuminaireEmergencyOutputFactor, new System.Guid("2BC5446D-C306-4619-9AF9-4139E6514DE3"));
            MapGuid(SharedParameter.LuminaireEmergencyPhotometricFileName, new System.Guid("BDC63567-EDEC-44C4-8BB4-3EEB26C2C7C2"));
            MapGuid(SharedParameter.LuminaireEmergencyPhotometricFileData, new System.Guid("5576B0F3-A27D-4D27-A0BE-64FCBC22A2EA"));
            // Guid equality compares the parsed 128-bit value, not the text. A caller passing new
            // System.Guid("c32409d8-6813-4fd4-ad88-e4dbfedc1fae") to Contains matches the
            // LuminaireLampCount entry, even though the string is written in upper case here.
            MapGuid(SharedParameter.LuminaireLampCount, new System.Guid("C32409D8-6813-4FD4-AD88-E4DBFEDC1FAE"));
            MapGuid(SharedParameter.LuminaireLampLumens, new System.Guid("2330E68A-8F1E-4291-9DE0-61C3D83DC489"));
            MapGuid(SharedParameter.LuminaireProrationFactor, new System.Guid("4E1B2350-4259-4CE2-822E-C45A571682C2"));
            MapGuid(SharedParameter.LuminaireTotalLampLumens, new System.Guid("8C9852DE-71C6-41D4-AF68-6B12A4729112"));
            MapGuid(SharedParameter.LuminaireLumens, new System.Guid("F8D62E53-24B9-4818-8214-485D67926DCC"));
            MapGuid(SharedParameter.LuminaireEfficiency, new System.Guid("3510E0CB-C226-4316-BE1F-8E01DF5557E7"));
            MapGuid(SharedParameter.LuminaireInputWatts, new System.Guid("27C92E89-3866-4AFD-81D0-ABF2C8B00189"));
            MapGuid(SharedParameter.LuminaireEfficacyRating, new System.Guid("9E86277F-65B3-46AB-BDD0-69BC96284800"));
            MapGuid(SharedParameter.LuminaireCieType, new System.Guid("539A4F3C-5413-4F91-9436-248CD59F72EB"));
            // The key set is exactly what this method and Initialize_Ies_Parameters add. A
            // SharedParameter member listed in neither method is the case that makes Guid throw
            // KeyNotFoundException, so adding a member also means adding a MapGuid line in one of
            // the two methods.
            MapGuid(SharedParameter.LuminaireLuminousAreaDisplayMode, new System.Guid("F480B30D-99E9-4D04-9700-DB66146A20F1"));
            MapGuid(SharedParameter.LuminaireLuminousBoxLength, new System.Guid("757B76D3-E60E-45BB-B218-DB8FF5CFB493"));
            MapGuid(SharedParameter.LuminaireLuminousBoxWidth, new System.Guid("E33408AC-4CF7-4F86-AAA3-8ED6684133F1"));
            MapGuid(SharedParameter.LuminaireLuminousBoxHeight, new System.Guid("4B7A254E-697F-46ED-881D-75671BDD89D7"));
            MapGuid(SharedParameter.LuminaireColorOutputFactor, new System.Guid("751A6081-8F47-48BF-AA26-E3556FDC3BE2"));
            MapGuid(SharedParameter.LuminaireColorOutputFactorOverride, new System.Guid("5E6AC024-BF70-4557-B90A-9855595AA7FD"));
            // The offset entries come as two parallel runs with the same suffixes: X, Y, Z,
            // Orient, Tilt, Roll and Spin. The plain run starts here, after the single
            // OffsetFromOrigin entry. Each suffix in each run is its own key with its own string,
            // so nothing in this map links one run to the other.
            MapGuid(SharedParameter.LuminairePhotometricOffsetFromOrigin, new System.Guid("7BC73A25-B156-42F5-A347-7CCAE2035242"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetX, new System.Guid("0F4FD6E0-FF50-4672-B346-3D97F7FFCBF7"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetY, new System.Guid("B28AA1EA-B060-462E-9758-01025B326CC7"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetZ, new System.Guid("28866F37-F2D7-49E0-97AE-E9B701D3865C"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetOrient, new System.Guid("AD147AD9-5200-4698-9810-5FBB8EFEDF61"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetTilt, new System.Guid("9FB35CA1-3B72-4FE8-A662-8DCF99EBFC04"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetRoll, new System.Guid("E22B4D46-B7E7-4A88-8836-779CE5B6842C"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetSpin, new System.Guid("B4533D45-ACB3-47C0-A011-B2A8FAB7008E"));
            // The Expression run repeats the seven suffixes of the run above. A lookup for an
            // Expression key never falls back to the matching plain key, or the other way round.
            // Each key must be mapped on its own line.
            MapGuid(SharedParameter.LuminairePhotometricOffsetExpressionX, new System.Guid("74B55B05-2E85-4E01-93CA-92EF691E982E"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetExpressionY, new System.Guid("F7C54604-B22D-467D-9002-061D5C4EB1A5"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetExpressionZ, new System.Guid("7D8A7B71-0617-4B20-B209-ED36E56F7D94"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetExpressionOrient, new System.Guid("CD1526D7-E8A2-4FC4-939C-1643D182752B"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetExpressionTilt, new System.Guid("14AB1968-0D47-4364-B3B2-8DA43BEAE745"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetExpressionRoll, new System.Guid("B3904EB3-4FFA-4C09-97E7-E24FB6361374"));
            MapGuid(SharedParameter.LuminairePhotometricOffsetExpressionSpin, new System.Guid("8E8DFF25-064A-4A0D-944E-280BAB35C5F8"));
            // LuminaireHorticulture and LuminaireHorticultureOnly are separate keys, in the same
            // way as LuminaireEmergency and LuminaireEmergencyOnly above. Each needs its own line,
            // and removing one leaves the other in place.
            MapGuid(SharedParameter.LuminaireUserApproved, new System.Guid("D78FE9AA-05D5-4527-80E0-87943DD55C3D"));
            MapGuid(SharedParameter.LuminaireHorticulture, new System.Guid("5CB1050C-F5AA-43B6-B8FC-40885BB14ABB"));
            MapGuid(SharedParameter.LuminaireHorticultureOnly, new System.Guid("55DD9CEE-879D-4F94-9CBB-AF1CC6AB63A7"));
            MapGuid(SharedParameter.LuminairePhotosyntheticPhotonFluxFactor, new System.Guid("CEBF194F-790B-4672-A81F-92048FC85875"));
            MapGuid(SharedParameter.LuminairePhotosyntheticPhotonFlux, new System.Guid("AA19EC92-9820-42FC-8517-B3473AE3B607"));
            MapGuid(SharedParameter.LuminaireNotes, new System.Guid("DAE5764A-0FC5-493F-B33B-F8D44E6786EC"));

            // The CalcPoints entries start here and make up most of this method. The first run
            // covers names, metrics, modes and the area and line spacing, offset and meter
            // entries. The result families that follow begin at
            // CalcPointsDefaultIlluminanceEnabled.
            MapGuid(SharedParameter.CalcPointsName, new System.Guid("8BD31C5B-C442-442B-95D1-493DF5C3D86B"));
            MapGuid(SharedParameter.CalcPointsNameNested, new System.Guid("FAC474C6-6AD0-4393-9506-003E7D95EBDC"));
            MapGuid(SharedParameter.CalcPointsMetrics, new System.Guid("D4491E3F-8471-4BC2-AA96-5E943DC58891"));
            MapGuid(SharedParameter.CalcPointsCalculationModes, new System.Guid("1713977C-60CF-4C32-BCD7-09C73F4375C9"));
            MapGuid(SharedParameter.CalcPointsIsDaylightExterior, new System.Guid("0434AE7D-9061-4CA9-B602-B5388D96703B"));
            // The area entries have U and V spacing, U and V offsets, and a W offset with no
            // spacing partner. Each is an independent key. The map holds no rule that ties spacing
            // to offset, so code that reads one must look up the other on its own.
            MapGuid(SharedParameter.CalcPointsAreaPointsSpacingU, new System.Guid("ABCECA7E-3DB5-4B3D-B41B-F1A102D64526"));
            MapGuid(SharedParameter.CalcPointsAreaPointsSpacingV, new System.Guid("049A93F8-0E1F-43DD-8663-9B5ECF8AED9B"));
            MapGuid(SharedParameter.CalcPointsAreaPointsOffsetU, new System.Guid("0D9BDCC4-C071-43A8-AFA4-EB5D1CB8D182"));
            MapGuid(SharedParameter.CalcPointsAreaPointsOffsetV, new System.Guid("2D422B9A-F47A-4416-A5A4-D248E8909A43"));
            MapGuid(SharedParameter.CalcPointsAreaPointsOffsetW, new System.Guid("CA46F50A-BED3-4958-A5B9-108E8712B02C"));
            MapGuid(SharedParameter.CalcPointsAreaBoundaryOffset, new System.Guid("B12652DB-3906-4E16-B004-819C4E21644F"));
            MapGuid(SharedParameter.CalcPointsAreaPointsRotation, new System.Guid("0A9A9784-0A77-4681-A871-24F5DE339B32"));
            MapGuid(SharedParameter.CalcPointsAreaAutoRotatePoints, new System.Guid("967A39FC-DE88-4949-8BF1-A33AF755C05F"));
            MapGuid(SharedParameter.CalcPointsAreaCenterPoints, new System.Guid("F6659300-7CDF-4AAF-AE51-383A6150A528"));
            MapGuid(SharedParameter.CalcPointsAreaIncludePointsInHoles, new System.Guid("84EA743A-0AC7-494A-AD48-0899BBDAD783"));
            MapGuid(SharedParameter.CalcPointsAreaIncludePointsOnBoundary, new System.Guid("6E07D41C-E430-47D2-AE92-FB2C3E73C905"));
            // The area meter entries (AimingMode, Orient, Tilt and AimingPointX, Y and Z) have
            // line meter counterparts further down, each with a different string. A lookup for an
            // area key never returns the GUID of the line key with the same suffix.
            MapGuid(SharedParameter.CalcPointsAreaMeterAimingMode, new System.Guid("9204CE6F-380D-442B-B7C4-DF2B142E060A"));
            MapGuid(SharedParameter.CalcPointsAreaMeterOrient, new System.Guid("C44BB33E-A524-4787-8DF9-6FF34905A9AF"));
            MapGuid(SharedParameter.CalcPointsAreaMeterTilt, new System.Guid("667F061E-1FC8-4AFB-8A9F-DB1C6775EA57"));
            MapGuid(SharedParameter.CalcPointsAreaMeterAimingPointX, new System.Guid("94267CD9-A062-4428-A656-714AF03C96EB"));
            MapGuid(SharedParameter.CalcPointsAreaMeterAimingPointY, new System.Guid("0D6699DB-3CED-4900-9CC9-BD8CE5888799"));
            MapGuid(SharedParameter.CalcPointsAreaMeterAimingPointZ, new System.Guid("4E5DBA38-2C1C-4A0F-830D-9D7D7E27585D"));
            // The line entries: spacing, centring within segments, offset line count, and the same
            // six meter keys as the area run above. As elsewhere, every key here has exactly one
            // MapGuid call.
            MapGuid(SharedParameter.CalcPointsLinePointsSpacing, new System.Guid("7EE31478-59D2-4A08-92C2-F1E18B43DF36"));
            MapGuid(SharedParameter.CalcPointsLineCenterPointsWithinSegments, new System.Guid("82DE159B-E51D-4CF5-85AB-ACA25D0ABFC3"));
            MapGuid(SharedParameter.CalcPointsLineOffsetLinesCount, new System.Guid("F7D3843F-CAD5-48D9-9068-9E974A421D0F"));
            MapGuid(SharedParameter.CalcPointsLineMeterAimingMode, new System.Guid("095DB86C-723B-45D9-A03D-7C8B2E223B70"));
            MapGuid(SharedParameter.CalcPointsLineMeterOrient, new System.Guid("26ECAFC9-AAB3-4779-A8F6-ED38F3242615"));
            MapGuid(SharedParameter.CalcPointsLineMeterTilt, new System.Guid("31AF6BD1-F86E-468D-AA79-4CEDC73AB896"));
            MapGuid(SharedParameter.CalcPointsLineMeterAimingPointX, new System.Guid("ACE43277-8BAE-4FB0-B5BF-247799295C6F"));
            MapGuid(SharedParameter.CalcPointsLineMeterAimingPointY, new System.Guid("6331CCC1-F2CF-43A5-A8F2-9A3361C781B1"));
            MapGuid(SharedParameter.CalcPointsLineMeterAimingPointZ, new System.Guid("30BF158D-027D-4BB0-A17F-3B5ED2BCC003"));
            // CalcPointsCount, CalcPointsDaylightingSite and CalcPointsDaylightingCondition also
            // have entries prefixed Obsolete at the end of this method, with different strings.
            // Both the current and the Obsolete keys resolve, so Contains returns true for the
            // GUID of either.
            MapGuid(SharedParameter.CalcPointsCount, new System.Guid("349B0D18-A05D-40FC-8FE3-42A29BDAEE51"));
            MapGuid(SharedParameter.CalcPointsDaylightingSite, new System.Guid("59EE9E01-398B-4C7C-8F83-B189A8C980F4"));
            MapGuid(SharedParameter.CalcPointsDaylightingCondition, new System.Guid("DBFC279E-0674-49F8-84C2-B936E3132081"));
            // The DefaultIlluminance family sets the pattern repeated below. It has Enabled,
            // Calculated and Updated, then Average, Minimum, Maximum, RangeMinimum, RangeMaximum,
            // PointsInRange, MaximumUniformityGradient and CoefficientOfVariation. A family that
            // follows this pattern needs all of these lines for Guid to cover each key.
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceEnabled, new System.Guid("87aee83d-4996-4cd4-b07b-c83e74cb8281"));
            // From here on, some strings are lower case and others upper case, sometimes within
            // one family. The Guid(string) constructor reads hex digits without regard to case, so
            // the mix changes neither the stored values nor equality in Contains.
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceCalculated, new System.Guid("B39250EF-37F2-4E12-8DB7-8CB22FC0FF98"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceUpdated, new System.Guid("ad82e048-1599-4d21-a0dc-b0bfe8526ee6"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceAverage, new System.Guid("02d19bf3-9d6b-4a16-90f7-cee20c0a02e8"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceMinimum, new System.Guid("5ef48b49-0568-43df-a256-b4b6b22000ce"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceMaximum, new System.Guid("1d0bc1e6-a9d9-4c7d-b4be-76cdc63ce0dd"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceRangeMinimum, new System.Guid("b52c108e-467f-49ea-b246-566beeeb4cba"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceRangeMaximum, new System.Guid("08a3d006-552d-4428-a16a-37616975e878"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminancePointsInRange, new System.Guid("cda8cdf1-73f5-4cb7-bc29-37f2e00e1c78"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceMaximumUniformityGradient, new System.Guid("113a01bd-c46d-4eae-a21e-c95b94ba1e24"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceCoefficientOfVariation, new System.Guid("4a7ca64d-6cb3-4895-85d5-c5189884a7fa"));
            // DefaultDirectIlluminance has only the statistic entries, Average through
            // CoefficientOfVariation. It has no Enabled, Calculated or Updated key in this map.
            // Any such key would have to be added here before Guid could return it without
            // throwing.
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceAverage, new System.Guid("4c097753-2bbc-43f5-bb0c-ea89f4c0b4b4"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceMinimum, new System.Guid("1c9c6320-a329-48cb-8fca-97c8e260dc10"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceMaximum, new System.Guid("2587b948-335c-4bb1-8062-ddabe2ce43b3"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceRangeMinimum, new System.Guid("d31ef774-069a-4ee1-9c86-a7132e363f63"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceRangeMaximum, new System.Guid("2cdc7286-2d2c-44aa-b099-6a6493432412"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminancePointsInRange, new System.Guid("c0bfbc86-5ee8-4033-967c-682fb5076e14"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceMaximumUniformityGradient, new System.Guid("aceeee97-7bcc-48c3-ab84-8ade6a38a3e8"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceCoefficientOfVariation, new System.Guid("a1ebe062-5879-4847-9c19-6877f4ff496e"));
            // DefaultCylindricalIlluminance follows the full pattern, including its own Enabled,
            // Calculated and Updated keys. These keys are separate from the DefaultIlluminance
            // ones, so each family's flags and statistics resolve to different GUIDs.
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceEnabled, new System.Guid("b19a2f2c-0fe9-4736-baad-f25180ed1ed5"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceCalculated, new System.Guid("7a119c76-3ee1-4815-9728-9f0e5c4cba32"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceUpdated, new System.Guid("dfda5ac1-b21e-4cb3-a832-d74230fb54ce"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceAverage, new System.Guid("df69e1c7-c0ff-450f-97bc-6be03220f1dd"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceMinimum, new System.Guid("f91eec54-0e5d-4696-9b79-41543e0177ec"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximum, new System.Guid("a977e5e4-1d99-48be-a258-70a7ad0fadc6"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceRangeMinimum, new System.Guid("d7c244ad-7e20-4711-807b-801f2dc529d9"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceRangeMaximum, new System.Guid("f4d11a60-1ef8-4274-bafd-cb215ec03725"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminancePointsInRange, new System.Guid("cb7c43b9-ac53-4231-abeb-21236d424802"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximumUniformityGradient, new System.Guid("a2eea6da-87cd-4e0c-8359-ac3626c3aca5"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceCoefficientOfVariation, new System.Guid("1c4e3aeb-30a1-4feb-8e5f-991efa19a995"));
            // The CylindricalIlluminanceToIlluminance names contain the names of two other
            // families. They are still distinct keys with their own strings, and none of the three
            // families shares a GUID through this map.
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceEnabled, new System.Guid("136bff6f-c24c-42a4-a5e9-59de49e0f3a1"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceCalculated, new System.Guid("e518e522-86df-450b-a544-c80c366cb3d4"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceUpdated, new System.Guid("a879b2b3-2e8c-4c01-9009-1d5a5495b5bb"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverage, new System.Guid("d148db42-25f6-47f0-bb28-4831e3e87445"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimum, new System.Guid("ec7072a2-31e2-4742-93d9-3bfc5f69301a"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximum, new System.Guid("e4f3d8b1-e39d-4edf-8979-19af33d28e22"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceRangeMinimum, new System.Guid("442ef7d4-9638-42a7-b64e-26a203aa9bd4"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceRangeMaximum, new System.Guid("17dd2581-3726-4a2a-a5d3-dda5838e21f0"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminancePointsInRange, new System.Guid("328f25e7-ee17-4573-afc6-09751fabbcd9"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumUniformityGradient, new System.Guid("1ee5ba2d-f3c0-4022-b16a-b18202d707a7"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceCoefficientOfVariation, new System.Guid("a9efdda7-cdba-4f07-8019-7c8f018487f2"));
            // DefaultLuminanceDiffuse follows the same full pattern. Its order inside the family
            // matches the families above. The order makes no difference to the dictionary but
            // keeps the blocks easy to compare line by line.
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseEnabled, new System.Guid("abb62c68-ead2-4745-83f0-4d3ec4b9d9dc"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseCalculated, new System.Guid("a9c02dca-3da1-4f88-8e6a-1541092c21c5"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseUpdated, new System.Guid("5219406e-edd9-4995-92ba-cb8e1fb598a1"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseAverage, new System.Guid("7bac87ea-d134-4584-8fbb-c785207a5768"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseMinimum, new System.Guid("41f0461a-3971-4523-8910-809880bb24db"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximum, new System.Guid("ad2456a4-c247-43eb-9516-0e84a42b2f50"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseRangeMinimum, new System.Guid("aeb21769-9fc9-493d-bb2d-6a99c1498bd6"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseRangeMaximum, new System.Guid("bfa9b4fc-1464-4daf-afb9-f36639637ce1"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffusePointsInRange, new System.Guid("e04cfba5-15ea-40ca-b33b-37bf1d59fda6"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximumUniformityGradient, new System.Guid("74f0f8ff-7500-4496-a361-7bf1fc1dabf2"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseCoefficientOfVariation, new System.Guid("4106972f-4189-4926-a90c-2a4b6829dc41"));
            // The DefaultExitance family switches case partway through: its flags and its last
            // three entries are lower case, and its middle statistics are upper case. As noted
            // above, this has no effect on the parsed values.
            MapGuid(SharedParameter.CalcPointsDefaultExitanceEnabled, new System.Guid("680f2330-a329-4a23-8950-575cd432a234"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceCalculated, new System.Guid("a1b3f18b-2273-46d2-bab1-1376b5e916c4"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceUpdated, new System.Guid("c28a209c-2f36-4ec8-b74e-ccebd86e00bc"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceAverage, new System.Guid("F6118B88-D2D5-4FAE-926F-35C2C70777D2"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceMinimum, new System.Guid("9E4F1EF7-7979-438D-BC73-36BA533E74B9"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceMaximum, new System.Guid("EF6566F7-65BC-4250-BD58-23859583F5F9"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceRangeMinimum, new System.Guid("5073CECE-D864-4517-90D4-542A275E0C53"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceRangeMaximum, new System.Guid("B3AC1280-20DE-40D3-8DF1-059A757ECFA3"));
            MapGuid(SharedParameter.CalcPointsDefaultExitancePointsInRange, new System.Guid("845de6d6-cf60-48c7-88ac-b821ca3c2bb9"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceMaximumUniformityGradient, new System.Guid("5ad1b20d-a7cd-4d29-a8ac-add116aa82a1"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceCoefficientOfVariation, new System.Guid("fbd3ffbb-2e86-4ae3-a22f-92a170c7e53b"));
            // DefaultUnifiedGlareRating is the last Default family in this run. It also has the
            // full pattern, so every family prefixed Default except Direct has Enabled, Calculated
            // and Updated keys.
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingEnabled, new System.Guid("e28fa4ae-a0b4-4513-b9ed-9471a5db9751"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingCalculated, new System.Guid("82ecb3ff-f382-4a13-9784-045e2906e17c"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingUpdated, new System.Guid("3fa10fbe-13f6-4a08-a7fe-f14b192f6923"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingAverage, new System.Guid("4daf7b59-271f-43a3-8cb3-55e4e5c650e2"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingMinimum, new System.Guid("e7603c93-e8b0-47e1-85ad-cfba7ff718e2"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximum, new System.Guid("7afb86ef-ae60-4d99-b472-662b7133a9ba"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingRangeMinimum, new System.Guid("4345e717-7c73-4329-8496-86d9690d5682"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingRangeMaximum, new System.Guid("8a719db5-d527-40e2-aafc-474a5dd20e96"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingPointsInRange, new System.Guid("22ab8df2-8c97-4371-9c70-b93e31167ab8"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximumUniformityGradient, new System.Guid("3fd5d4a8-9a84-459e-a3e5-2c13bc9ccb63"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingCoefficientOfVariation, new System.Guid("15f8a1a7-59fd-4ce6-a723-82713037c3ce"));
            // The Emergency families repeat the Default ones in the same order: Illuminance,
            // DirectIlluminance, CylindricalIlluminance, CylindricalIlluminanceToIlluminance,
            // LuminanceDiffuse, Exitance and UnifiedGlareRating. Each has its own strings, so a
            // Default key and an Emergency key with the same suffix never resolve to the same GUID
            // through a shared line.
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceEnabled, new System.Guid("a4602807-fc58-4db5-9457-fa80ef09dd7f"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceCalculated, new System.Guid("ccb14d15-9097-4d5a-95d1-963b50a80ae4"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceUpdated, new System.Guid("34e3bb6e-ec51-4232-b973-e4942c020c0d"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceAverage, new System.Guid("077e95a2-c7b5-4873-8f26-0c7b69ee5ad0"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceMinimum, new System.Guid("06a7c24f-5995-42e2-aeef-3bff7392977b"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceMaximum, new System.Guid("a5a9f444-b758-49fc-8b40-ae0910fb5611"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceRangeMinimum, new System.Guid("9ec83a66-d0af-4a8d-8bef-ff990c0b4f82"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceRangeMaximum, new System.Guid("b85a1764-c5fc-4974-b8b7-38709c3c3e2e"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminancePointsInRange, new System.Guid("4c024210-fa84-40bd-9ed1-b63ec327141a"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceMaximumUniformityGradient, new System.Guid("fa97d647-eabc-4728-a96f-18b280f684f7"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceCoefficientOfVariation, new System.Guid("eb058f09-3791-4536-b148-0c858e843b21"));
            // As with the Default block, EmergencyDirectIlluminance carries only the statistic
            // keys and no Enabled, Calculated or Updated entries.
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceAverage, new System.Guid("629af076-a6a5-449f-895d-e2e8d1d5fba2"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceMinimum, new System.Guid("3b906476-49da-4cdc-a67a-0c49f8d09845"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximum, new System.Guid("1866e6c3-021e-4ef8-802c-4eb76f214c25"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceRangeMinimum, new System.Guid("796b7927-4939-4e06-9689-d37a45338f6e"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceRangeMaximum, new System.Guid("42e4eca1-8bea-43ba-9a1e-d4b94e99dc5d"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminancePointsInRange, new System.Guid("d985e79d-b0b3-4f00-8ecb-2c3fa901e010"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximumUniformityGradient, new System.Guid("35342131-f929-4a8f-882b-450798234f00"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceCoefficientOfVariation, new System.Guid("b67b8863-420c-41c1-984a-14b8f19c7af6"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceEnabled, new System.Guid("9e1cee34-b2a8-436a-9f83-23c2ace87596"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceCalculated, new System.Guid("8d3f6b23-cb27-41ea-9cb9-417585ce7be9"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceUpdated, new System.Guid("5b589850-c814-4523-9d22-81e851a4bebf"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceAverage, new System.Guid("a67b8d3a-d63b-4b42-b415-4b3f89c4c6ad"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMinimum, new System.Guid("9f6445fd-d015-4447-b669-aba2e4410b68"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximum, new System.Guid("92482347-9acb-403b-8958-c382fd17b3f6"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceRangeMinimum, new System.Guid("cbe5b590-c724-477e-a0ee-cdb4adb075a6"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceRangeMaximum, new System.Guid("e2f9caec-be0a-4393-857f-24cc52d8c810"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminancePointsInRange, new System.Guid("c8de05e9-d52d-4d9a-9cf8-3a12f24e09fd"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximumUniformityGradient, new System.Guid("eeb5f842-dec6-4c97-8847-0b7af057aabc"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceCoefficientOfVariation, new System.Guid("bfed2671-d4af-4d55-bba7-922c324ef21d"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceEnabled, new System.Guid("c191e794-9834-4296-b7ba-25619f209b42"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceCalculated, new System.Guid("02ccb01e-438d-41db-8d61-4e3333564f21"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceUpdated, new System.Guid("8523abec-81a9-4e2f-8e3f-e5183f0108ed"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverage, new System.Guid("5aa5d793-c43a-4c0a-a7e3-f78a7dfd207f"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimum, new System.Guid("a6d2fc56-599d-4aec-a983-ba5c4cb18921"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximum, new System.Guid("07ee96e7-4aa2-4dfa-8c59-cd127afa0332"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceRangeMinimum, new System.Guid("cb51eaca-3a25-4d1b-a518-bc6afe752c00"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceRangeMaximum, new System.Guid("31b9337a-3f94-40e3-b77b-ac7605d54e8e"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminancePointsInRange, new System.Guid("e926387a-a40a-4580-af42-a484d9a7e383"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumUniformityGradient, new System.Guid("83929f97-2888-4702-b3d0-f4754756341e"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceCoefficientOfVariation, new System.Guid("c9fac591-98ec-480b-9f40-42c4336fb918"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseEnabled, new System.Guid("d4c7db9c-9577-4b43-ad61-327eacb80d8f"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseCalculated, new System.Guid("33bc0361-841c-4b8d-86f0-de9aaf6b1356"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseUpdated, new System.Guid("538f5de0-1294-4dc5-a90d-c300de6b7e76"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseAverage, new System.Guid("43a55522-6229-48da-95f6-c88ff7a8fba6"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseMinimum, new System.Guid("4923be48-1dc6-42e3-a323-7de55ca18fe9"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximum, new System.Guid("c4ddca59-c369-4099-b37e-7c2f87d52c82"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseRangeMinimum, new System.Guid("70c867bd-3950-46e3-8707-3d78bac5b92c"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseRangeMaximum, new System.Guid("79f786d3-0d95-4f3d-887b-300b9c032659"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffusePointsInRange, new System.Guid("4696ea2b-00c5-43bd-8b8a-11eacb6c8443"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximumUniformityGradient, new System.Guid("e8d4bee9-bd72-46bc-bc8f-45d9de61e6d7"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseCoefficientOfVariation, new System.Guid("e0a18c7e-a7a1-4bf7-a2d7-eaef08a12b2b"));
            // EmergencyExitance has the same mixed-case layout as DefaultExitance, with upper-case
            // strings only for Average through RangeMaximum. Equality in Contains is unaffected.
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceEnabled, new System.Guid("6cfa4b2b-0574-4ac6-8a1f-6eccd20c9fa8"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceCalculated, new System.Guid("4d77138c-5001-4e65-9a72-42f6b724df81"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceUpdated, new System.Guid("1b8e5362-c732-4148-92bc-bd3d522ef565"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceAverage, new System.Guid("74B44206-20D7-4C8E-AE73-FBA21202D2A0"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceMinimum, new System.Guid("13C3B45F-9A55-4A06-A4A8-C7BC95DC548B"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceMaximum, new System.Guid("BF6B3408-89D9-4191-95DD-C0EF1C763C93"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceRangeMinimum, new System.Guid("AE642588-5224-45F9-AC5D-ED19F3154F55"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceRangeMaximum, new System.Guid("40935C71-4849-4C14-901C-463683DC7C1F"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitancePointsInRange, new System.Guid("95864c60-3927-4bf4-96bb-b339b5fe6192"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceMaximumUniformityGradient, new System.Guid("f112a1c9-8b48-4146-8c74-583977702f04"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceCoefficientOfVariation, new System.Guid("cf7d4fe2-392b-4d8d-b6cf-adb761610ad3"));
            // EmergencyUnifiedGlareRating closes the Emergency families. Together with the Default
            // block, these lines give the two prefixes the same set of family names.
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingEnabled, new System.Guid("11f104a6-f425-431e-af48-8ac89b5797ba"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingCalculated, new System.Guid("1f47ee35-353e-4309-a18b-5f1b77facc9c"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingUpdated, new System.Guid("ddd190c2-d281-4a4d-a7be-ab7b0a2f2afa"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingAverage, new System.Guid("17a7753a-e25f-4826-a5d3-0981106ff175"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMinimum, new System.Guid("09caf59c-a701-4467-a990-bce89d940444"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximum, new System.Guid("77eec364-58d8-4518-b248-1b5ab2040f3f"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingRangeMinimum, new System.Guid("02cc33d3-0d70-4a90-8eb8-384164ecdd76"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingRangeMaximum, new System.Guid("0d326ef4-7e08-4576-a939-794168d321f3"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingPointsInRange, new System.Guid("f45ba8b9-44a0-4687-8a42-3bb5970f42ef"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximumUniformityGradient, new System.Guid("6746eeb7-103a-46e3-8a25-e4ef5ebd13c5"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingCoefficientOfVariation, new System.Guid("db8c52fa-58fb-4c27-953f-a09d8f87c948"));
            // The Daylighting families are Illuminance, LuminanceDiffuse, Exitance,
            // DaylightFactor, CylindricalIlluminance and CylindricalIlluminanceToIlluminance. No
            // DirectIlluminance or UnifiedGlareRating family carries the Daylighting prefix
            // anywhere in this method, so Guid has no such keys to return.
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceEnabled, new System.Guid("1bef8a75-4603-4c07-ba0f-4f0634789ce7"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceCalculated, new System.Guid("fe091012-63ad-4c79-955a-4dcb5e9e7ef9"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceUpdated, new System.Guid("e7dba5f0-abc2-4e4d-a3ee-4785514520e7"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceAverage, new System.Guid("3adbbd68-c2a6-44a4-b2d6-ac06b74fc3e7"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceMinimum, new System.Guid("84a82451-ebfd-4e60-bb95-a6bea5561220"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceMaximum, new System.Guid("99b00d88-b120-4206-bb62-652648b22f3f"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceRangeMinimum, new System.Guid("6688e9b8-ea68-4e5e-bd14-8f88071e0c6c"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceRangeMaximum, new System.Guid("cc974906-54f3-4c1f-ab06-87a366291cef"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminancePointsInRange, new System.Guid("14ff3619-7662-4ce4-aad3-a56b4b1605ab"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceMaximumUniformityGradient, new System.Guid("7f12c619-ade4-433a-87c2-f496b2c18aa8"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceCoefficientOfVariation, new System.Guid("a2d42b45-1f05-4ef5-8757-ae73d8bf3c71"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseEnabled, new System.Guid("a1c5468e-c991-4a5d-a9c1-bb62e2aa28e0"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseCalculated, new System.Guid("c563f5c8-0d06-4873-a906-ea904d99466a"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseUpdated, new System.Guid("22549492-d238-42d1-be39-5477406e3787"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseAverage, new System.Guid("3ec02d51-9e83-4ddd-b6c8-6725704ab2b9"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseMinimum, new System.Guid("74be3cbc-5b7b-48aa-8663-46b7b3ebf92a"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximum, new System.Guid("f929acca-c1aa-49dc-9d0a-cf631963b87b"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseRangeMinimum, new System.Guid("10a60229-8938-4835-902f-19383849ce76"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseRangeMaximum, new System.Guid("e2bdba5f-d71a-4cf4-acdf-9e6fc1b6edc3"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffusePointsInRange, new System.Guid("5d62e319-660e-4c5e-bb42-2977ff8324f4"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximumUniformityGradient, new System.Guid("cc6a95f4-7544-4c1e-912d-8c6679232f32"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseCoefficientOfVariation, new System.Guid("839b3337-2184-4ca7-8346-0a6a0d264b75"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceEnabled, new System.Guid("622974ca-a381-42d6-b833-8e35840d97ef"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceCalculated, new System.Guid("58f4090f-4df5-419c-9ac2-91c24f2df592"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceUpdated, new System.Guid("7eb0a40f-f409-4a0f-a600-0c26892871fd"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceAverage, new System.Guid("A9BA863C-50D2-40BC-8B3C-690C080116F4"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceMinimum, new System.Guid("8115AA09-65D4-4334-8B46-182CAB225BE6"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceMaximum, new System.Guid("30F1F3B6-28F7-4964-AAE3-FDB4D2E48BAB"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceRangeMinimum, new System.Guid("1B7E77E5-0A18-4425-969D-E205A77CF09E"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceRangeMaximum, new System.Guid("B58CC84D-C7D3-43A7-B595-B69D9414337F"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitancePointsInRange, new System.Guid("8304efae-cdd9-4e29-a7d3-b9ecb30735b4"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceMaximumUniformityGradient, new System.Guid("9bd0fb68-8144-460a-b30e-c4823f66dde2"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceCoefficientOfVariation, new System.Guid("edc8a400-ad55-41a3-9e9c-a212127a0acb"));
            // DaylightingDaylightFactor appears only under the Daylighting prefix. It is a
            // different key from the unprefixed CalcPointsDaylightFactor statistics further down,
            // and the strings differ as well.
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorEnabled, new System.Guid("5c5a1d24-f6b0-4768-9898-985a5941afd6"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorCalculated, new System.Guid("3c1c5da4-e920-407e-b278-cb704e384ef5"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorUpdated, new System.Guid("144ee534-c419-4599-b0b8-b22de79a3b3b"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorAverage, new System.Guid("4E699784-FC3D-4FFC-9531-30D6A5E1122A"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorMinimum, new System.Guid("BE4074A8-4CDE-4B46-8E7C-7790F2867581"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorMaximum, new System.Guid("856C592E-C44E-4154-B55A-6B1CF8DC4FFF"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorRangeMinimum, new System.Guid("EE61E3D1-D89E-4467-B288-BA5053031EEF"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorRangeMaximum, new System.Guid("EC3E4E0E-71FF-4147-80D6-98CE510185F5"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorPointsInRange, new System.Guid("ec11780a-bfaf-40b5-9b9b-1dafbf7fdfaf"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorMaximumUniformityGradient, new System.Guid("a21370ee-511a-42e7-95f1-77682268d7a2"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorCoefficientOfVariation, new System.Guid("7fc75d58-87bf-49b7-97ce-916365eef92b"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceEnabled, new System.Guid("f4bbe9f7-2e44-44b9-bb77-1541e78bd549"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceCalculated, new System.Guid("59bc4c47-40c7-4855-bbfc-a5825b5bd1dc"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceUpdated, new System.Guid("2eca4ced-8dda-4c0f-b931-cbf4e2b960c1"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceAverage, new System.Guid("78f32c21-05f2-43bf-9a02-a8c31f59c747"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMinimum, new System.Guid("5755f14a-0dec-4773-8d54-906c8fdeea1b"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximum, new System.Guid("20433e63-58a7-4d83-9b4f-34eb1606e221"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceRangeMinimum, new System.Guid("8f7856c0-3048-4619-98f2-1ebff2e5e6c3"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceRangeMaximum, new System.Guid("38902163-ef15-428f-89b1-ba006748fdc9"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminancePointsInRange, new System.Guid("55b36f79-0320-489b-a7aa-f87e06bc67ec"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximumUniformityGradient, new System.Guid("b0c29e1e-7b62-4575-94c3-55689b968a5e"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceCoefficientOfVariation, new System.Guid("feb4a0d9-3714-43a5-9dc8-775c4a178757"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceEnabled, new System.Guid("44d8fa88-3532-401a-bcf0-06a3187f4877"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceCalculated, new System.Guid("6cf9fb29-b192-4870-812b-81ad40bb17e1"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceUpdated, new System.Guid("b615e968-9232-41c1-92a0-bed070ac7e65"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverage, new System.Guid("2025ceba-d5b2-4817-b0a2-8c19f6b8eb52"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimum, new System.Guid("4ada861c-fafb-4456-ac2b-c32b990b55fd"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximum, new System.Guid("f06e3a51-8349-49c1-9ce6-2345da113d8b"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceRangeMinimum, new System.Guid("6c77799f-cff0-4138-b820-caa0c0db18c3"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceRangeMaximum, new System.Guid("63c60a99-8f16-488f-89ee-9ea48c361adc"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminancePointsInRange, new System.Guid("d2e66c1f-afd7-46bf-a9ac-cfb19f8d19b9"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumUniformityGradient, new System.Guid("fc718be0-c98a-4ff7-8c13-8fb123e6e283"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceCoefficientOfVariation, new System.Guid("6fb0b82d-933b-4d7e-8773-b40e1bfc2699"));
            // HorticulturePhotosyntheticPhotonFluxDensity is the only family with the Horticulture
            // prefix. It follows the full pattern, flags included.
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityEnabled, new System.Guid("01ffb5ea-955e-4f17-a052-2642b7d34f0f"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityCalculated, new System.Guid("84819cad-36ea-48ea-91f8-50a8a0bae3f2"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityUpdated, new System.Guid("ae5d838e-ec12-431d-9cfc-e210810f86a0"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverage, new System.Guid("74214490-1668-4fe0-82f6-ca443944d600"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimum, new System.Guid("e3038955-db6a-4e57-96f1-b2b1a6a86c66"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximum, new System.Guid("bc848a6c-f758-4328-8bc4-806243df6e39"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityRangeMinimum, new System.Guid("4ecf5a44-1325-45f2-82ee-267a4437b049"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityRangeMaximum, new System.Guid("4f5895e6-6bf4-49cc-b7de-6c70b3420d70"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityPointsInRange, new System.Guid("4d943aab-06af-4927-9ddd-e8aa3c1769e5"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumUniformityGradient, new System.Guid("cdaa9f82-7afb-4c9d-8251-d08aba19f370"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityCoefficientOfVariation, new System.Guid("e6f0fb17-fe76-4e58-83ab-bd0e9d5cdf9f"));
            // The ratio entries come in groups of six, one group per family. The suffixes run
            // AverageToMaximum, AverageToMinimum, MaximumToAverage, MaximumToMinimum,
            // MinimumToAverage and MinimumToMaximum. Each ratio is stored as its own key, not
            // derived from the statistic keys, so adding a family's ratios means adding all six
            // lines.
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceAverageToMaximumRatio, new System.Guid("9218757F-1A49-4C0B-B640-55D7456747BC"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceAverageToMinimumRatio, new System.Guid("5897C6A5-F8B5-4614-8A06-4866174C2A11"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceMaximumToAverageRatio, new System.Guid("345436FB-F7B0-44A9-9161-8B72624A5469"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceMaximumToMinimumRatio, new System.Guid("945CB78F-7CE7-4511-8645-C70731F71B96"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceMinimumToAverageRatio, new System.Guid("F486F598-9DE8-4F11-B339-8FAD2FC723A4"));
            MapGuid(SharedParameter.CalcPointsDefaultIlluminanceMinimumToMaximumRatio, new System.Guid("D91C7F9E-761E-4EC4-919F-E1437749B29F"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceAverageToMaximumRatio, new System.Guid("ba132714-dbe4-47f0-8456-9dd210cd939d"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceAverageToMinimumRatio, new System.Guid("9c7a5288-9109-42a9-8b46-3912367bff0e"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceMaximumToAverageRatio, new System.Guid("33925b7a-23c6-485f-af2d-d57e6db7776e"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceMaximumToMinimumRatio, new System.Guid("0a91747d-3e86-4f00-affc-9e609b5cd29f"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceMinimumToAverageRatio, new System.Guid("0805d2d3-1347-4564-8f5f-e14f1dd7fc12"));
            MapGuid(SharedParameter.CalcPointsDefaultDirectIlluminanceMinimumToMaximumRatio, new System.Guid("456caabd-c396-4648-98ab-30cccfcfef55"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceAverageToMaximumRatio, new System.Guid("A126E80C-396F-4177-AFF4-77BED84D83A6"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceAverageToMinimumRatio, new System.Guid("B7D548F8-30C0-4964-9A3F-C4404A73549B"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceMaximumToAverageRatio, new System.Guid("8BA5D234-6EE6-47F6-B439-42639FFFBD7D"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceMaximumToMinimumRatio, new System.Guid("66A288BA-A3DC-421D-8F77-268B08EC394A"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceMinimumToAverageRatio, new System.Guid("17ECAB52-03A4-414F-BADA-723DBEEF6F85"));
            MapGuid(SharedParameter.CalcPointsDefaultExitanceMinimumToMaximumRatio, new System.Guid("4FE8C356-60DA-40A8-AB43-CD2F89D7D09C"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseAverageToMaximumRatio, new System.Guid("C58A82A3-AB6F-479E-935E-6C4B5CE0B979"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseAverageToMinimumRatio, new System.Guid("5ECF5CAA-BA1E-4049-BCDA-4DD6345A8E1B"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximumToAverageRatio, new System.Guid("8FCB6FF2-E0D4-46FF-96E2-CDF65507A8AD"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseMaximumToMinimumRatio, new System.Guid("4E807E7F-BE25-4F12-AE63-DCF79BA5A176"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseMinimumToAverageRatio, new System.Guid("CD620001-5543-442A-9470-8868D6E72DAA"));
            MapGuid(SharedParameter.CalcPointsDefaultLuminanceDiffuseMinimumToMaximumRatio, new System.Guid("DB9B30D0-6EA8-4B49-B66D-D184B09B1099"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingAverageToMaximumRatio, new System.Guid("6514FBF1-3CFC-4CD6-B9A6-9877C234BF5E"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingAverageToMinimumRatio, new System.Guid("80B3EC1F-FED6-4CDE-81B4-95F147C1612E"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximumToAverageRatio, new System.Guid("5D6BB4E8-9427-4382-B05C-79B82FC98841"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingMaximumToMinimumRatio, new System.Guid("E808050C-80BE-44E4-9AE4-4691634B143D"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingMinimumToAverageRatio, new System.Guid("9210D17A-E18B-496E-A41D-A2C5BBDE0A22"));
            MapGuid(SharedParameter.CalcPointsDefaultUnifiedGlareRatingMinimumToMaximumRatio, new System.Guid("45ACA003-5214-4550-9853-7C8306B517BE"));
            // The Emergency ratio groups cover Illuminance, DirectIlluminance, Exitance,
            // LuminanceDiffuse and UnifiedGlareRating, the same five families as the Default ratio
            // groups just above.
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceAverageToMaximumRatio, new System.Guid("3C646545-BF5F-4BCE-902F-9554F0BBB56D"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceAverageToMinimumRatio, new System.Guid("3336BC5E-CC1A-44E5-BAC1-C24552F61D48"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceMaximumToAverageRatio, new System.Guid("2DA34939-6123-4F5E-8B8D-1E68D0769208"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceMaximumToMinimumRatio, new System.Guid("71781B32-CC4C-4DF4-83B5-A2FF4163BA89"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceMinimumToAverageRatio, new System.Guid("AA824A89-2C45-430C-995C-46105BA9F8C2"));
            MapGuid(SharedParameter.CalcPointsEmergencyIlluminanceMinimumToMaximumRatio, new System.Guid("EDD48AA3-2D30-4D79-ACD7-7192AA9D0FF7"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceAverageToMaximumRatio, new System.Guid("5b8f96f3-2eda-4501-a4db-3144f29d6162"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceAverageToMinimumRatio, new System.Guid("12c7fdc5-fc25-44b4-b3b5-7450bcf22dbd"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximumToAverageRatio, new System.Guid("69461228-2ad0-47c9-bd7f-375d26ea827d"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceMaximumToMinimumRatio, new System.Guid("0556a65a-d91f-4ed1-bc6e-d8a5c5a6895d"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceMinimumToAverageRatio, new System.Guid("30db9573-d70d-42a5-a5b0-de52ce1306c3"));
            MapGuid(SharedParameter.CalcPointsEmergencyDirectIlluminanceMinimumToMaximumRatio, new System.Guid("c3a41227-8544-43bd-9ab3-c00944f47630"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceAverageToMaximumRatio, new System.Guid("E96DDE7F-30BF-484D-90C8-740645CF37EB"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceAverageToMinimumRatio, new System.Guid("FFFE106E-D7BC-4979-B02B-F2662E48F13E"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceMaximumToAverageRatio, new System.Guid("AAC69E54-3E99-4F8A-9427-75F65B40B68E"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceMaximumToMinimumRatio, new System.Guid("4BC77B1C-AAAD-4854-9809-C81EB110D3D7"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceMinimumToAverageRatio, new System.Guid("6544CE9E-6B43-4EEB-A9B1-214506969165"));
            MapGuid(SharedParameter.CalcPointsEmergencyExitanceMinimumToMaximumRatio, new System.Guid("D5CC2A94-5D0C-43A4-84ED-7B4A5FE576AE"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseAverageToMaximumRatio, new System.Guid("6095BED2-5656-4553-9800-6F661DBB7FF1"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseAverageToMinimumRatio, new System.Guid("50481DBF-0891-4219-BB13-7C5E8D69E936"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximumToAverageRatio, new System.Guid("173F834C-F22F-43AB-B7F9-8613FEC524AA"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseMaximumToMinimumRatio, new System.Guid("B75009B7-5AA5-4AD7-B475-ACE6E5E9B7C9"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseMinimumToAverageRatio, new System.Guid("0536FF34-8676-4ED1-BC6D-2E7A4A772B6E"));
            MapGuid(SharedParameter.CalcPointsEmergencyLuminanceDiffuseMinimumToMaximumRatio, new System.Guid("56DD750B-BDB4-4C70-A38F-B042056629DF"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingAverageToMaximumRatio, new System.Guid("64FE22EA-EFF3-427E-89A7-63C008851AFE"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingAverageToMinimumRatio, new System.Guid("6786CDEF-1439-4E35-A7FE-6535074717D0"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximumToAverageRatio, new System.Guid("1417A305-FCC1-4CFA-8E8C-F0E9F5A5B588"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMaximumToMinimumRatio, new System.Guid("7CDA53A0-7E84-4B0D-A2A3-04E42BE780B4"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMinimumToAverageRatio, new System.Guid("C1BFB86B-B786-4601-BB55-5CBFA12F5E33"));
            MapGuid(SharedParameter.CalcPointsEmergencyUnifiedGlareRatingMinimumToMaximumRatio, new System.Guid("D2DB1C79-C84A-4255-82AD-F8D8BF882170"));
            // The Daylighting ratio groups cover Illuminance, Exitance, LuminanceDiffuse and
            // DaylightFactor. The cylindrical Daylighting ratios come later, in separate groups.
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceAverageToMaximumRatio, new System.Guid("0CF0392A-AB22-4BC8-9019-58167671A59F"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceAverageToMinimumRatio, new System.Guid("348A8A30-7911-407E-9E68-CED07FAD53CD"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceMaximumToAverageRatio, new System.Guid("58F38D13-4BA9-46A6-B696-3274A0B5B2A0"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceMaximumToMinimumRatio, new System.Guid("63848E1F-FCF4-4412-831C-BDFE3A2B1B78"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceMinimumToAverageRatio, new System.Guid("27B8C60E-37E3-4986-8E85-11C8D33305FA"));
            MapGuid(SharedParameter.CalcPointsDaylightingIlluminanceMinimumToMaximumRatio, new System.Guid("C941811D-DF64-4949-A12D-C24C214A8913"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceAverageToMaximumRatio, new System.Guid("9340E1D3-9D9A-4DDD-89E9-483361030D1F"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceAverageToMinimumRatio, new System.Guid("63216288-84A7-4EC0-B404-6AAE7A520B9A"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceMaximumToAverageRatio, new System.Guid("101CCFDB-75F5-4FE8-B35C-6DC976F084F8"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceMaximumToMinimumRatio, new System.Guid("1B143EE0-762B-4F0B-9D2A-848354486389"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceMinimumToAverageRatio, new System.Guid("2273F19E-BD3B-4770-92C3-FC306668EBC5"));
            MapGuid(SharedParameter.CalcPointsDaylightingExitanceMinimumToMaximumRatio, new System.Guid("60CEBA5A-F950-47D9-B726-E1E18DB01237"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseAverageToMaximumRatio, new System.Guid("91EE21B7-77DF-4743-8AD5-C04E3207D5FF"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseAverageToMinimumRatio, new System.Guid("B9F6CEF6-FF2B-4184-B33A-8E0D895ABFDB"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximumToAverageRatio, new System.Guid("B33CEEE8-2024-4206-81E5-1C5F6C3353D4"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseMaximumToMinimumRatio, new System.Guid("700B3156-AFCD-4EF0-8337-B4959EFEA5DB"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseMinimumToAverageRatio, new System.Guid("7D0F2A7C-F7D5-492B-B438-77B737DA866F"));
            MapGuid(SharedParameter.CalcPointsDaylightingLuminanceDiffuseMinimumToMaximumRatio, new System.Guid("E018ED61-895C-4C1B-B62D-D8C602C7753C"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorAverageToMaximumRatio, new System.Guid("00313081-D8BF-471B-B863-5F06BA1F9D25"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorAverageToMinimumRatio, new System.Guid("4C651A2F-2D2F-4C5A-A083-74A2BE77D011"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorMaximumToAverageRatio, new System.Guid("5E4D800D-002B-4A8C-9814-3B564BD0557C"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorMaximumToMinimumRatio, new System.Guid("747BBA31-7FEC-47AE-96E9-AC86454C9B90"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorMinimumToAverageRatio, new System.Guid("E25E78B1-1323-4822-B559-53C493F5BAE4"));
            MapGuid(SharedParameter.CalcPointsDaylightingDaylightFactorMinimumToMaximumRatio, new System.Guid("C7DEE208-8109-4C4C-8133-22D2093AA9BD"));
            // The Horticulture ratio group has the same six suffixes. Together with the family at
            // the earlier Horticulture lines, it makes up every Horticulture key in this map.
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverageToMaximumRatio, new System.Guid("b0ddbac7-228f-408e-a5ff-5d93682f4fd2"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityAverageToMinimumRatio, new System.Guid("efafff90-5fd5-4e03-8cb4-13cb2606e184"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumToAverageRatio, new System.Guid("7c56917a-7e23-4adc-8572-b0b336cde4cd"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMaximumToMinimumRatio, new System.Guid("b5f326ed-cecc-4047-9b1b-fd7dba2007a9"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimumToAverageRatio, new System.Guid("1036893c-4797-4239-bc2a-4551ab645d45"));
            MapGuid(SharedParameter.CalcPointsHorticulturePhotosyntheticPhotonFluxDensityMinimumToMaximumRatio, new System.Guid("8d16818a-3470-4754-be1b-539191cfe9fb"));
            // The ratio groups for CylindricalIlluminance are listed after all the others, for
            // Default, then Emergency, then Daylighting. Their position does not matter to the
            // dictionary, since lookup is by key alone.
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceAverageToMaximumRatio, new System.Guid("54baa850-315c-4f94-a610-cec66bb2dcd7"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceAverageToMinimumRatio, new System.Guid("a5ae11ae-fa83-4569-8c48-90ddfffc9f32"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximumToAverageRatio, new System.Guid("f189682a-a3ff-4dc5-9bde-16ff5c5a83e7"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceMaximumToMinimumRatio, new System.Guid("47711624-9002-46d2-a694-dd7b39ef2e8f"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceMinimumToAverageRatio, new System.Guid("75f184ab-ebd4-4b42-ad35-bf7ade9be335"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceMinimumToMaximumRatio, new System.Guid("8752e3cc-e3bc-48da-b738-65abb2108992"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceAverageToMaximumRatio, new System.Guid("c766974e-f47f-4450-b889-1db5bca500b2"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceAverageToMinimumRatio, new System.Guid("7f103d93-71aa-49d0-aeb9-b05902253be1"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximumToAverageRatio, new System.Guid("3423dd68-e791-4338-bb41-3f992632930a"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMaximumToMinimumRatio, new System.Guid("f6f9a488-64cb-4589-8b82-ba69d30f34d5"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMinimumToAverageRatio, new System.Guid("7775a62c-ed94-4ff1-a75e-c50b9033a55e"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceMinimumToMaximumRatio, new System.Guid("f6e0830f-dd55-4c12-92e7-ee6fd240ade5"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceAverageToMaximumRatio, new System.Guid("38273c97-603b-4098-834c-1dd7800fa857"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceAverageToMinimumRatio, new System.Guid("72e7a231-ef08-4b75-9731-1b49c8c8767f"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximumToAverageRatio, new System.Guid("172a6b38-3220-4f97-bbd1-fbd0792c4777"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMaximumToMinimumRatio, new System.Guid("d47dc2c4-e58c-418f-8e3d-bb3f2f351fc0"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMinimumToAverageRatio, new System.Guid("5507a478-6816-4a82-868a-c983a86e9cb9"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceMinimumToMaximumRatio, new System.Guid("2beed0f8-847b-4e4d-80c5-4c57d051f59e"));
            // The ratio groups for CylindricalIlluminanceToIlluminance follow in the same Default,
            // Emergency, Daylighting order. With these lines, every family that has ratio keys has
            // all six of them.
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverageToMaximumRatio, new System.Guid("f5ed888e-cea6-482c-b1af-ec1c22a1a8d7"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceAverageToMinimumRatio, new System.Guid("08489247-d157-41b5-ae24-e6891b4749d0"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumToAverageRatio, new System.Guid("7e8798d8-951a-434c-afa1-4e431914a534"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio, new System.Guid("52bbab64-9686-4d52-a1d8-158e6fea995f"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimumToAverageRatio, new System.Guid("99aa446f-38d3-4610-a6e7-bcfeaa440a48"));
            MapGuid(SharedParameter.CalcPointsDefaultCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio, new System.Guid("5996d36f-14b4-4081-9173-6cc00f970bea"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverageToMaximumRatio, new System.Guid("e76f84a9-7382-4310-b8e5-905b075901da"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceAverageToMinimumRatio, new System.Guid("5f687521-5582-420b-b29a-cfcb055db16a"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumToAverageRatio, new System.Guid("0ba4c252-a767-488b-a634-1c1f4a03b776"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio, new System.Guid("6e8725c2-7aed-4ce0-b8c0-a4d898162627"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimumToAverageRatio, new System.Guid("906282bb-d19f-4bed-b2a5-f7d2d53f8d14"));
            MapGuid(SharedParameter.CalcPointsEmergencyCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio, new System.Guid("43fdb649-636a-4c28-a501-d3153e7ac30b"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverageToMaximumRatio, new System.Guid("87c6f533-80b4-4cbb-aeea-f4677dcbeaea"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceAverageToMinimumRatio, new System.Guid("e50a7a73-df94-437d-b86e-e185508140b0"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumToAverageRatio, new System.Guid("c9bb7eb3-551e-4792-8931-1c397aff5d74"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMaximumToMinimumRatio, new System.Guid("fdee92a9-5893-4009-8ec6-717af96fdf7f"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimumToAverageRatio, new System.Guid("b459b0d6-cb6a-4b10-ab2f-4e850c03aab5"));
            MapGuid(SharedParameter.CalcPointsDaylightingCylindricalIlluminanceToIlluminanceMinimumToMaximumRatio, new System.Guid("19d10866-a87c-40fb-892d-2359cf2f8948"));
            // From here the CalcPoints entries carry no Default, Emergency, Daylighting or
            // Horticulture prefix. There are shared keys for results mode, metric, updated,
            // CoefficientOfVariation, MaximumUniformityGradient and PointsInRange, then unprefixed
            // statistic families. Each of these keys is distinct from its prefixed namesakes.
            MapGuid(SharedParameter.CalcPointsResultsCalculationMode, new System.Guid("A1A48DF2-C1F2-4D08-A30A-001BA2B52BAC"));
            MapGuid(SharedParameter.CalcPointsResultsMetric, new System.Guid("94A35A9B-777E-4C43-A98D-FF0310F521F5"));
            MapGuid(SharedParameter.CalcPointsUpdated, new System.Guid("26ADC745-0429-4BFD-9F05-609441A867D3"));
            MapGuid(SharedParameter.CalcPointsCoefficientOfVariation, new System.Guid("F774E42B-A3EB-4641-A203-76CC5A7AD6AD"));
            MapGuid(SharedParameter.CalcPointsMaximumUniformityGradient, new System.Guid("51AC6837-D928-4023-A304-6B4978251377"));
            MapGuid(SharedParameter.CalcPointsPointsInRange, new System.Guid("BEBDEAF6-6BA8-47C8-8E08-0C1A73120638"));
            MapGuid(SharedParameter.CalcPointsIlluminanceAverage, new System.Guid("6BC35DC3-84E8-4978-9DC5-8D03C5B2E720"));
            MapGuid(SharedParameter.CalcPointsIlluminanceMinimum, new System.Guid("1A7DEC57-3E7C-4DBE-B8F7-72F859C86959"));
            MapGuid(SharedParameter.CalcPointsIlluminanceMaximum, new System.Guid("083841F6-304A-4693-8D31-73E222A3B0A4"));
            MapGuid(SharedParameter.CalcPointsIlluminanceRangeMinimum, new System.Guid("0DAA1F28-85C0-4E68-86A1-057AD47D860F"));
            MapGuid(SharedParameter.CalcPointsIlluminanceRangeMaximum, new System.Guid("1832C396-0637-440E-909A-C4FE2BE9125D"));
            // The unprefixed statistic families each have only Average, Minimum, Maximum,
            // RangeMinimum and RangeMaximum. They have no PointsInRange, gradient or variation key
            // of their own, because those appear once, unprefixed, just above.
            MapGuid(SharedParameter.CalcPointsDirectIlluminanceAverage, new System.Guid("5b509e8e-4dfe-4d2b-bf81-27f03ebfe187"));
            MapGuid(SharedParameter.CalcPointsDirectIlluminanceMinimum, new System.Guid("1fdbced0-a0c8-45fa-b296-c022d856e925"));
            MapGuid(SharedParameter.CalcPointsDirectIlluminanceMaximum, new System.Guid("fa3fa974-3e72-43f9-8849-452c3d586c98"));
            MapGuid(SharedParameter.CalcPointsDirectIlluminanceRangeMinimum, new System.Guid("49b90ab9-5159-4f03-a20e-054667f391be"));
            MapGuid(SharedParameter.CalcPointsDirectIlluminanceRangeMaximum, new System.Guid("59197c9b-2a43-4cc6-838b-b676b7778716"));
            MapGuid(SharedParameter.CalcPointsLuminanceDiffuseAverage, new System.Guid("DBC8CE12-CC16-4587-8B8A-6A538E00B5CB"));
            MapGuid(SharedParameter.CalcPointsLuminanceDiffuseMinimum, new System.Guid("4A330A88-5933-4A35-BC34-BDD68A00F7B3"));
            MapGuid(SharedParameter.CalcPointsLuminanceDiffuseMaximum, new System.Guid("B620593A-1B1D-490B-B6ED-A6DA0653B9E5"));
            MapGuid(SharedParameter.CalcPointsLuminanceDiffuseRangeMinimum, new System.Guid("803A3CD1-46AB-402A-9E5A-26349688977B"));
            MapGuid(SharedParameter.CalcPointsLuminanceDiffuseRangeMaximum, new System.Guid("9CC54F31-2B56-4757-8EB6-FF7F23FD1401"));
            MapGuid(SharedParameter.CalcPointsExitanceAverage, new System.Guid("FCA53B92-A8FC-4375-B0F7-1E0A275CA9AB"));
            MapGuid(SharedParameter.CalcPointsExitanceMinimum, new System.Guid("BFC4E6D5-79DC-40C3-B3B8-5F11E92B9C51"));
            MapGuid(SharedParameter.CalcPointsExitanceMaximum, new System.Guid("67B87209-CB9A-4A0B-A89E-8B0C18D03D5A"));
            MapGuid(SharedParameter.CalcPointsExitanceRangeMinimum, new System.Guid("A5AF51C7-993A-475A-BD79-1F510B402DBB"));
            MapGuid(SharedParameter.CalcPointsExitanceRangeMaximum, new System.Guid("5FD0C87A-B36A-409A-A264-1018928A945B"));
            // The unprefixed DaylightFactor family sits between Exitance and UnifiedGlareRating
            // here. It is separate from the DaylightingDaylightFactor keys, so code asking for one
            // family gets only that family's GUIDs.
            MapGuid(SharedParameter.CalcPointsDaylightFactorAverage, new System.Guid("A14BE617-6CDC-4709-B767-4EB7135529D6"));
            MapGuid(SharedParameter.CalcPointsDaylightFactorMinimum, new System.Guid("FE3102A6-016B-4F05-981E-F495090BFA5D"));
            MapGuid(SharedParameter.CalcPointsDaylightFactorMaximum, new System.Guid("B72FC3D3-BD56-4136-BBB8-642935E3B257"));
            MapGuid(SharedParameter.CalcPointsDaylightFactorRangeMinimum, new System.Guid("07F09ABB-7E90-4CD2-9A01-A5D59C87DE1B"));
            MapGuid(SharedParameter.CalcPointsDaylightFactorRangeMaximum, new System.Guid("A9DD0026-74C9-4289-9D29-D6C6C5931E78"));
            MapGuid(SharedParameter.CalcPointsUnifiedGlareRatingAverage, new System.Guid("2AB8829F-E22C-41F8-BFE4-38F32DF7D351"));
            MapGuid(SharedParameter.CalcPointsUnifiedGlareRatingMinimum, new System.Guid("156B574C-CC01-4C51-B706-04B29A975272"));
            MapGuid(SharedParameter.CalcPointsUnifiedGlareRatingMaximum, new System.Guid("292783D0-FA99-4193-A150-8FB1C2AE322F"));
            MapGuid(SharedParameter.CalcPointsUnifiedGlareRatingRangeMinimum, new System.Guid("DF81C40E-3AE3-467D-B104-69DC3C0E5EB2"));
            MapGuid(SharedParameter.CalcPointsUnifiedGlareRatingRangeMaximum, new System.Guid("81FBC69B-0764-4F56-9627-2C17FA2489FD"));
            // The unprefixed PhotosyntheticPhotonFluxDensity keys differ from the
            // HorticulturePhotosyntheticPhotonFluxDensity ones above. Both sets are mapped, so
            // Guid accepts either.
            MapGuid(SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityAverage, new System.Guid("9516AD69-175F-4C86-A3CB-A1334FE6CDBD"));
            MapGuid(SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityMinimum, new System.Guid("0396FDDD-5A4E-47B9-87FB-C643B1B8C8F3"));
            MapGuid(SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityMaximum, new System.Guid("2B101993-2263-4D3A-A856-655F5996C92B"));
            MapGuid(SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityRangeMinimum, new System.Guid("4671290E-8F21-4C26-902E-A1D515D5EA3A"));
            MapGuid(SharedParameter.CalcPointsPhotosyntheticPhotonFluxDensityRangeMaximum, new System.Guid("FE21742B-661F-4DB2-BE8A-1E255CFE601D"));
            MapGuid(SharedParameter.CalcPointsCylindricalIlluminanceAverage, new System.Guid("70d03510-1886-4325-8f03-ca68e062965c"));
            MapGuid(SharedParameter.CalcPointsCylindricalIlluminanceMinimum, new System.Guid("150ec316-68cd-447c-ada6-c48effa5202f"));
            MapGuid(SharedParameter.CalcPointsCylindricalIlluminanceMaximum, new System.Guid("18999131-c7e2-4591-b47e-ecef1505f5e2"));
            MapGuid(SharedParameter.CalcPointsCylindricalIlluminanceRangeMinimum, new System.Guid("11b02acd-a7bb-428f-a1a9-8bbf5d297cd1"));
            MapGuid(SharedParameter.CalcPointsCylindricalIlluminanceRangeMaximum, new System.Guid("2b05d92d-0386-4143-8c41-8e49f78bcb19"));
            MapGuid(SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceAverage, new System.Guid("6f2749a1-01fa-455f-bf16-af58b6110f34"));
            MapGuid(SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceMinimum, new System.Guid("f0f21828-99da-485b-ad05-13824f51fbd5"));
            MapGuid(SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceMaximum, new System.Guid("14a390f0-f284-449a-abee-1429e6f03ec1"));
            MapGuid(SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceRangeMinimum, new System.Guid("6660ebdb-5588-467a-84b2-82933ec994b3"));
            MapGuid(SharedParameter.CalcPointsCylindricalIlluminanceToIlluminanceRangeMaximum, new System.Guid("b1868104-5561-4d83-bc45-e1621d904c33"));
            // UpperOffset, LowerOffset and RegionName have no group prefix. They are mapped in
            // this method, not in the Ies one, which only matters if a key is later moved: it must
            // be removed here so that Add does not see it twice.
            MapGuid(SharedParameter.UpperOffset, new System.Guid("085FC388-5CD1-4251-A4E6-00F63380B855"));
            MapGuid(SharedParameter.LowerOffset, new System.Guid("6FE6D8CF-2819-4D81-9885-E68D42D9C697"));
            MapGuid(SharedParameter.RegionName, new System.Guid("6D4EDE5C-1DF6-4D4B-878D-0ECA15CA731E"));

            // The entries prefixed Obsolete are mapped like all the rest. Guid returns their
            // GUIDs, and Contains reports true for them, so a GUID in this run counts as known
            // exactly as a current one does.
            MapGuid(SharedParameter.ObsoleteElumToolsProjectVersion, new System.Guid("FAA3302F-C772-425D-AF40-D530611DE84C"));
            MapGuid(SharedParameter.ObsoleteCalcPointsEnabled, new System.Guid("8CCFE857-2C40-4E36-9429-27DF7C6DB0B2"));
            MapGuid(SharedParameter.ObsoleteCalcPointsStatus, new System.Guid("97F857A3-EBDF-4478-95D3-4D04C34E87A4"));
            MapGuid(SharedParameter.ObsoleteCalcPointsUpdated, new System.Guid("DD4CE4DB-30CC-4823-91E2-DCDC6030E1F6"));
            MapGuid(SharedParameter.ObsoleteCalcPointsName, new System.Guid("51682703-FC9E-4CD1-8A5F-C8F0D10508E6"));
            MapGuid(SharedParameter.ObsoleteCalcPointsMetric, new System.Guid("1D6496B2-8E5C-4F9E-8E75-5D885CC9B5D3"));
            MapGuid(SharedParameter.ObsoleteCalcPointsSpacingU, new System.Guid("F91B16F5-7D3D-4362-811B-469167FBD269"));
            MapGuid(SharedParameter.ObsoleteCalcPointsSpacingV, new System.Guid("38D4665A-53BB-42AA-9B2E-D378A5D4BD53"));
            MapGuid(SharedParameter.ObsoleteCalcPointsOffsetU, new System.Guid("4547BEAC-C066-4078-A9FF-B474BFA0520C"));
            MapGuid(SharedParameter.ObsoleteCalcPointsOffsetV, new System.Guid("84FBBE1A-0750-4FA6-AF43-3614E1D02636"));
            MapGuid(SharedParameter.ObsoleteCalcPointsGridOffset, new System.Guid("7CA9C27D-95AA-4EE1-95B6-3EF10A3CA2DA"));
            // Some Obsolete names, such as ObsoleteCalcPointsWorkplaneHeight, have no entry with
            // the same suffix in the current CalcPoints run. Removing an Obsolete line therefore
            // removes that GUID from Contains entirely, not just an alias for it.
            MapGuid(SharedParameter.ObsoleteCalcPointsWorkplaneHeight, new System.Guid("578C4F6B-38D7-4A97-B1EC-7C2B89E56EF1"));
            MapGuid(SharedParameter.ObsoleteCalcPointsRotation, new System.Guid("E1F345E8-6D5D-4EF4-8617-A7394EDC079B"));
            MapGuid(SharedParameter.ObsoleteCalcPointsCenter, new System.Guid("0A1241AB-A0A4-4C3C-8C81-9ED79873EB74"));
            MapGuid(SharedParameter.ObsoleteCalcPointsIncludePointsInHoles, new System.Guid("9EDFBB36-8FD5-4780-9E32-4146D9E967FE"));
            MapGuid(SharedParameter.ObsoleteCalcPointsMeterAiming, new System.Guid("D528498E-EFA9-47D9-94E1-443180936218"));
            MapGuid(SharedParameter.ObsoleteCalcPointsMeterOrient, new System.Guid("5406BBB9-6E8D-4A77-8380-68F992FC4755"));
            MapGuid(SharedParameter.ObsoleteCalcPointsMeterTilt, new System.Guid("DC382D85-910F-4946-9331-D21CE008EF12"));
            MapGuid(SharedParameter.ObsoleteCalcPointsCount, new System.Guid("B627D4CF-6193-4E57-B311-B40EE57D465D"));
            MapGuid(SharedParameter.ObsoleteCalcPointsIlluminanceAverage, new System.Guid("7A802626-E0D0-4D4D-BEBE-BF0C4A42A177"));
            MapGuid(SharedParameter.ObsoleteCalcPointsIlluminanceMinimum, new System.Guid("10478EEC-5141-4F06-B398-960D065A3C2D"));
            MapGuid(SharedParameter.ObsoleteCalcPointsIlluminanceMaximum, new System.Guid("E3A339E8-3AB1-4F24-BEFF-674F684C9D2B"));
            MapGuid(SharedParameter.ObsoleteCalcPointsIlluminanceRangeMinimum, new System.Guid("75D9870E-B66E-472A-88D1-C862F8A7E0A6"));
            MapGuid(SharedParameter.ObsoleteCalcPointsIlluminanceRangeMaximum, new System.Guid("74B55D08-44EE-42D9-BC7D-B5675DE05E88"));
            MapGuid(SharedParameter.ObsoleteCalcPointsPointsInRange, new System.Guid("BAA05F40-53C0-47E3-A4F0-728692015A47"));
            MapGuid(SharedParameter.ObsoleteCalcPointsDaylightingSite, new System.Guid("36615A22-1BFE-4BE0-9648-25255E75B14D"));
            // This is the last line of the first block. When this method returns, the dictionary
            // holds every key listed above and none from Initialize_Ies_Parameters until that
            // method runs.
            MapGuid(SharedParameter.ObsoleteCalcPointsDaylightingCondition, new System.Guid("CE836B91-DF2E-44B2-850B-5C771566E26D"));
        }

        /// <summary>
        /// This adds to the dictionary created by Initialize_Valrefen_Parameters and never creates
        /// it. Calling it first would fail on a null dictionary.
        /// </summary>
        private static void Initialize_Ies_Parameters()
        {
            // This block adds keys without any group prefix. Its strings are all lower case,
            // which, as with the mixed case above, has no effect on parsing or equality.
            MapGuid(SharedParameter.LastUpdated, new System.Guid("8350e45f-5dbb-4391-a637-620154f021c7"));
            MapGuid(SharedParameter.Manufacturer, new System.Guid("9597d401-cfd4-4394-af6f-d84565b83b38"));
            MapGuid(SharedParameter.ManufacturerURL, new System.Guid("bddc75f4-8e27-4afc-add0-de7358bbf6d3"));
            MapGuid(SharedParameter.ProductName, new System.Guid("15f5ff4d-f917-45e4-ae77-5521e67f0a27"));
            MapGuid(SharedParameter.ColorRenderingIndex, new System.Guid("acfa19a5-870c-4f39-8131-df68636c1cdc"));
            MapGuid(SharedParameter.LightSource, new System.Guid("3cd5049e-0b1e-4cd7-963c-6a59f1b87ee4"));
            MapGuid(SharedParameter.RatedInputPower, new System.Guid("c9846d7e-34ca-4f59-94ab-3452803f997e"));
            MapGuid(SharedParameter.LuminaireHousingShape3D, new System.Guid("5f141709-2625-47af-8618-00e1c5e9eac1"));
            MapGuid(SharedParameter.HousingColor, new System.Guid("2f317fc3-3f64-4214-83fd-390823fc9d91"));
            MapGuid(SharedParameter.HousingMaterial, new System.Guid("9704f476-596b-43e9-919a-42f7881c8921"));
            MapGuid(SharedParameter.Dimmable, new System.Guid("4d4881f3-5a77-41eb-a140-e03a297c2351"));
            // The dimension keys (Depth, Diameter, Height, Length, Radius, Width) and their
            // LuminousArea variants are separate from the Luminaire LuminousBox keys in the first
            // block. Each set resolves to its own GUIDs.
            MapGuid(SharedParameter.Depth, new System.Guid("038052b7-7d2c-45e2-981f-7dc0b042c255"));
            MapGuid(SharedParameter.Diameter, new System.Guid("c59a50f1-6e72-4981-ad58-2a65b8fbc846"));
            MapGuid(SharedParameter.DiameterofLuminousArea, new System.Guid("59b50a71-0256-43f0-8982-c320c4ce2cda"));
            MapGuid(SharedParameter.Height, new System.Guid("8822b540-105f-47d1-847d-e3df372faa1e"));
            MapGuid(SharedParameter.HeightofLuminousArea, new System.Guid("606a8c3b-8096-4d55-81e1-3ac6201886bf"));
            MapGuid(SharedParameter.Length, new System.Guid("51782a3a-e0cb-45b4-86b1-2788dd5d6148"));
            MapGuid(SharedParameter.LengthofLuminousArea, new System.Guid("1807c60b-35e5-4e55-897e-49570dee6b53"));
            MapGuid(SharedParameter.Radius, new System.Guid("d5e464aa-5c32-4e45-91b5-8db19b6f6ebe"));
            MapGuid(SharedParameter.Width, new System.Guid("b3d433e9-f085-469f-810a-ead142e20f7e"));
            MapGuid(SharedParameter.WidthofLuminousArea, new System.Guid("fecae275-f3d6-4f86-86df-7f957102c786"));
            // EmergencyLightingCapable and EmergencyLightingType are keys in their own right,
            // separate from the Luminaire Emergency keys in the first block. A name that resembles
            // another here never shares its entry.
            MapGuid(SharedParameter.EmergencyLightingCapable, new System.Guid("04ac16ce-15d8-4607-a43a-1fece8f1cc51"));
            MapGuid(SharedParameter.EmergencyLightingType, new System.Guid("3602aa1f-59fe-4c06-94f3-fdf66550fa62"));
            MapGuid(SharedParameter.MountingType, new System.Guid("61767f07-f194-447c-b6fb-66f9285a7d39"));
            // The AccessClearance keys come in five directions: Bottom, Front, Left, Right and
            // Top. Each direction needs its own line, and the dictionary has no notion of a group
            // of related keys.
            MapGuid(SharedParameter.AccessClearanceBottom, new System.Guid("0acd978b-9495-4fe4-a8c7-66bacc6243a2"));
            MapGuid(SharedParameter.AccessClearanceFront, new System.Guid("c8d6bd8e-515e-4d40-aac4-d3320184754c"));
            MapGuid(SharedParameter.AccessClearanceLeft, new System.Guid("1799aaac-7681-4e1b-b610-0587482f41be"));
            MapGuid(SharedParameter.AccessClearanceRight, new System.Guid("e3926a6c-0da9-48ed-ad5d-d4a4376472e8"));
            MapGuid(SharedParameter.AccessClearanceTop, new System.Guid("cc2e56cc-6338-45c3-a779-55609a49d293"));
            MapGuid(SharedParameter.CircuitNumber, new System.Guid("5be0ecbb-d514-4549-80be-b4333a4aa35e"));
            MapGuid(SharedParameter.Description, new System.Guid("157f9768-92d6-4c2a-b6c6-4021de41bca4"));
            MapGuid(SharedParameter.ProductFamily, new System.Guid("5102b873-5fab-45b7-a2d0-f83ddee8d345"));
            MapGuid(SharedParameter.LightSourceIncluded, new System.Guid("40cc9cbd-1ba1-41e6-8707-a9b416fd50b1"));
            MapGuid(SharedParameter.ThroughWiring, new System.Guid("39158cf9-e509-47fe-a95a-5537c4712b85"));
            MapGuid(SharedParameter.WithConnectingCable, new System.Guid("5ac947d0-4e86-40d8-b271-34c36524a4b0"));
            MapGuid(SharedParameter.WithDimmer, new System.Guid("5faaf7d9-72b9-43da-b254-6fb6cafd6de7"));
            MapGuid(SharedParameter.WithPowerPlug, new System.Guid("1aa11302-ada2-47df-bd16-ea98daa8bd0a"));
            MapGuid(SharedParameter.WithSensor, new System.Guid("ccfc3669-0bf6-498c-b578-8fe0cbab571f"));
            MapGuid(SharedParameter.WithSwitch, new System.Guid("3454a7f1-05ce-45fd-ad23-b64dad85f7d2"));
            // The Cuttingout keys cover Diameter, Length and Width. RequiredRecessDepth follows as
            // a separate key. As everywhere here, a missing line makes Guid throw
            // KeyNotFoundException only for that one key.
            MapGuid(SharedParameter.CuttingoutDiameter, new System.Guid("48ea3b3c-7921-4716-a6ab-cbb9c4d5e5e1"));
            MapGuid(SharedParameter.CuttingoutLength, new System.Guid("b4d75e0a-7fd0-4db4-9abd-42a1e9a3bcfc"));
            MapGuid(SharedParameter.CuttingoutWidth, new System.Guid("120b879b-b996-457d-ba4e-5684db29e113"));
            MapGuid(SharedParameter.RequiredRecessDepth, new System.Guid("e9ed463c-ac3f-46fc-9dd8-f661446876d4"));
            // The Battery keys and the other emergency-unit keys that follow are added to the same
            // dictionary as everything else. Because uniqueness is checked per key, a name here
            // that repeated a key from the first block would throw ArgumentException on first use.
            MapGuid(SharedParameter.BatteryCapacity, new System.Guid("2b6a2c17-1cf5-44a2-a605-a3acf40c9b3b"));
            MapGuid(SharedParameter.BatteryType, new System.Guid("2229ac1a-3802-40a7-89cd-80aeb0177b05"));
            MapGuid(SharedParameter.BatteryVoltage, new System.Guid("3258ce83-85d5-40e9-998e-b73fee7e5d87"));
            MapGuid(SharedParameter.EmergencyLightingLightSourceType, new System.Guid("7851c151-d0d1-4a4e-a43d-9ff1d137880e"));
            MapGuid(SharedParameter.EmergencyUnitIntegrated, new System.Guid("92cadd1f-e81c-4305-80c4-d67c6e78a888"));
            MapGuid(SharedParameter.BatteryExchangePossible, new System.Guid("1e564ae4-c7bf-4ac8-ba32-e0e96ffb7fad"));
            MapGuid(SharedParameter.BurnInTime, new System.Guid("60372e24-0c95-4006-89e1-1bf9fdc81ae3"));
            MapGuid(SharedParameter.LampSurvivalFactor, new System.Guid("5b6dc4cd-d79c-42ef-a42e-3af6ecdcc07b"));
            MapGuid(SharedParameter.AcousticAbsorptionAverage, new System.Guid("8719b75f-0994-47e7-94c8-66cf2a88fc4d"));
            MapGuid(SharedParameter.AcousticAbsorptionTable, new System.Guid("8519b971-a622-42d5-9159-20074873c197"));
            MapGuid(SharedParameter.NumberofLightoutputs, new System.Guid("645a1d97-cd6f-4820-b1b4-ebe20ffe0e9c"));
            MapGuid(SharedParameter.HalogenFree, new System.Guid("0133418e-8d3e-48bf-9f9a-8bb902b5cdfa"));
            MapGuid(SharedParameter.MinimumClearance, new System.Guid("a39ef487-abc2-491a-8c56-813f40f71c54"));
            MapGuid(SharedParameter.OperationTemperature, new System.Guid("6984ae00-a9dd-46d6-ba61-12081d4d95ec"));
            MapGuid(SharedParameter.RatedAmbientTemerature, new System.Guid("02b312a4-d1eb-4fd5-95eb-e19d75d74848"));
            MapGuid(SharedParameter.Flexible, new System.Guid("ae098f50-d654-458a-9e86-dd4d1eb044e1"));
            MapGuid(SharedParameter.SealingMaterial, new System.Guid("95009d7f-9a55-4816-9ec5-78775c93125e"));
            // The Shipping keys (Height, Length, Weight, Width) are separate from Height, Length
            // and Weight above. They are distinct SharedParameter values, so each one needs its
            // own line.
            MapGuid(SharedParameter.ShippingHeight, new System.Guid("90e0715a-e991-481c-9608-3e3ad681bbfa"));
            MapGuid(SharedParameter.ShippingLength, new System.Guid("ae55a1ec-256b-4b00-8ce0-f9441ce1e57d"));
            MapGuid(SharedParameter.ShippingWeight, new System.Guid("5dee06c8-4615-4bd3-9220-3e6e2c1297d0"));
            MapGuid(SharedParameter.ShippingWidth, new System.Guid("c6f94aab-ea74-4d3f-8dc0-f4bf29d32a06"));
            MapGuid(SharedParameter.Siliconefree, new System.Guid("3c9a6c4b-38b9-434d-b11b-e9cab2741c17"));
            MapGuid(SharedParameter.TemperatureonLightAperture, new System.Guid("838b9f89-c9d5-44b3-883c-52bc516b7afb"));
            MapGuid(SharedParameter.Weight, new System.Guid("5de1affc-b992-4202-ab5f-bf414e76a681"));
            MapGuid(SharedParameter.DriveOverRated, new System.Guid("b7ca70f4-fe30-4cf3-8b27-d2019dc6ed45"));
            MapGuid(SharedParameter.WalkOverRated, new System.Guid("dd4ada0b-37d6-4961-aa1f-b808d8e7b7ed"));
            MapGuid(SharedParameter.VehicleRollover, new System.Guid("3f642724-34e1-4369-8523-21706fa11526"));
            MapGuid(SharedParameter.AmbientTemperature, new System.Guid("850f1611-4fd6-484d-86f2-4687114abe49"));
            MapGuid(SharedParameter.AmountofAddresses, new System.Guid("6ba03f1f-d847-468e-b4f3-c4c0289d868c"));
            MapGuid(SharedParameter.BUGRating, new System.Guid("1a808da0-3e8d-4e01-82e5-b299efd4e129"));
            MapGuid(SharedParameter.ColorControllable, new System.Guid("4aab58cd-b2fa-4b44-b302-c9688130b78f"));
            MapGuid(SharedParameter.Colourtemperaturecontrollable, new System.Guid("be40e1a6-8c91-4342-a071-64b7662a571c"));
            MapGuid(SharedParameter.ControlFeature, new System.Guid("955fab94-c73e-4f1e-95f0-e29ff8959660"));
            MapGuid(SharedParameter.Controlgear, new System.Guid("168db923-41ba-45bf-8bba-f4be48513f4f"));
            MapGuid(SharedParameter.Controlgearincluded, new System.Guid("e18257d2-851e-4b7b-bc8d-41568b0612c0"));
            MapGuid(SharedParameter.Controlgearrequired, new System.Guid("d5eff05c-2a91-4563-a781-56affb407ba5"));
            MapGuid(SharedParameter.Controlinterface, new System.Guid("659abcf0-149d-46a1-82ce-bc28c07bbfb0"));
            MapGuid(SharedParameter.Coveringofinsulationnotallowed, new System.Guid("bb76a84f-aa9d-4210-94b0-e64a59a20a8e"));
            // The Detection keys come in several close variants: area, adjustable area, radial and
            // tangential movement, method and adjustable range. Each variant is a separate key,
            // and lookups never fall back from one to another.
            MapGuid(SharedParameter.Cutoffangle, new System.Guid("bc9f8c99-0464-4cde-9dd4-adf886d6ce06"));
            MapGuid(SharedParameter.Detectionarea, new System.Guid("faa77e0b-ce07-416b-970e-f51f128b1b30"));
            MapGuid(SharedParameter.Detectionareaadjustable, new System.Guid("2e06e479-3d4c-4cdd-a310-246664cb2750"));
            MapGuid(SharedParameter.DetectionAreaRadialMovement, new System.Guid("c04bb4e6-2ad5-4eaf-aad6-370548d08d4d"));
            MapGuid(SharedParameter.DetectionAreaTangentialMovement, new System.Guid("6f941950-0e06-45de-b3a0-fa624cd2f128"));
            MapGuid(SharedParameter.Detectionmethod, new System.Guid("73b02cc6-c8d8-471c-85dd-d077663e4f95"));
            MapGuid(SharedParameter.DetectionRangeadjustable, new System.Guid("3c5c337f-0fbc-4e09-80e8-b10840c712b6"));
            MapGuid(SharedParameter.DetectorCharacteristics, new System.Guid("b0e93192-8f01-47de-bf35-7f9991c6fc02"));
            MapGuid(SharedParameter.DimmingMethodProtocol, new System.Guid("b530286d-a1c4-4c8e-81e3-87b8075d96ad"));
            MapGuid(SharedParameter.DimmingRange, new System.Guid("62f1c928-b7e3-496f-9e2d-26a6de767852"));
            MapGuid(SharedParameter.Flicker, new System.Guid("97e6615f-6252-4ed9-8073-4e10ff5b27b9"));
            MapGuid(SharedParameter.InitialColorToleranceinstepMcAdamellipsesSCDM, new System.Guid("9eb65ed2-2fc4-4512-9788-46a0bf05be3f"));
            MapGuid(SharedParameter.InrushCurrent, new System.Guid("b4430633-79ca-4ac5-9b74-94698860b8b6"));
            MapGuid(SharedParameter.LEDModuleReplaceable, new System.Guid("1ba13498-6fa6-44f8-989e-dff350b825ce"));
            MapGuid(SharedParameter.Measurementmethod, new System.Guid("5d673f57-5625-4eec-86d1-232bf852e908"));
            MapGuid(SharedParameter.Melanopicfactor, new System.Guid("0416214c-cbb5-4dce-85bc-c1d51a24b466"));
            MapGuid(SharedParameter.Nominalcurrent, new System.Guid("d5d08871-9f84-4310-b7a5-26877939c0e7"));
            MapGuid(SharedParameter.Nominalfrequency, new System.Guid("6acbe6cd-75fd-4855-95ae-ace53ab87086"));
            MapGuid(SharedParameter.Photobiologyclass13, new System.Guid("e3d726e7-75e8-4753-8962-cf82a6b1a7d9"));
            MapGuid(SharedParameter.Powerconsumptionofthecontrols, new System.Guid("78358258-c1b2-4f15-a488-594d4aa4f1b2"));
            MapGuid(SharedParameter.PowerFactor, new System.Guid("bde8cff9-2162-4d2d-b52a-a0ff1741d33d"));
            MapGuid(SharedParameter.PresenceDetectionArea, new System.Guid("0e148639-ed67-4f43-9d8a-50abe7e68627"));
            MapGuid(SharedParameter.Productdatasheet, new System.Guid("8413f781-2bd2-4e00-90c4-2cf69eb249a4"));
            MapGuid(SharedParameter.Radiationpower, new System.Guid("65afcc0d-14a2-4347-8749-259228986918"));
            MapGuid(SharedParameter.Ratedchromaticitycoordinatevalues, new System.Guid("6892853b-e608-4230-a4cf-5ec2ebc73c1f"));
            MapGuid(SharedParameter.RelativeHumidityRange, new System.Guid("b0888250-71e8-4aac-b6a3-7c36e8731261"));
            MapGuid(SharedParameter.SocketType, new System.Guid("06bdf7f6-3876-4243-9604-ea0abdf0be14"));
            MapGuid(SharedParameter.Thicknessofceilingmaximum, new System.Guid("8dd470fb-98b3-4821-bc40-0e36541808f2"));
            MapGuid(SharedParameter.Thicknessofceilingminimum, new System.Guid("78315588-1783-49e3-98d1-810ba7cb00b5"));
            MapGuid(SharedParameter.Typeofdetector, new System.Guid("6caf5abd-dd67-4ddb-9e37-09177f0e31b9"));
            MapGuid(SharedParameter.VoltagetypeACDCUC, new System.Guid("2664ae9d-9c4f-4e4c-ad37-1d0e78331ec0"));
            MapGuid(SharedParameter.WithStarter, new System.Guid("6aa8080e-4cfe-4504-ad41-070bde45621e"));
            MapGuid(SharedParameter.LEDDriveType, new System.Guid("60c36216-e435-4e09-9ddf-80c48933de8a"));
            // QuickShip and the entries after it are the last keys added. Appending new pairs at
            // the end of this method keeps them in the second block, which runs after the
            // dictionary exists.
            MapGuid(SharedParameter.QuickShip, new System.Guid("57468694-d8a7-4f40-8d81-3adea8969813"));
            MapGuid(SharedParameter.QuickShipTerms, new System.Guid("e9e962f5-6b30-4eb6-a9a7-6ab3d6b0e867"));
            MapGuid(SharedParameter.EPDAvailable, new System.Guid("9e32e66f-84c9-4f8a-b390-126f594cde40"));
            MapGuid(SharedParameter.EPDURL, new System.Guid("23460896-bdd0-43e7-85cf-85cb9927bcd6"));
            MapGuid(SharedParameter.LEDSecondaryVoltage, new System.Guid("f94f1a91-dc78-4cc7-a210-d0b242ee1fc4"));
            MapGuid(SharedParameter.EmergencyLuminousFlux, new System.Guid("9cfefef9-0589-486e-8f2a-29fa65cbf4f7"));
            MapGuid(SharedParameter.ProjectedLife, new System.Guid("3ba7512c-0fde-43eb-9a08-63710290c613"));
            // This is the last MapGuid call in either fill method. After it returns, the lazy fill
            // is complete and the field holds every pair both methods define.
            MapGuid(SharedParameter.VoltageNominal, new System.Guid("7bcae613-49d5-40a3-a27e-8df1945ce73e"));
        }

        /// <summary>
        /// This is the single place where pairs enter the dictionary, so both fill methods get the
        /// same checks. It depends on the field already holding a dictionary. Called while the
        /// field is null, it throws NullReferenceException, which is why
        /// Initialize_Valrefen_Parameters has to run first.
        /// </summary>
        private static void MapGuid(SharedParameter parameter, System.Guid guid)
        {
            // Dictionary.Add throws ArgumentException when the key is already present. That makes
            // a repeated parameter fail on the first Guid or Contains call, instead of one entry
            // silently overwriting the other. It does not check whether the GUID value is already
            // used by another key.
            _SharedParameterGuids.Add(parameter, guid);
        }

        /// <summary>
        /// Determines whether a specific globally unique identifier (GUID) exists within the collection of shared
        /// parameter GUIDs.
        /// </summary>
        /// <remarks>This method checks if the provided <paramref name="guid"/> exists in the collection of
        /// shared parameter GUIDs. It does not modify the collection.</remarks>
        /// <param name="guid">The GUID to locate in the collection of shared parameter GUIDs.</param>
        /// <returns><see langword="true"/> if the specified <paramref name="guid"/> is found in the collection; otherwise,
        /// <see langword="false"/>.</returns>
        public static bool Contains(System.Guid guid)
        {
            // This is the same lazy check as in Guid, so Contains can be called first and still
            // see the full map. Whichever public method runs first does the fill, and the other
            // one then finds the field non-null.
            if (_SharedParameterGuids is null)
            {
                // As in Guid, this call creates the dictionary, so it must come before the Ies
                // fill on the next line.
                Initialize_Valrefen_Parameters();
                // This adds the second block to the dictionary the previous line created. Without
                // it, Contains would return false for every GUID defined only in that block.
                Initialize_Ies_Parameters();
            }

            // ValueCollection has no public Contains of its own, so this call resolves to the
            // System.Linq Contains extension. That is the reason for the using directive at the
            // top. The extension hands off to the collection's own membership test, which scans
            // the values one by one, so the cost grows with the size of the map. Example: passing
            // the GUID mapped to RegionName returns true, and passing a GUID that is not in either
            // block returns false after checking every value.
            return _SharedParameterGuids.Values.Contains(guid);
        }
    }
}
