/*
 * Reads and edits the document's print view sheet sets through Revit's PrintManager. It rebuilds
 * the two special sets "<In-Session>" and "All Sheets" each time a handler is created. Writing
 * methods share one Transaction field: StartTransaction reuses it while it is still started and
 * creates a new one otherwise. Each writer commits on success, or rolls back and rethrows on
 * failure. Reading methods use element collectors without a transaction, and name lookups go
 * through FindViewSheetSet, which matches names exactly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using View = Autodesk.Revit.DB.View;

namespace ElumTools.Revit.Exporters.ViewSelectionForm
{
    public class ViewSheetSetHandler
    {
        private readonly Document _document;
        /// <summary>
        /// Shared by every writing method. Once it is committed or rolled back, the next
        /// StartTransaction replaces it.
        /// </summary>
        private Transaction _transaction;

        /// <summary>
        /// Construction itself changes the document, because EnsureDefaultSetsExist deletes and
        /// recreates the two default sets in committed transactions.
        /// </summary>
        public ViewSheetSetHandler(Document document)
        {
            _document = document;
            EnsureDefaultSetsExist();
        }

        /// <summary>
        /// A transaction that is already started is joined rather than nested. A writer called
        /// while another is in progress therefore commits or rolls back that caller's pending
        /// changes too.
        /// </summary>
        private void StartTransaction()
        {
            if (_transaction == null || _transaction.GetStatus() != TransactionStatus.Started)
            {
                _transaction = new Transaction(_document, "View Selection Changes");
                _transaction.Start();
            }
        }

        private void CommitTransaction()
        {
            if (_transaction != null && _transaction.GetStatus() == TransactionStatus.Started)
            {
                _transaction.Commit();
            }
        }

        private void RollbackTransaction()
        {
            if (_transaction != null && _transaction.GetStatus() == TransactionStatus.Started)
            {
                _transaction.RollBack();
            }
        }

        /// <summary>
        /// Only ids that resolve to View elements are added, and others are skipped silently. The
        /// duplicate-name check runs inside the transaction, so its InvalidOperationException is
        /// caught, rolled back and rethrown to the caller. The selection is saved by assigning it
        /// to the current set and saving that under the new name.
        /// </summary>
        public ViewSet CreateViewSet(string newSetName, IEnumerable<ViewInfoHandler.ViewInfo> selectedViews)
        {
            StartTransaction();
            try
            {
                var viewSet = new ViewSet();
                var viewIds = selectedViews.Select(v => v.Id).ToList();

                foreach (var viewId in viewIds)
                {
                    if (_document.GetElement(viewId) is View view)
                        viewSet.Insert(view);
                }

                var viewSheetSetCollector = new FilteredElementCollector(_document);
                var existingSet = viewSheetSetCollector
                    .OfClass(typeof(ViewSheetSet))
                    .Cast<ViewSheetSet>()
                    .FirstOrDefault(vss => (vss.Name ?? "") == (newSetName ?? ""));
                if (existingSet != null)
                {
                    throw new InvalidOperationException($"A ViewSheetSet named '{newSetName}' already exists.");
                }

                var printManager = _document.PrintManager;
                printManager.PrintRange = PrintRange.Select;
                var viewSheetSetting = printManager.ViewSheetSetting;
                viewSheetSetting.CurrentViewSheetSet.Views = viewSet;
                viewSheetSetting.SaveAs(newSetName);

                CommitTransaction();
                return viewSet;
            }
            catch
            {
                RollbackTransaction();
                throw;
            }
        }


        /// <summary>
        /// Deletes any set with the same name, then saves the new selection under that name in the
        /// same transaction, so a failed save rolls back and restores the old set. A name with no
        /// existing set is simply created.
        /// </summary>
        public ViewSet UpdateViewSet(string setName, IEnumerable<ElementId> selectedIds)
        {
            StartTransaction();
            try
            {
                var viewSet = new ViewSet();
                
                // Find and delete the existing ViewSheetSet with this name
                var existingSet = FindViewSheetSet(setName);
                if (existingSet != null)
                {
                    _document.Delete(existingSet.Id);
                }

                // Create the new ViewSet
                foreach (var viewId in selectedIds)
                {
                    if (_document.GetElement(viewId) is View view)
                        viewSet.Insert(view);
                }

                var printManager = _document.PrintManager;
                printManager.PrintRange = PrintRange.Select;
                var viewSheetSetting = printManager.ViewSheetSetting;
                viewSheetSetting.CurrentViewSheetSet.Views = viewSet;
                viewSheetSetting.SaveAs(setName);

                CommitTransaction();
                return viewSet;
            }
            catch
            {
                RollbackTransaction();
                throw;
            }
        }

        /// <summary>
        /// The two default names always lead the list, even when they do not exist in the document,
        /// and the rest follow in case-insensitive order. For example, sets named "b" and "A" give
        /// &lt;In-Session&gt;, All Sheets, A, b. On a collector error a message is shown, and the
        /// names gathered so far are still returned.
        /// </summary>
        public List<string> GetAllViewSheetSets()
        {
            var orderedSetNames = new List<string>();

            orderedSetNames.Add("<In-Session>");
            orderedSetNames.Add("All Sheets");

            try
            {
                var collector = new FilteredElementCollector(_document);
                var viewSheetSets = collector.OfClass(typeof(ViewSheetSet)).ToElements();

                foreach (var vss in viewSheetSets)
                {
                    if (vss is ViewSheetSet viewSheetSet &&
                        viewSheetSet.Name != "<In-Session>" &&
                        viewSheetSet.Name != "All Sheets")
                    {
                        orderedSetNames.Add(viewSheetSet.Name);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Error loading ViewSheetSets: {ex.Message}", "Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            var inSessionAndAll = orderedSetNames.Take(2).ToList();
            var customSets = orderedSetNames.Skip(2)
                .OrderBy(x => x, StringComparer.InvariantCultureIgnoreCase)
                .ToList();

            orderedSetNames = inSessionAndAll.Concat(customSets).ToList();

            return orderedSetNames;
        }

        /// <summary>
        /// Null or empty names return null without querying. Otherwise the first set whose name
        /// matches exactly, case included, is returned.
        /// </summary>
        public ViewSheetSet FindViewSheetSet(string setName)
        {
            if (string.IsNullOrEmpty(setName))
                return null;

            var collector = new FilteredElementCollector(_document);
            var allSets = collector.OfClass(typeof(ViewSheetSet)).ToElements();

            foreach (var set in allSets)
            {
                if (set is ViewSheetSet vss && (vss.Name ?? "") == (setName ?? ""))
                {
                    return vss;
                }
            }

            return null;
        }

        /// <summary>
        /// Deletes a view sheet set with the given name from the Revit document.
        /// </summary>
        public bool DeleteViewSheetSet(string setName)
        {
            StartTransaction();
            try
            {
                var targetSet = FindViewSheetSet(setName);
                // A missing set rolls back and returns false instead of throwing. Because the
                // transaction is shared, that rollback also discards uncommitted changes a caller
                // made in it.
                if (targetSet == null)
                {
                    RollbackTransaction();
                    return false;
                }
                _document.Delete(targetSet.Id);
                CommitTransaction();
                return true;
            }
            catch
            {
                RollbackTransaction();
                throw;
            }
        }

        /// <summary>
        /// Renames a view sheet set with the given name in the Revit document.
        /// </summary>
        public bool RenameViewSheetSet(string oldName, string newName)
        {
            // Validate inputs
            if (string.IsNullOrEmpty(oldName) || string.IsNullOrEmpty(newName))
                return false;

            // Prevent renaming default sets
            if (oldName == "<In-Session>" || oldName == "All Sheets")
                return false;

            StartTransaction();
            try
            {
                // Find the view sheet set with the old name
                var targetSet = FindViewSheetSet(oldName);
                if (targetSet == null)
                {
                    RollbackTransaction();
                    return false;
                }

                // Check if a set with the new name already exists
                var existingSet = FindViewSheetSet(newName);
                // Renaming a set to its current name also throws, because this lookup finds the
                // target set itself.
                if (existingSet != null)
                {
                    throw new InvalidOperationException($"A ViewSheetSet named '{newName}' already exists.");
                }

                // Rename the set
                targetSet.Name = newName;

                CommitTransaction();
                return true;
            }
            catch
            {
                RollbackTransaction();
                throw;
            }
        }

        /// <summary>
        /// An existing set named "All Sheets" takes priority. Only when none exists does that name
        /// fall back to every ViewSheet in the document, and any other unknown name gives an empty
        /// set.
        /// </summary>
        public HashSet<ElementId> GetViewsInSet(string setName)
        {
            var viewIds = new HashSet<ElementId>();

            var viewSheetSet = FindViewSheetSet(setName);
            if (viewSheetSet != null)
            {
                viewIds = new HashSet<ElementId>(
                    viewSheetSet.Views.Cast<View>().Select(v => v.Id));
            }
            else if (setName == "All Sheets")
            {
                var collector = new FilteredElementCollector(_document);
                viewIds = new HashSet<ElementId>(
                    collector.OfClass(typeof(ViewSheet)).ToElementIds());
            }

            return viewIds;
        }

        /// <summary>
        /// Maps each set name to the ids of its non-3D views. Sets with duplicate names keep the
        /// last one read. Any error is swallowed, and the entries built so far are returned.
        /// </summary>
        public Dictionary<string, HashSet<ElementId>> BuildViewSheetSetDictionary()
        {
            var viewToSheetSetMap = new Dictionary<string, HashSet<ElementId>>();
            try
            {
                var viewSheetSetCollector = new FilteredElementCollector(_document);
                var viewSheetSets = viewSheetSetCollector.OfClass(typeof(ViewSheetSet)).ToElements();

                foreach (var setElement in viewSheetSets)
                {
                    if (setElement is ViewSheetSet viewSheetSet)
                    {
                        var validViews = viewSheetSet.Views.Cast<View>()
                            .Where(v => v.ViewType != ViewType.ThreeD);

                        viewToSheetSetMap[viewSheetSet.Name] = new HashSet<ElementId>(
                            validViews.Select(v => v.Id));
                    }
                }
            }
            catch (Exception)
            {
            }
            return viewToSheetSetMap;
        }

        /// <summary>
        /// If collecting views fails, a message is shown and neither default set is touched. Only
        /// printable, non-template views are kept, and the ViewSheets among them become the All
        /// Sheets content.
        /// </summary>
        private void EnsureDefaultSetsExist()
        {
            var viewSheetIds = new List<ElementId>();
            var allViewIds = new List<ElementId>();

            Dictionary<string, HashSet<ElementId>> viewDictionary;
            try
            {
                var viewCollector = new FilteredElementCollector(_document);
                var viewElements = viewCollector.OfClass(typeof(View)).ToElements();

                foreach (var viewElement in viewElements)
                {
                    if (viewElement is View view && !view.IsTemplate && IsViewPrintable(view))
                    {
                        allViewIds.Add(view.Id);
                        // Also separate out ViewSheets
                        if (view is ViewSheet)
                        {
                            viewSheetIds.Add(view.Id);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Error loading views: {ex.Message}", "Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            viewDictionary = BuildViewSheetSetDictionary();

            var printManager = _document.PrintManager;
            printManager.PrintRange = PrintRange.Select;

            // Delete <In-Session> (if it exists) and create a new one holding the active view
            DeleteViewSheetSet("<In-Session>");
            // <In-Session> is rebuilt to hold only the active view. It is saved from the
            // In-Session setting after the old set has been removed.
            StartTransaction();
            var inSessionSet = new ViewSet();
            inSessionSet.Insert(_document.ActiveView);
            printManager.ViewSheetSetting.CurrentViewSheetSet = printManager.ViewSheetSetting.InSession;
            printManager.ViewSheetSetting.InSession.Views = inSessionSet;
            printManager.ViewSheetSetting.SaveAs("<In-Session>");
            CommitTransaction();

            // Delete All Sheets (if it exists)
            DeleteViewSheetSet("All Sheets");
            viewDictionary.Remove("All Sheets");

            // Now create a new "All Sheets" that includes only ViewSheets
            try
            {
                var allSheetSet = new ViewSet();
                var sheetIdsForNewSet = new List<ElementId>();

                foreach (var viewId in viewSheetIds)
                {
                    if (_document.GetElement(viewId) is View view)
                    {
                        allSheetSet.Insert(view);
                        sheetIdsForNewSet.Add(view.Id);
                    }
                }

                // The set is saved first and then handed to UpdateViewSet. UpdateViewSet deletes
                // it and saves it again with the collected sheet ids in a new transaction.
                StartTransaction();
                printManager.ViewSheetSetting.SaveAs("All Sheets");
                printManager.ViewSheetSetting.CurrentViewSheetSet.Views = allSheetSet;
                CommitTransaction();

                UpdateViewSet("All Sheets", sheetIdsForNewSet);
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Failed to create All Sheets print set: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                // A failure shows a message and rolls back any transaction still open. Changes
                // committed before the failure remain.
                RollbackTransaction();
            }
        }

        /// <summary>
        /// Determines if a view is suitable for printing and should be included in ViewSheetSets.
        /// </summary>
        private bool IsViewPrintable(View view)
        {
            // Exclude special view types that are not printable
            if (view.ViewType == ViewType.Internal ||
                view.ViewType == ViewType.ProjectBrowser ||
                view.ViewType == ViewType.SystemBrowser ||
                view.ViewType == ViewType.Undefined)
            {
                // Internal, browser and undefined view types are never printable. Every other view
                // passes unless it is a template.
                return false;
            }

            // Exclude view templates
            if (view.IsTemplate)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Commits in its own transaction unless one is already started, in which case it commits
        /// that one.
        /// </summary>
        internal void SetCurrentViewSheet(ViewSheetSet selectedSet)
        {
            StartTransaction();
            PrintManager printManager = _document.PrintManager;
            printManager.PrintRange = PrintRange.Select;
            printManager.ViewSheetSetting.CurrentViewSheetSet = selectedSet;
            CommitTransaction();
        }
    }
}
