using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Analysis;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{

    /// <summary>
    /// Manages spatial field data for Revit analysis and provides methods for point and value storage,
    /// color mapping, and family creation.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class ElumToolSpatialFieldManager
    {
        private ElumToolsAnalysisStyleInfo analysisStyle;
        /// <summary>
        /// Keyed by XYZ, so a repeated point keeps only the last value given for it.
        /// </summary>
        private Dictionary<XYZ, double> _pointValueDictionary = new Dictionary<XYZ, double>();
        /// <summary>
        /// Holds sketch plane, marker and label ids; cleared only after at least one delete succeeds.
        /// </summary>
        private List<ElementId> _createdElementIds = new List<ElementId>();

        private ValueColorManager valueColorManager;
        public ElumToolSpatialFieldManager(ElumToolsAnalysisStyleInfo analysisStyle)
        {
            this.analysisStyle = analysisStyle;
        }

        /// <summary>
        /// Sets the points and their corresponding result values for analysis.
        /// </summary>
        /// <param name="points">The list of points to analyze.</param>
        /// <param name="values">The list of result values corresponding to each point.</param>
        /// <exception cref="ArgumentNullException">Thrown if points or values are null.</exception>
        public void SetPointsAndValues(IList<XYZ> points, IList<double> values)
        {
            if (points == null || values == null)
            {
                // The message string lands in the parameter-name slot of ArgumentNullException.
                throw new ArgumentNullException("Points and values cannot be null.");
            }

            // Indexes values by the point index, so values must have at least as many entries as
            // points, or an index exception is thrown.
            for (int i = 0; i <= points.Count - 1; i++)
            {
                SetPointAndValue(points[i], values[i]);
            }

            // Min and Max throw on an empty sequence, so an empty points list fails here.
            double minValue = _pointValueDictionary.Values.Min();

            double maxValue = _pointValueDictionary.Values.Max();

            List<ResultColor> colorList = new List<ResultColor>();

            // With no usable style colors the list stays empty and ValueColorManager substitutes
            // its default palette.
            if (analysisStyle != null
                  && analysisStyle.Colors != null
                  && analysisStyle.Colors.Count >= 1)
            {
                colorList = new List<ResultColor>();

                foreach (Autodesk.Revit.DB.Color color in analysisStyle.Colors)
                {
                    colorList.Add(new ResultColor(color.Red, color.Green, color.Blue));
                }

                // A single color cannot be interpolated, so it is doubled to give a two-stop scale
                // that paints every value the same.
                if (colorList.Count == 1)
                {
                    colorList.Add(colorList.First());
                }
            }

            // The scale spans the observed minimum and maximum, so the colors are relative to this
            // data set, not to absolute limits.
            valueColorManager = new ValueColorManager(minValue, maxValue, colorList);
        }

        /// <summary>
        /// Sets or updates the value for a specific point.
        /// </summary>
        /// <param name="point">The point to set the value for.</param>
        /// <param name="value">The analysis value to associate with the point.</param>
        private void SetPointAndValue(XYZ point, double value)
        {
            if (_pointValueDictionary.ContainsKey(point))
            {
                // If value already exists, update
                _pointValueDictionary[point] = value;
            }
            else
            {
                _pointValueDictionary.Add(point, value);
            }
        }

        /// <summary>
        /// Removes all created elements from the document to clean up the analysis visualization.
        /// </summary>
        /// <param name="document">The Revit document from which to remove created elements.</param>
        /// <returns>The number of elements successfully removed.</returns>
        public int RemoveElements(Document document)
        {
            // Returns zero without touching the document when nothing has been created.
            if (_createdElementIds.Count == 0)
            {
                return 0;
            }

            int removedCount = 0;
            foreach (ElementId elementId in _createdElementIds)
            {
                // A failed delete is swallowed so one bad id does not stop the rest from being
                // removed.
                try
                {
                    // Elements already deleted elsewhere return null and are skipped without
                    // counting.
                    if (document.GetElement(elementId) != null)
                    {
                        document.Delete(elementId);
                        removedCount++;
                    }
                }
                catch (Exception)
                {
                    // Continue with the rest of the elements
                }
            }

            // If every delete fails or every element is already gone, the ids are kept for a later
            // attempt.
            if (removedCount > 0)
            {
                _createdElementIds.Clear();
            }

            return removedCount;
        }


        /// <summary>
        /// Creates family instances at each point location within a view for visualization, applying color overrides based on result values.
        /// </summary>
        /// <param name="document">The Revit document.</param>
        /// <param name="view">The view in which to place the family instances.</param>
        /// <returns>The list of created element ids (for cleanup).</returns>
        public IList<ElementId> CreateFamilyAtPoints(Document document, View view)
        {
            // Returns an empty list rather than throwing when there are no points or no document
            // or view.
            if (_pointValueDictionary.Count == 0)
            {
                return new List<ElementId>();
            }

            // Basic validation
            if (document == null || view == null)
            {
                return new List<ElementId>();
            }

            // Get view directions
            XYZ viewDirection = view.ViewDirection;
            XYZ rightDirection = view.RightDirection;
            XYZ upDirection = view.UpDirection;

            // Get all points as a list
            List<XYZ> points = _pointValueDictionary.Keys.ToList();

            // Use a plane that's oriented consistently with the view
            XYZ planeX = rightDirection;
            XYZ planeY = upDirection;

            // Check if all points share one coordinate, which could cause CreateByOriginAndBasis to fail
            XYZ firstPoint = points[0];
            // Each flag stays true only while every point lies within 0.001 of the first point on
            // that axis. The names describe the plane the points lie in, not the shared axis.
            bool isXYPlane = true;
            bool isYZPlane = true;
            bool isXZPlane = true;

            foreach (XYZ point in points)
            {
                // Check if points are coplanar in different orientations
                if (Math.Abs(point.X - firstPoint.X) > 0.001) isXYPlane = false;
                if (Math.Abs(point.Y - firstPoint.Y) > 0.001) isYZPlane = false;
                if (Math.Abs(point.Z - firstPoint.Z) > 0.001) isXZPlane = false;
            }

            // Handle coplanar points to avoid CreateByOriginAndBasis error
            if (isXYPlane)
            {
                // Points share the same X coordinate
                planeX = XYZ.BasisY; // Y axis
                planeY = XYZ.BasisZ; // Z axis
            }
            else if (isYZPlane)
            {
                // Points share the same Y coordinate
                planeX = XYZ.BasisX; // X axis
                planeY = XYZ.BasisZ; // Z axis
            }
            else if (isXZPlane)
            {
                // Points share the same Z coordinate
                planeX = XYZ.BasisX; // X axis
                planeY = XYZ.BasisY; // Y axis
            }
            else
            {
                // Points are not coplanar, use the view's directions for more intuitive orientation
                planeX = rightDirection;
                planeY = upDirection;
            }

            foreach (var kvp in _pointValueDictionary)
            {
                var point = kvp.Key;
                // Rounding happens before coloring, so the marker color matches the displayed
                // label value.
                var value = GetRoundValue(kvp.Value, analysisStyle.Rounding);

                // Create a plane from the point with the given orientation
                Plane drawingPlane = Plane.CreateByOriginAndBasis(point, planeX, planeY);

                // Create a SketchPlane for this drawing plane and add it to the document
                SketchPlane outputSketchPlane = SketchPlane.Create(document, drawingPlane);
                _createdElementIds.Add(outputSketchPlane.Id);

                // Get appropriate family symbols for visualization
                FamilySymbol pointFamilySymbol = VisualizationFamilyHandler.GetPointFamilySymbol(document, this.analysisStyle.MarkerType);
                FamilySymbol valueFamilySymbol = VisualizationFamilyHandler.GetValueFamilySymbol(document);

                // Create a family instance at this point
                FamilyInstance instance = document.Create.NewFamilyInstance(point, pointFamilySymbol, view);

                // Set instance size
                Parameter sizeParam = instance.LookupParameter("d");
                if (sizeParam != null && !sizeParam.IsReadOnly)
                {
                    sizeParam.Set(analysisStyle.MarkerSize);
                }


                // Create override settings with color and fill pattern
                OverrideGraphicSettings settings = GetOverridingSetting(document, value);

                view.SetElementOverrides(instance.Id, settings);

                // Add a text instance at the point location
                if (analysisStyle.TextVisibility == AnalysisDisplayStyleMarkerTextLabelType.ShowAll)
                {
                    FamilyInstance textInstance = document.Create.NewFamilyInstance(point, valueFamilySymbol, view);

                    // Set text size
                    Parameter textSizeParam = textInstance.LookupParameter("offset");
                    if (textSizeParam != null && !textSizeParam.IsReadOnly)
                    {
                        // The marker size is also used as the label offset.
                        textSizeParam.Set(analysisStyle.MarkerSize);
                    }

                    // Set text value
                    Parameter textValueParam = textInstance.LookupParameter("Value");
                    if (textValueParam != null && !textValueParam.IsReadOnly)
                    {
                        var value_str = FormatValue(value, analysisStyle.Rounding);
                        textValueParam.Set(value_str);
                    }

                    // The label id is recorded before its marker id, so the list holds each
                    // point's sketch plane, label and marker ids in turn.
                    _createdElementIds.Add(textInstance.Id);

                }

                _createdElementIds.Add(instance.Id);

            }

            // Finally, regenerate the document after making all changes

            document.Regenerate();

            // Returns the live internal list, so later RemoveElements calls clear the caller's
            // copy too.
            return _createdElementIds;
        }

        private string FormatValue(double value, double rounding)
        {
            var rounded = GetRoundValue(value, rounding);
            int decimalPlaces = GetDecimalPlaces(rounding);
            // The decimal count comes from the rounding step. Example: step 0.5 gives "F1", so
            // 12.5 prints as "12.5".
            return rounded.ToString($"F{decimalPlaces}");
        }

        /// <summary>
        /// Snaps to the nearest multiple of the rounding step. Example: value 7.3 with step 0.5
        /// gives 7.5.
        /// </summary>
        private double GetRoundValue(double value, double rounding)
        {
            if (rounding <= 0)
            {
                return Math.Round(value);
            }
            else
            {
                double rounded = Math.Round(value / rounding) * rounding;

                int decimalPlaces = GetDecimalPlaces(rounding);

                if (decimalPlaces > 0)
                {
                    // One extra decimal is kept to trim floating-point noise from the
                    // multiplication, such as 0.30000000000000004 becoming 0.3.
                    rounded = Math.Round(rounded, decimalPlaces + 1);
                }

                return rounded;
            }
        }

        /// <summary>
        /// Gets the number of decimal places in a double value.
        /// </summary>
        /// <param name="value">The value to analyze.</param>
        /// <returns>The number of decimal places.</returns>
        private int GetDecimalPlaces(double value)
        {
            // Handle special cases
            if (double.IsNaN(value) || double.IsInfinity(value) || value == 0)
            {
                return 0;
            }

            // Convert to string with high precision
            string str = value.ToString("G10", CultureInfo.InvariantCulture).TrimEnd('0');

            // Find decimal point
            int decimalIndex = str.IndexOf('.');

            // If no decimal point found, return 0
            if (decimalIndex < 0)
            {
                return 0;
            }

            // Count decimal digits
            return str.Length - decimalIndex - 1;
        }

        /// <summary>
        /// Applies one color to the lines and to every surface and cut pattern, so the marker draws
        /// solid in that color in any view mode.
        /// </summary>
        private OverrideGraphicSettings GetOverridingSetting(Document document, double value)
        {
            var resultColor = this.valueColorManager.GetColor(value);

            Autodesk.Revit.DB.Color color = new Autodesk.Revit.DB.Color((byte)resultColor.R,
                                     (byte)resultColor.G,
                                     (byte)resultColor.B);
            OverrideGraphicSettings settings = new OverrideGraphicSettings();

            // Get solid fill pattern ID
            ElementId fillPatternId = GetSolidFillPatternId(document);

            // Set projection line color
            settings.SetProjectionLineColor(color);

            // Set surface pattern (fill) properties
            settings.SetSurfaceBackgroundPatternId(fillPatternId);
            settings.SetSurfaceBackgroundPatternColor(color);
            settings.SetSurfaceForegroundPatternId(fillPatternId);
            settings.SetSurfaceForegroundPatternColor(color);

            // Set cut pattern (fill) properties
            settings.SetCutBackgroundPatternId(fillPatternId);
            settings.SetCutBackgroundPatternColor(color);
            settings.SetCutForegroundPatternId(fillPatternId);
            settings.SetCutForegroundPatternColor(color);

            settings.SetCutLineColor(color);

            return settings;
        }

        /// <summary>
        /// Gets the element ID of the solid fill pattern in the document.
        /// </summary>
        /// <param name="document">The Revit document.</param>
        /// <returns>The element ID of the solid fill pattern or InvalidElementId if not found.</returns>
        private ElementId GetSolidFillPatternId(Document document)
        {
            using (FilteredElementCollector collector = new FilteredElementCollector(document))
            {
                // Filter for fill pattern elements
                collector.OfClass(typeof(FillPatternElement));

                // Iterate through fill patterns to find a solid fill
                foreach (FillPatternElement fillPattern in collector)
                {
                    if (fillPattern.GetFillPattern().IsSolidFill)
                    {
                        return fillPattern.Id;
                    }
                }
            }

            // Return invalid if no solid fill found
            return ElementId.InvalidElementId;
        }
    }
}
