/*
 * Translates Revit spec type identifier strings into the data-type names written in a shared
 * parameter file. Convert drops a trailing dash suffix, looks the remainder up in a static
 * case-insensitive map and returns the mapped name, or the input unchanged when nothing matches.
 */
using System;
using System.Collections.Generic;

namespace Valrefen.Revit
{
    public class SpecTypeConverter
    {

        /// <summary>
        /// Maps spec type ids to the data type names used in the Autodesk Shared parameter file
        /// </summary>
        private static readonly Dictionary<string, string> SpecTypeMap = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "autodesk.spec:spec.bool", "YESNO" },
            { "autodesk.spec:spec.string", "TEXT" },
            { "autodesk.spec:spec.int64", "INTEGER" },
            { "autodesk.spec.aec:length", "LENGTH" },
            { "autodesk.spec.aec:angle", "ANGLE" },
            { "autodesk.spec.aec:number", "NUMBER" },
            { "autodesk.spec.aec.electrical:illuminance", "ELECTRICAL_ILLUMINANCE" },
            { "autodesk.spec.aec.electrical:temperature", "ELECTRICAL_TEMPERATURE" },
            { "autodesk.spec.aec.electrical:potential", "ELECTRICAL_POTENTIAL" },
            { "autodesk.spec.aec.electrical:luminance", "ELECTRICAL_LUMINANCE" },
            { "autodesk.spec.aec.electrical:luminousFlux", "ELECTRICAL_LUMINOUS_FLUX" },
            { "autodesk.spec.aec.electrical:wattage", "ELECTRICAL_WATTAGE" },
            { "autodesk.spec.aec.hvac:factor", "HVAC_FACTOR" },
            { "autodesk.spec.aec:time", "TIMEINTERVAL" },
            { "autodesk.spec.string:url", "URL" },
            { "autodesk.spec.aec:material", "MATERIAL" },
            { "autodesk.spec.aec.electrical:current", "ELECTRICAL_CURRENT" },
            { "autodesk.spec.aec.electrical:frequency", "ELECTRICAL_FREQUENCY" },
            { "autodesk.spec.aec.electrical:apparentPower", "ELECTRICAL_APPARENT_POWER" },
            { "autodesk.spec.aec.electrical:power", "ELECTRICAL_POWER" },
            { "autodesk.spec.aec.structural:weight", "WEIGHT" },
        };

        public static string Convert(string specType)
        {
            // Null and empty input come straight back, so null yields null rather than an
            // exception.
            if (string.IsNullOrEmpty(specType))
            {
                return specType;
            }

            // Remove the suffix after the last '-' if it exists
            var lastDashIndex = specType.LastIndexOf("-");
            // Only a dash after position 0 is cut: autodesk.spec.aec:angle-x becomes
            // autodesk.spec.aec:angle and maps to ANGLE; with no dash LastIndexOf gives -1 and the
            // whole string is looked up.
            string baseType = lastDashIndex > 0 ? specType.Substring(0, lastDashIndex) : specType;

            // Check if the base type is in the map
            if (SpecTypeMap.ContainsKey(baseType))
            {
                // The map ignores case, so Autodesk.Spec.Aec:Length also returns LENGTH; an
                // unmatched id comes back whole, suffix included, not as the trimmed base.
                return SpecTypeMap[baseType];
            }

            // Return original if no mapping found
            return specType;
        }
    }
}
