/*
 * Collects the calculation-point definition instances whose results are recorded for a given view.
 * It reads the document's per-view display records, takes the calc points unique ids from them,
 * resolves those ids to elements and wraps each element as a CalcPointsDefinitionInstance. Every
 * stage is guarded. A null input, a null intermediate result or an exception is logged, and the
 * method then returns a new empty list, so callers never receive null. An element that fails
 * conversion is logged and skipped, and the other elements are still returned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Valrefen.Core;

namespace Valrefen.Revit
{
    public class CalcPointsProvider
    {
        public static List<CalcPointsDefinitionInstance> GetCalcPointInstances(View view)
        {
            // A null view or a view without a document ends the method early with an empty list,
            // before any document data is read.
            if (view == null)
            {
                "CalcPointsProvider.GetCalcPointInstances: view is null, returning empty list".Log();
                return new List<CalcPointsDefinitionInstance>();
            }
            if (view.Document == null)
            {
                "CalcPointsProvider.GetCalcPointInstances: view.Document is null, returning empty list".Log();
                return new List<CalcPointsDefinitionInstance>();
            }

            try
            {
                // Declared outside the inner try so the records it fetches are still available
                // after that block's handlers.
                List<CalcPointsResultsDisplayInfo> infos = null;
                try
                {
                    // Both the document info and its results display object are checked, because
                    // GetInfo can only be called once both exist.
                    ElumToolsDocumentInfo documentInfo = view.Document.ElumToolsInfo();
                    if(documentInfo == null)
                    {
                        "CalcPointsProvider.GetCalcPointInstances: ElumToolsInfo is null, returning empty list".Log();
                        return new List<CalcPointsDefinitionInstance>();
                    }
                    if(documentInfo.CalcPointsResultsDisplay == null)
                    {
                        "CalcPointsProvider.GetCalcPointInstances: CalcPointsResultsDisplay is null, returning empty list".Log();
                        return new List<CalcPointsDefinitionInstance>();
                    }
                    infos = documentInfo
                        .CalcPointsResultsDisplay
                        .GetInfo(view);
                }
                catch (Exception ex)
                {
                    ex.Log("CalcPointsProvider.GetCalcPointInstances: Exception getting CalcPointsResultsDisplay info");
                    return new List<CalcPointsDefinitionInstance>();
                }

                if (infos == null)
                {
                    "CalcPointsProvider.GetCalcPointInstances: GetInfo returned null, returning empty list".Log();
                    return new List<CalcPointsDefinitionInstance>();
                }

                IEnumerable<string> calcPointsUniqueIds = null;
                try
                {
                    // Null records and records whose CalcPointsUniqueId is null or empty are
                    // dropped. For example, records with ids "a", "" and null yield only "a".
                    calcPointsUniqueIds = infos
                        .Where(i => i != null)
                        .Select(i => i.CalcPointsUniqueId)
                        .Where(id => !string.IsNullOrEmpty(id));
                }
                catch (Exception ex)
                {
                    ex.Log("CalcPointsProvider.GetCalcPointInstances: Exception selecting CalcPointsUniqueIds");
                    return new List<CalcPointsDefinitionInstance>();
                }

                // When no usable id is left, the method returns an empty list and never asks the
                // document for elements.
                if (calcPointsUniqueIds == null || !calcPointsUniqueIds.Any())
                {
                    "CalcPointsProvider.GetCalcPointInstances: No valid IDs found, returning empty list".Log();
                    return new List<CalcPointsDefinitionInstance>();
                }

                IEnumerable<Element> instancesBefore = null;
                try
                {
                    // Null entries are removed here, so every element passed to conversion below
                    // is non-null.
                    instancesBefore = view.Document
                        .GetElementsFromIds(calcPointsUniqueIds)
                        .WhereNotNullValrefen();
                }
                catch (Exception ex)
                {
                    ex.Log("CalcPointsProvider.GetCalcPointInstances: Exception getting elements from IDs");
                    return new List<CalcPointsDefinitionInstance>();
                }

                if (instancesBefore == null)
                {
                    "CalcPointsProvider.GetCalcPointInstances: GetElementsFromIds returned null, returning empty list".Log();
                    return new List<CalcPointsDefinitionInstance>();
                }

                List<CalcPointsDefinitionInstance> instances = null;
                try
                {
                    // ToList forces the Select to run inside this try, so conversion errors
                    // surface here rather than later in the caller.
                    instances = instancesBefore
                        .Select(e =>
                        {
                            // Each element is converted in its own try, so one bad element logs
                            // its id and becomes null instead of discarding the whole list.
                            try
                            {
                                return CalcPointsDefinitionInstance.Create(e);
                            }
                            catch(Exception ex)
                            {
                                ex.Log($"CalcPointsProvider.GetCalcPointInstances: Exception creating instance for element '{e?.Id}'");
                                return null;
                            }
                            
                        })
                        .Where(inst => inst != null)
                        .ToList();
                }
                catch (Exception ex)
                {
                    ex.Log("CalcPointsProvider.GetCalcPointInstances: Exception creating CalcPointsDefinitionInstance list");
                    return new List<CalcPointsDefinitionInstance>();
                }

                if (instances == null)
                {
                    "CalcPointsProvider.GetCalcPointInstances: instances is null after creation, returning empty list".Log();
                    return new List<CalcPointsDefinitionInstance>();
                }

                // At this point the list holds only successfully created instances and may be
                // empty.
                return instances;
            }
            catch (Exception ex)
            {
                ex.Log("CalcPointsProvider.GetCalcPointInstances: Unexpected exception");
                return new List<CalcPointsDefinitionInstance>();
            }
        }
    }
}
