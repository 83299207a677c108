using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;

namespace Valrefen.Revit
{
    /// <summary>
    /// Data structure for tracking display of calc points results within views;
    /// all stored in memory (no saving).
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class CalcPointsTransientDisplayManager
    {
        /// <summary>
        /// Keyed by CalcPointsResultsDisplayInfo.Key, so each view and instance pair has at most
        /// one entry.
        /// </summary>
        private Document Doc;
        private Dictionary<string, CalcPointsResultsDisplayInfo> Data = [];

        /// <summary>
        /// Setup transient display manager
        /// </summary>
        public CalcPointsTransientDisplayManager(Document doc) {
            Doc = doc;
        }

        /// <summary>
        /// Add or update results display information
        /// </summary>
        /// <param name="view">The view where results will be displayed</param>
        /// <param name="instance">The calc points instance</param>
        /// <param name="primitives">References to the DirectContext3D geometry.</param>
        public void AddUpdate(View view, CalcPointsDefinitionInstance instance, List<int> primitives)
        {
            CalcPointsResultsDisplayInfo info = new(view, instance, primitives);

            // Removing before adding turns Add into an upsert; Add alone throws on a duplicate
            // key.
            Data.Remove(info.Key);
            Data.Add(info.Key, info);
        }

        /// <summary>
        /// Remove results display information
        /// </summary>
        /// <param name="view"></param>
        /// <param name="instance"></param>
        public void Remove(View view, CalcPointsDefinitionInstance instance)
        {
            CalcPointsResultsDisplayInfo info = new(view, instance);

            Data.Remove(info.Key);
        }

        /// <summary>
        /// Get the display information of calc points instance visibility for a view.
        /// </summary>
        /// <param name="view">The view of the visibility information to find</param>
        /// <param name="instance">The instance of the visibility information to find</param>
        /// <returns></returns>
        public CalcPointsResultsDisplayInfo? GetInfo(View view, CalcPointsDefinitionInstance instance)
        {
            CalcPointsResultsDisplayInfo info = new(view, instance);
            CalcPointsResultsDisplayInfo? found = null;
            if (Data.TryGetValue(info.Key, out found))
                return found;

            return null;
        }

        /// <summary>
        /// Get the display information of all calc point instances for a given view.
        /// </summary>
        /// <param name="view">The view to find results data</param>
        /// <returns></returns>
        public List<CalcPointsResultsDisplayInfo> GetInfo(View view)
        {
            // loop tiwce to avoid modified enumeration error
            List<KeyValuePair<string, CalcPointsResultsDisplayInfo>> infos = Data
                .Where(x => (x.Value.ViewUniqueId ?? "") == (view.UniqueId ?? ""))
                .ToList();
            // Iterates over a copy, because entries are removed from the list inside the loop.
            foreach (var info in infos.ToList())
            {
                if (Doc.GetElement(info.Value.CalcPointsUniqueId) == null)
                {
                    Data.Remove(info.Key);
                    infos.Remove(info);
                }
            }

            return infos.Select(x => x.Value).ToList();
        }

        /// <summary>
        /// Get a list of views that have results visible.
        /// </summary>
        /// <param name="doc"></param>
        /// <returns></returns>
        public List<View> GetViews(Document doc)
        {
            // Views that no longer resolve in the given document are skipped.
            List<string?> viewIds = Data
                .Select(x => x.Value.ViewUniqueId)
                .Distinct()
                .ToList();

            List<View> views = new();
            foreach (var viewId in viewIds)
            {
                if (doc.GetElement(viewId) is View view)
                {
                    views.Add(view);
                }
            }

            return views;
        }

        /// <summary>
        /// Check if the view has results visible.
        /// </summary>
        /// <param name="view"></param>
        /// <returns></returns>
        public bool HasVisibleResults(View view)
        {
            // Stale entries for deleted instances still count here, because only GetInfo(View)
            // prunes them.
            return Data
                .Select(x => x.Value.ViewUniqueId)
                .Distinct()
                .Contains(view.UniqueId);
        }
    }
}
