/*
 * Keeps the project's list of calculation records in the project information element and clears
 * calculation point results when elements they depend on change. Each public operation calls Load,
 * which reads the stored records and refreshes their element ids; it then changes the list and,
 * where it needs to, writes it back with Save. Nothing is kept between calls. AddDependencySet
 * records a new calculation after dropping older records that share a spatial element with it,
 * while InvalidateDependencies drops records tied to changed elements, asking the user first when
 * alerts are on.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Runtime.Versioning;
using System.Xml;
using System.Xml.Serialization;
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Revit.SelectionFilters;
using Autodesk.Revit;
using Autodesk.Revit.UI;

namespace Valrefen.Revit.Obsolete
{
    [SupportedOSPlatform("windows")]
    [DataContract(Namespace = "")]
    public class ProjectCalculationDependencies
    {
        /// <summary>
        /// Static and shared by every document. While it is true, InvalidateDependencies returns at
        /// once without loading or saving.
        /// </summary>
        public static bool SuppressInvalidation { get; set; }

        /// <summary>
        /// While this is true, Invalidate never shows the confirmation dialog, and the settings
        /// value alone decides whether results are reset.
        /// </summary>
        public static bool SuppressInvalidationAlerts { get; set; }

        [DataMember]
        public List<CalculationDependencySet> DependencySets { get; set; } = new List<CalculationDependencySet>();

        /// <summary>
        /// Not a data member, so it is not serialized. Load sets it, and Save and the lookup
        /// helpers need it set.
        /// </summary>
        public Autodesk.Revit.DB.Document Doc { get; set; }

        private ProjectCalculationDependencies()
        {
            // Empty Constructor required for DataContract
        }

        private ProjectCalculationDependencies(Autodesk.Revit.DB.Document doc)
        {
            this.Doc = doc;
        }

        // Static Methods

        private static void Save(ProjectCalculationDependencies dependencies)
        {
            // Writes the whole list through the project information extension.
            dependencies.Doc.ProjectInformationElumTools().CalculationDependencies(dependencies);
        }

        /// <summary>
        /// Always returns a new object bound to doc. When nothing is stored, its list is empty.
        /// Each stored set is replaced by its refreshed copy from GetUpdatedDependencies, so
        /// element ids are current before any matching.
        /// </summary>
        private static ProjectCalculationDependencies Load(Autodesk.Revit.DB.Document doc)
        {
            ProjectCalculationDependencies dependencies = new ProjectCalculationDependencies(doc);

            ProjectCalculationDependencies doNotUse = doc.ProjectInformationElumTools().CalculationDependencies();

            if (doNotUse != null)
            {
                foreach (CalculationDependencySet set in doNotUse.DependencySets)
                {
                    dependencies.DependencySets.Add(set.GetUpdatedDependencies(doc));
                }
            }
            
            return dependencies;
        }

        /// <summary>
        /// Matching and removal of older sets happen before the new set is added, so the new set
        /// can't match itself and be removed. The new set is stored as given, without refreshing
        /// its ids.
        /// </summary>
        public static void AddDependencySet(Autodesk.Revit.DB.Document doc, CalculationDependencySet dependencySet, CalculationMode calculationMode)
        {
            ProjectCalculationDependencies dependencies = Load(doc);

            List<ElumToolsElementId> duplicates = GetDuplicateDependencies(dependencies, dependencySet);

            InvalidateDuplicateDependencies(dependencies, duplicates, calculationMode);

            dependencies.DependencySets.Add(dependencySet);

            Save(dependencies);
        }

        /// <summary>
        /// Only non-linked dependencies that resolve in the host document to a SpatialElement are
        /// returned; linked ids and all other element types are not. The existing sets are not
        /// consulted here, only Doc; matching against them happens in
        /// InvalidateDuplicateDependencies.
        /// </summary>
        private static List<ElumToolsElementId> GetDuplicateDependencies(ProjectCalculationDependencies projectDependencies, CalculationDependencySet dependencySet)
        {
            List<ElumToolsElementId> invalidDependecies = new List<ElumToolsElementId>();

            foreach (ElumToolsElementId dep in dependencySet.Dependencies)
            {
                if (!dep.IsLinked)
                {
                    // Valid Check for All Calculations
                    Element element = projectDependencies.Doc.GetElement(dep.UniqueId);

                    if (element is SpatialElement)
                    {
                        invalidDependecies.Add(dep);
                    }
                }
            }

            return invalidDependecies;
        }

        private static void InvalidateDuplicateDependencies(ProjectCalculationDependencies projectDependencies, List<ElumToolsElementId> invalidDependencies, CalculationMode calculationMode)
        {
            List<CalculationDependencySet> invalidDependencySets = GetInvalidDependecySets(invalidDependencies, projectDependencies.DependencySets);

            // Only records of the same mode, or of mode None, are dropped. For example, adding a
            // record of a different, non-None mode leaves an older record that shares the same
            // room in place.
            invalidDependencySets = invalidDependencySets.Where(x => x.CalculationMode == calculationMode || x.CalculationMode == CalculationMode.None).ToList();

            // Here results are cleared without asking the user whenever the setting is on.
            if (ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.Enabled)
            {
                Dictionary<string, CalcPointsDefinitionInstance> results = GetInvalidCalculationResults(projectDependencies.Doc, invalidDependencySets);

                // Only instances whose results hold at least one entry are cleared. A null results
                // object is skipped by the null-conditional.
                List<CalcPointsDefinitionInstance> definitions = results.Values.Where(i => i.CalcPointsResults?.Results.Count()>0).ToList();

                if(definitions.Count > 0)
                {
                    definitions.ForEach(i => { i.CalcPointsResults = null; });
                }
            }

            // The matching records are removed whether or not the setting allowed results to be
            // cleared.
            invalidDependencySets.ForEach(x => projectDependencies.DependencySets.Remove(x));
        }

        /// <summary>
        /// Returns without touching the stored data when SuppressInvalidation is set or result
        /// invalidation is off in settings.
        /// </summary>
        public static void InvalidateDependencies(Autodesk.Revit.DB.Document doc, List<ElumToolsElementId> invalidDependencies)
        {
            if (SuppressInvalidation)
                return;

            if (!ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.Enabled)
            {
                return;
            }

            ProjectCalculationDependencies dependencies = Load(doc);

            List<CalculationDependencySet> invalidDependencySets = GetInvalidDependecySets(invalidDependencies, dependencies.DependencySets);

            Dictionary<string, CalcPointsDefinitionInstance> results = GetInvalidCalculationResults(dependencies.Doc, invalidDependencySets);

            Invalidate(dependencies, invalidDependencySets, results);

            // Saves even when Invalidate removed nothing, which still writes back the ids
            // refreshed by Load.
            Save(dependencies);
        }

        /// <summary>
        /// Collects every record whose dependencies contain any of the given ids. A record matching
        /// several ids is added once per id, so the list can hold the same record more than once.
        /// Later removal still works, because List.Remove on a record already removed just returns
        /// false.
        /// </summary>
        private static List<CalculationDependencySet> GetInvalidDependecySets(List<ElumToolsElementId> dependencies, List<CalculationDependencySet> dependencySets)
        {
            List<CalculationDependencySet> invalidDependencySets = new List<CalculationDependencySet>();

            foreach (ElumToolsElementId dep in dependencies)
            {
                foreach (CalculationDependencySet set in dependencySets)
                {
                    if(set.Dependencies.Contains(dep))
                    {
                        invalidDependencySets.Add(set);
                    }
                }
            }

            return invalidDependencySets;
        }

        /// <summary>
        /// Maps each result element's unique id to its calculation point definition instance. Ids
        /// are looked up in doc, elements for which Create returns null are skipped, and a result
        /// shared by several records is added once.
        /// </summary>
        private static Dictionary<string, CalcPointsDefinitionInstance> GetInvalidCalculationResults(Autodesk.Revit.DB.Document doc, List<CalculationDependencySet> sets)
        {
            Dictionary<string, CalcPointsDefinitionInstance> instanceResults = new Dictionary<string, CalcPointsDefinitionInstance>();

            foreach (CalculationDependencySet set in sets)
            {
                // Calculation Results
                foreach (ElumToolsElementId ele in set.CalculationResults)
                {
                    CalcPointsDefinitionInstance instance = CalcPointsDefinitionInstance.Create(doc.GetElement(ele.UniqueId));

                    if (instance != null && !instanceResults.ContainsKey(instance.Instance.UniqueId))
                    {
                        instanceResults.Add(instance.Instance.UniqueId, instance);
                    }
                }
            }

            return instanceResults;
        }

        private static bool Invalidate(ProjectCalculationDependencies projectDependencies, List<CalculationDependencySet> invalidDependencySets, Dictionary<string, CalcPointsDefinitionInstance> results)
        {
            bool isResultsReset = false;

            // When no instance has results to clear, nothing is reset and no record is removed, so
            // the records stay stored.
            List<CalcPointsDefinitionInstance> haveResults = results.Values.Where(i => i.CalcPointsResults?.Results.Count() > 0).ToList();

            if(haveResults.Count > 0)
            {
                // Without a dialog the setting decides. When alerts are on and not suppressed, the
                // user's choice replaces it.
                isResultsReset = ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.Enabled;

                if (!SuppressInvalidationAlerts && ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.ShowAlerts)
                {
                    isResultsReset = ConfirmInvalidation(haveResults);
                }

                if (isResultsReset)
                {
                    haveResults.ForEach(i => { i.CalcPointsResults = null; });
                    // Records are removed only together with clearing results. Choosing Ignore
                    // therefore keeps them, so they can raise the same prompt on a later change.
                    invalidDependencySets.ForEach(x => projectDependencies.DependencySets.Remove(x));
                }
            }
            

            

            return isResultsReset;
        }

        /// <summary>
        /// Shows a Revit task dialog listing the affected definitions by sorted name, and returns
        /// true only when the first command link is chosen.
        /// </summary>
        private static bool ConfirmInvalidation(List<CalcPointsDefinitionInstance> instances)
        {
            bool invalidate = false;

            using (TaskDialog dialog = new TaskDialog("Reset Calculation Points Results"))
            {
                dialog.MainInstruction = "The following calculation results are no longer valid:";

                List<string> names = instances.Select(i => i.CalcPointsDefinition.Name).OrderBy(x => x).ToList();

                // Up to ten names go one per line; from eleven on they are joined with a comma and
                // a tab. For example, twelve names become one long run.
                string content = string.Join((names.Count <= 10 ? Environment.NewLine : ", \t"), names);
                content += Environment.NewLine + Environment.NewLine;
                content += "Recalculate to get updated results.";
                dialog.MainContent = content;

                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Reset Results (recommended)");
                dialog.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Ignore");
                // With cancellation off, the dialog can only be closed through one of the two
                // command links.
                dialog.AllowCancellation = false;
                dialog.VerificationText = "Do not show me this message again (remember my choice).";
                dialog.FooterText = $"The Reset Results feature may be adjusted in {ApplicationData.ProductNameId} settings.";

                if (dialog.Show() == TaskDialogResult.CommandLink1)
                {
                    invalidate = true;
                }

                // Ticking the box stores the chosen answer as the Enabled setting, turns alerts
                // off and saves settings. Choosing Ignore with the box ticked therefore switches
                // result invalidation off entirely.
                if (dialog.WasVerificationChecked())
                {
                    ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.Enabled = invalidate;
                    ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.ShowAlerts = false;

                    ApplicationData.SettingsProvider.Save(ApplicationData.Settings);
                }
            }

            return invalidate;
        }

        public static List<ElumToolsElementId> FindCalculationResultsIdsByCalculationId(Autodesk.Revit.DB.Document doc, string calculationId)
        {
            ProjectCalculationDependencies deps = Load(doc);

            // Null and empty ids are treated as equal, and only the first matching record is used.
            IEnumerable<CalculationDependencySet> sets = deps.DependencySets.Where(q => (q.CalculationId ?? "") == (calculationId ?? ""));

            CalculationDependencySet set = sets.FirstOrDefault();

            if(set == null)
            {
                // No match gives an empty list, never null.
                return new List<ElumToolsElementId>();
            }

            return set.CalculationResults.ToList();
        }

        /// <summary>
        /// Counts records where oldId was present and newId was not yet there. If a record already
        /// held newId, oldId is still removed but not counted. For example, oldId in three records,
        /// one of which already holds newId, returns 2.
        /// </summary>
        public static int UpdateCalculationResultsId(Autodesk.Revit.DB.Document doc, ElumToolsElementId oldId, ElumToolsElementId newId)
        {
            int updateCount = 0;

            ProjectCalculationDependencies deps = Load(doc);

            foreach (CalculationDependencySet set in deps.DependencySets)
            {
                if (set.CalculationResults.Remove(oldId))
                {
                    if (set.CalculationResults.Add(newId))
                    {
                        updateCount++;
                    }
                }
            }

            // Saves even when the count is zero, which also writes back the ids refreshed by Load.
            Save(deps);

            return updateCount;
        }

        /// <summary>
        /// Returns a freshly loaded and refreshed object. Changes made to it are not written back
        /// by this method.
        /// </summary>
        public static ProjectCalculationDependencies GetProjectCalculationDependencies(Autodesk.Revit.DB.Document doc)
        {
            return Load(doc);
        }
    }
}
