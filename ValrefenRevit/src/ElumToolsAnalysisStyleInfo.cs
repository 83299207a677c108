using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Analysis;
using System.Collections.Generic;

namespace Valrefen.Revit
{
    /// <summary>
    /// Stores element id, color, marker and text label settings of an analysis display style
    /// used for result visualization.
    /// </summary>
    public class ElumToolsAnalysisStyleInfo
    {
        /// <summary>
        /// One entry is duplicated into a flat scale; none falls back to the default palette.
        /// </summary>
        public List<Autodesk.Revit.DB.Color> Colors { get; set; }
        public double MarkerSize { get; set; }
        /// <summary>
        /// Step used when rounding values; zero or negative means rounding to whole numbers.
        /// </summary>
        public double Rounding { get; set; }
        public Autodesk.Revit.DB.ElementId TextTypeId { get; set; }
        public Autodesk.Revit.DB.Analysis.AnalysisDisplayStyleMarkerTextLabelType TextVisibility { get; set; }
        public Autodesk.Revit.DB.Analysis.AnalysisDisplayStyleMarkerType MarkerType { get; set; }

        /// <summary>
        /// Not read by the visualization code.
        /// </summary>
        public ElementId OriginalDisplayStyleId { get; set; }
    }
}
