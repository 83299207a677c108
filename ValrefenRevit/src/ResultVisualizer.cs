using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Analysis;
using Autodesk.Revit.DB.Lighting;
using Valrefen.Core.CalcPoints;
using Valrefen.Helios;
using Valrefen.HeliosViewer;
using Valrefen.Licensing;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    /// <summary>
    /// Provides high-level services for creating and managing spatial field visualizations in Revit, including color mapping, analysis style management, and interaction with Revit views and elements.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class ResultVisualizer
    {

        public ResultVisualizer(Document doc)
        {
            Doc = doc;
        }

        private List<ElumToolSpatialFieldManager> _managers = new List<ElumToolSpatialFieldManager>();

        /// <summary>
        /// Gets or sets the Revit document associated with this visualizer.
        /// </summary>
        private Document Doc { get; set; }


        /// <summary>
        /// Builds spatial field results in a Revit view using the specified visualization style and the view's calculation point results.
        /// </summary>
        /// <param name="view">The Revit view in which to visualize results.</param>
        /// <param name="visualizationStyle">The visualization style options.</param>
        public bool BuildResult(Autodesk.Revit.DB.View view, ElumToolsAnalysisStyleInfo visualizationStyle)
        {
            var success = false;

            // Calculation mode and metric are read from the view and used for every instance.
            var calcPoints = CalcPointsProvider.GetCalcPointInstances(view);

            var calcMode = view.GetCalculationMode();

            var calcMetric = view.GetCalcPointsMetric();

            // Handle the case with calculation point luminance or indirect illuminance

            if (view.GetLightComponent() == HR_DisplayComponent.Luminance)
            {

                // Calculation point luminance

                if (calcMetric == Metric.LuminanceDiffuse)
                {
                    calcMetric = Metric.LuminanceLevelIndex;
                }

                // Indirect illuminance not supported

                else
                {
                    return false;
                }
            }

            // Forgets earlier managers without deleting their elements, so their ids can no longer
            // be reached through this visualizer.
            _managers.Clear();

            //gather results and build the manager
            if (calcPoints != null && calcPoints.Count > 0)
            {

                var list = new List<double>();

                foreach (var inst in calcPoints)
                {

                    if (inst.CalcPointsResults != null)
                    {
                        // Distinct removes duplicate result objects, not duplicate values.
                        var r = inst.CalcPointsResults.FindResults(calcMode.ToString(), calcMetric).Distinct();

                        // Values are converted to the display units of the project illuminance
                        // setting before coloring.
                        var r1 = r.Select(x => x.ConvertUnits(calcMetric.ValueUnits(), calcMetric.DisplayUnits(ProjectUnits.Illuminance(inst.Instance.Document))));

                        // Overwritten on every instance, so the result reflects only the last
                        // instance that has results.
                        success = r.Count() > 0;


                        list.AddRange(r1.SelectMany(x => x.Values));
                    }
                }

                if(list.Count == 0)
                {
                    return false;
                }

                // Points come only from instances with results, so points and
                // values must still line up in count and order.
                var points = calcPoints.Where(x => x.CalcPointsResults != null && x.CalcPointsResults.FindResults(calcMode.ToString(), calcMetric).Any()).SelectMany(x => x.CalcPointsSeries.Series.SelectMany(y => y.Positions)).Select(x => x.ToXYZ()).ToList();

                var manager = new ElumToolSpatialFieldManager(visualizationStyle);

                manager.SetPointsAndValues(points, list);

                manager.CreateFamilyAtPoints(Doc, view);

                _managers.Add(manager);
            }

            return success;

        }


        /// <summary>
        /// Only elements from managers built since the last BuildResult are removed.
        /// </summary>
        [Obsolete]
        public void CleanupResults(Document document)
        {
            int cleanUpCounts = 0;
            foreach (ElumToolSpatialFieldManager manager in this._managers)
            {
                cleanUpCounts += manager.RemoveElements(document);
            }

            if (cleanUpCounts > 0)
            {
                document.Regenerate();
            }

            _managers.Clear();
        }
    }
}
