/*
 * Maps the Revit document's display units for length and illuminance onto the program's own Units
 * values, and throws UnsupportedUnitsException for any unit it does not map. The view overload
 * first reads the units of the analysis results shown in a view and falls back to the document
 * setting when the view has none. The exception builds its message from the rejected format
 * options each time Message is read.
 */
using System;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;
using Valrefen.Core;
using Units = Valrefen.Core.Units;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public sealed class ProjectUnits
    {
        private ProjectUnits() { }

        /// <summary>
        /// Several Revit units share one result: feet, feet with fractional inches and US survey
        /// feet all give Feet, and meters with or without centimeters give Meters. Any other length
        /// unit throws.
        /// </summary>
        public static Units Length(Document doc)
        {
            FormatOptions options = doc.GetUnits().GetFormatOptions(SpecTypeId.Length);
            ForgeTypeId unitsId = options.GetUnitTypeId();

            if (unitsId == UnitTypeId.Feet
                || unitsId == UnitTypeId.FeetFractionalInches
                || unitsId == UnitTypeId.UsSurveyFeet)
            {
                return Units.Feet;
            }

            if (unitsId == UnitTypeId.Inches
                || unitsId == UnitTypeId.FractionalInches)
            {
                return Units.Inches;
            }

            if (unitsId == UnitTypeId.Meters
                || unitsId == UnitTypeId.MetersCentimeters)
            {
                return Units.Meters;
            }

            if (unitsId == UnitTypeId.Centimeters)
            {
                return Units.Centimeters;
            }

            if (unitsId == UnitTypeId.Millimeters)
            {
                return Units.Millimeters;
            }

            throw new UnsupportedUnitsException(options);
        }

        /// <summary>
        /// Only footcandles and lux are accepted; any other illuminance unit throws.
        /// </summary>
        public static Units Illuminance(Document doc)
        {
            FormatOptions options = doc.GetUnits().GetFormatOptions(SpecTypeId.Illuminance);
            ForgeTypeId unitsId = options.GetUnitTypeId();

            if (unitsId == UnitTypeId.Footcandles)
            {
                return Units.Footcandles;
            }

            if (unitsId == UnitTypeId.Lux)
            {
                return Units.Lux;
            }

            throw new UnsupportedUnitsException(options);
        }

        /// <summary>
        /// Uses the units of the first registered analysis result in the view. It falls back to the
        /// document's illuminance setting when the view has no spatial field manager, no registered
        /// results or no schema.
        /// </summary>
        public static Units Illuminance(Document doc, View view)
        {
            Autodesk.Revit.DB.Analysis.SpatialFieldManager manager = Autodesk.Revit.DB.Analysis.SpatialFieldManager.GetSpatialFieldManager(view);

            if (manager != null)
            {
                System.Collections.Generic.IList<int> results = manager.GetRegisteredResults();

                if (results.Count > 0)
                {
                    Autodesk.Revit.DB.Analysis.AnalysisResultSchema schema = manager.GetResultSchema(results[0]);

                    if (schema != null)
                    {
                        // A CurrentUnits value of 0 gives Footcandles and every other value gives
                        // Lux, without checking which unit names the schema holds.
                        if (schema.CurrentUnits == 0)
                        {
                            return Units.Footcandles;
                        }
                        else
                        {
                            return Units.Lux;
                        }
                    }
                }
            }

            return Illuminance(doc);
        }
    }

    [SupportedOSPlatform("windows")]
    public class UnsupportedUnitsException : Exception
    {
        /// <summary>
        /// Kept so that Message can describe the rejected unit.
        /// </summary>
        private FormatOptions Options;

        public UnsupportedUnitsException(FormatOptions options)
        {
            this.Options = options;
        }

        /// <summary>
        /// Built on each read as three lines: the product name, the unit's type catalog string, and
        /// the unit type id text.
        /// </summary>
        public override string Message
        {
            get
            {
                System.Text.StringBuilder builder = new System.Text.StringBuilder();

                builder.AppendLine("The following units are not supported in " + ApplicationData.ProductNameId);
                builder.AppendLine("Measurement:  " + UnitUtils.GetTypeCatalogStringForUnit(Options.GetUnitTypeId()));
                builder.AppendLine("Units:  " + Options.GetUnitTypeId().ToString());

                return builder.ToString();
            }
        }
    }
}
