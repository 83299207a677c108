/*
 * Holds the printable, non-template, non-3D Revit views of one document as ViewInfo rows and gives
 * a view selection form filtered, selection-aware lists of them. LoadAllViews builds rows from the
 * document and the given print-set membership but does not store them. LoadViews fills the
 * internal list that every later query reads. The Set methods store the current print set, search
 * text and view-type flags, and FilterViewsInternal applies them on each GetAllFilteredViews or
 * GetSelectedViews call. UpdateViewSelectionState edits selection and set membership and queues
 * the edited rows, which replace the stored rows in results until CleanTemp empties the queue.
 */
using Autodesk.Revit.DB;
using DevExpress.Utils.Extensions;
using ElumTools.ViewSelectionForm;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using static ElumTools.Revit.Exporters.ViewSelectionForm.ViewInfoHandler;

namespace ElumTools.Revit.Exporters.ViewSelectionForm
{
    public class ViewInfoHandler
    {
        private readonly Document _document;
        private string txtSearch;
        private bool _hideUnchecked;
        private string _currentFilter;
        /// <summary>
        /// Starts as "All Sheets", which the case-insensitive "all sheets" check treats as the
        /// select-every-sheet mode, so a fresh handler preselects sheets only; an empty name or
        /// "&lt;In-Session&gt;" turns off both the selection reset and membership edits.
        /// </summary>
        private string _currentPrintSetName = "All Sheets";
        private readonly List<ViewInfo> _allViews = [];

        private ViewFilterTypes _viewFilterTypes = ViewFilterTypes.All;
        /// <summary>
        /// Rows edited through UpdateViewSelectionState, in edit order and possibly repeated; while
        /// non-empty they stand in for stored rows with the same Id and suppress the print-set
        /// selection reset in FilterViewsInternal.
        /// </summary>
        private List<ViewInfo> _readyForUpdate = [];
        public ViewInfoHandler(Document document)
        {
            _document = document;
        }

        public List<ViewInfo> GetAllFilteredViews()
        {
            return FilterViewsInternal();
        }

        public List<ViewInfo> GetSelectedViews()
        {
            // Selection is read after FilterViewsInternal has applied the print-set reset or the
            // queued edits, so the result reflects the current set and not only earlier clicks.
            return [.. FilterViewsInternal().Where(v => v.IsSelected)];
        }

        /// <summary>
        /// Replaces the stored rows with the given ones; the objects are added by reference, so
        /// later changes made through the filter also show in the caller's list.
        /// </summary>
        public void LoadViews(List<ViewInfo> loadedViews)
        {
            _allViews.Clear();
            loadedViews.ForEach(x => _allViews.Add(x));
        }

        /// <summary>
        /// viewSheetSets maps each print-set name to the Ids of its member views; a view's
        /// SheetSets lists every key whose set contains its Id, in dictionary order, and the view
        /// starts selected when its Id is in selectedViewElementIds.
        /// </summary>
        public List<ViewInfo> LoadAllViews(Dictionary<string, HashSet<ElementId>> viewSheetSets, List<ElementId> selectedViewElementIds)
        {
            var viewInfos = new List<ViewInfo>();
            try
            {
                var viewCollector = new FilteredElementCollector(_document);
                // 3D views are dropped here, so Is3D below is false for each row this method
                // builds.
                var allViewsOrdered = viewCollector
                    .OfClass(typeof(Autodesk.Revit.DB.View))
                    .Cast<Autodesk.Revit.DB.View>()
                    .Where(v => v.ViewType != ViewType.ThreeD)
                    .Cast<Autodesk.Revit.DB.Element>()
                    .ToList();

                // Counts only views that pass the checks below, starting at 1; with five collected
                // views where the second is a template, PrintOrder runs 1 to 4.
                int viewIndex = 1;

                foreach (var viewElement in allViewsOrdered)
                {
                    if (viewElement is not Autodesk.Revit.DB.View view) continue;
                    if (view.IsTemplate) continue;

                    var viewSet = IsViewPrintable(view);
                    if (!viewSet) continue;

                    var viewSetsForView = viewSheetSets
                        .Where(kv => kv.Value.Contains(view.Id))
                        .Select(kv => kv.Key)
                        .ToList();

                    var viewInfo = new ViewInfo
                    {
                        Id = view.Id,
                        IsSelected = selectedViewElementIds.Contains(view.Id),
                        PrintOrder = viewIndex,
                        ViewType = GetViewTypeString(view),
                        SheetCollection = GetSheetCollectionName(view),
                        SheetNumber = GetSheetNumber(view),
                        CurrentRevision = GetCurrentRevision(view),
                        Name = view.Name,
                        IsSheet = view is ViewSheet,
                        Is3D = view.ViewType == ViewType.ThreeD,
                        SheetSets = viewSetsForView,
                        IsInAnyCollection = viewSetsForView.Any(),
                    };

                    viewInfos.Add(viewInfo);
                    viewIndex++;
                }

                // Returns a copy of the built list.
                return new List<ViewInfo>(viewInfos);
            }
            catch (Exception ex)
            {
                // On any failure the user sees a message and the rows built before the failure are
                // returned, possibly none.
                MessageBox.Show("Error loading views: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            return viewInfos;
        }

        /// <summary>
        /// Starts from a shallow copy of the stored rows, applies either the queued edits or the
        /// print-set selection reset, then narrows by the view-type flags, the not-in-collection
        /// flag and the search text, in that order.
        /// </summary>
        private List<ViewInfo> FilterViewsInternal()
        {
            // The copy shares the ViewInfo objects, so the selection reset below also changes the
            // stored rows and overwrites earlier picks on each call made while no edits are
            // queued.
            var filteredViews = new List<ViewInfo>(_allViews);
            var hasUpdates = _readyForUpdate.Any();
            if (hasUpdates)
            {
                foreach (var updatedView in _readyForUpdate)
                {
                    // Only queued rows whose Id is already present are swapped in, matched by Id,
                    // so later queued entries for the same view are applied after earlier ones.
                    if (filteredViews.Select(x => x.Id).Contains(updatedView.Id))
                    {
                        filteredViews.AddOrReplace(x => x.Id == updatedView.Id, updatedView);
                    }
                }
            }
            else if (!string.IsNullOrEmpty(_currentPrintSetName) && _currentPrintSetName != "<In-Session>")
            {
                // The "all sheets" mode selects every sheet and clears every non-sheet view; any
                // other set name selects exactly the rows whose SheetSets contain it.
                if (_currentPrintSetName.ToLower() == "all sheets")
                {
                    foreach (var item in filteredViews)
                    {
                        if (item.IsSheet)
                        {
                            item.IsSelected = true;
                        }
                        else
                        {
                            item.IsSelected = false;
                        }
                    }
                }
                else
                {
                    foreach (var item in filteredViews)
                    {
                        if (item.SheetSets.Contains(_currentPrintSetName))
                        {
                            item.IsSelected = true;
                        }
                        else
                        {
                            item.IsSelected = false;
                        }
                    }
                }
            }

            var result = new List<ViewInfo>();

            // The two type flags add separate groups: non-sheet 2D views, then sheets.
            if ((_viewFilterTypes & ViewFilterTypes.TwoDViews) == ViewFilterTypes.TwoDViews)
            {
                result.AddRange(filteredViews.Where(v => !v.IsSheet && !v.Is3D));
            }

            if ((_viewFilterTypes & ViewFilterTypes.Sheets) == ViewFilterTypes.Sheets)
            {
                result.AddRange(filteredViews.Where(v => v.IsSheet));
            }

            // When no type flag matched anything, the not-in-collection flag alone widens the base
            // back to all stored rows; without it the list becomes empty. Example:
            // SheetNotInCollections alone gives every row with no print set, while Sheets plus
            // that flag gives only sheets with no print set.
            if (result.Count == 0 && (_viewFilterTypes & ViewFilterTypes.SheetNotInCollections) == ViewFilterTypes.SheetNotInCollections)
            {
                filteredViews = new List<ViewInfo>(_allViews);
            }
            else
            {
                // Distinct compares ViewInfo by reference, since the class does not override
                // equality.
                filteredViews = [.. result.Distinct()];
            }

            if ((_viewFilterTypes & ViewFilterTypes.SheetNotInCollections) == ViewFilterTypes.SheetNotInCollections)
            {
                filteredViews = [.. filteredViews.Where(v => !v.IsInAnyCollection)];
            }

            // Null or whitespace text skips this step; otherwise matching is a case-insensitive
            // substring test on name, sheet number or view type label, so "sheet" matches every
            // sheet through its "Sheet" label.
            if (!string.IsNullOrWhiteSpace(txtSearch))
            {
                var search = txtSearch.ToLower();
                filteredViews = [.. filteredViews.Where(v =>
                    v.Name.ToLower().Contains(search) ||
                    v.SheetNumber.ToLower().Contains(search) ||
                    v.ViewType.ToLower().Contains(search))];
            }

            var qq = new List<ViewInfo>(filteredViews);

            return qq;
        }

        public void AddViewSet(List<ViewInfo> views, string viewSetName)
        {
            views.ForEach(x => AddViewSet(x, viewSetName));
        }
        /// <summary>
        /// Adds the name only once and refreshes IsInAnyCollection so the not-in-collection filter
        /// sees the change; the row need not be in the stored list.
        /// </summary>
        public void AddViewSet(ViewInfo view, string viewSetName)
        {
            if (!view.SheetSets.Contains(viewSetName))
            {
                view.SheetSets.Add(viewSetName);
            }
            view.IsInAnyCollection = view.SheetSets.Any();
        }

        public void UpdateViewSelectionState(List<ViewInfo> viewInfos, bool isSelected)
        {
            foreach (var viewInfo in viewInfos)
                UpdateViewSelectionState(viewInfo, isSelected);
        }
        /// <summary>
        /// Edits the passed row only when a stored row has the same Id, and the stored row itself
        /// changes only if it is that same object. For a named print set, deselecting removes the
        /// view from the set and selecting adds it once; for an empty name, "&lt;In-Session&gt;" or
        /// "all sheets" only IsSelected changes. Every accepted edit is queued, so repeated clicks
        /// queue the row again.
        /// </summary>
        public void UpdateViewSelectionState(ViewInfo viewInfo, bool isSelected)
        {
            var viewId = viewInfo.Id;
            var viewIf = _allViews.FirstOrDefault(v => v.Id == viewId);
            if (viewIf != null)
            {
                viewInfo.IsSelected = isSelected;
                if (!isSelected &&
                    !string.IsNullOrEmpty(_currentPrintSetName) &&
                    _currentPrintSetName != "<In-Session>" &&
                    _currentPrintSetName.ToLower() != "all sheets")
                {
                    viewInfo.SheetSets.Remove(_currentPrintSetName);
                }
                else if (isSelected &&
                    !string.IsNullOrEmpty(_currentPrintSetName) &&
                    _currentPrintSetName != "<In-Session>" &&
                    _currentPrintSetName.ToLower() != "all sheets")
                {
                    if (!viewInfo.SheetSets.Contains(_currentPrintSetName))
                    {
                        viewInfo.SheetSets.Add(_currentPrintSetName);
                    }
                }

                viewInfo.IsInAnyCollection = viewInfo.SheetSets.Any();
                _readyForUpdate.Add(viewInfo);
            }
        }
        /// <summary>
        /// Empties the edit queue, after which FilterViewsInternal goes back to resetting selection
        /// from the current print set.
        /// </summary>
        public void CleanTemp()
        {
            _readyForUpdate.Clear();
        }
        /// <summary>
        /// Reports queued edits, except that the "&lt;In-Session&gt;" set always reports none, even
        /// with a non-empty queue.
        /// </summary>
        public bool HasUpdates()
        {
            if (_currentPrintSetName == "<In-Session>")
            {
                return false;
            }
            return _readyForUpdate.Any();
        }

        /// <summary>
        /// Rejects browser, schedule, internal and undefined view types and templates; every other
        /// view type counts as printable.
        /// </summary>
        private bool IsViewPrintable(Autodesk.Revit.DB.View view)
        {
            if (view.ViewType == ViewType.ProjectBrowser ||
                view.ViewType == ViewType.SystemBrowser ||
                view.ViewType == ViewType.Schedule ||
                view.ViewType == ViewType.Internal ||
                view.ViewType == ViewType.Undefined)
            {
                return false;
            }

            if (view.IsTemplate)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Gives readable labels for seven view types and otherwise falls back to the enum name, so
        /// ViewType.Legend yields "Legend"; the search filter matches against this text.
        /// </summary>
        private string GetViewTypeString(Autodesk.Revit.DB.View view)
        {
            switch (view.ViewType)
            {
                case ViewType.FloorPlan:
                    return "Floor Plan";
                case ViewType.CeilingPlan:
                    return "Ceiling Plan";
                case ViewType.Elevation:
                    return "Elevation";
                case ViewType.ThreeD:
                    return "3D View";
                case ViewType.DrawingSheet:
                    return "Sheet";
                case ViewType.Section:
                    return "Section";
                case ViewType.Detail:
                    return "Detail View";
                default:
                    return view.ViewType.ToString();
            }
        }
        /// <summary>
        /// Non-sheet views get an empty number, so search never matches them by sheet number.
        /// </summary>
        private string GetSheetNumber(Autodesk.Revit.DB.View view)
        {
            if (view is ViewSheet sheet)
            {
                return sheet.SheetNumber;
            }
            return string.Empty;
        }

        private string GetSheetCollectionName(Autodesk.Revit.DB.View view)
        {
            return string.Empty;
        }

        private string GetCurrentRevision(Autodesk.Revit.DB.View view)
        {
            return string.Empty;
        }



        /// <summary>
        /// The name takes effect on the next filter call and on later selection edits.
        /// </summary>
        internal void SetCurrentPrintSetName(string selectedPrintSetName)
        {
            _currentPrintSetName = selectedPrintSetName;
        }

        internal string GetCurrentSetName()
        {
            return _currentPrintSetName;
        }

        /// <summary>
        /// Null or whitespace text turns the search step off.
        /// </summary>
        internal void SetSearchText(string text)
        {
            txtSearch = text;
        }

        internal void SetHideUnchecked(bool hideUnchecked)
        {
            _hideUnchecked = hideUnchecked;
        }

        internal bool GetHideUnchecked()
        {
            return _hideUnchecked;
        }

        internal void SetCurrentFilter(string currentFilter)
        {
            _currentFilter = currentFilter;
        }

        internal string GetCurrentFilter()
        {
            return _currentFilter;
        }

        /// <summary>
        /// Flags are combined bitwise and tested one by one in FilterViewsInternal.
        /// </summary>
        internal void SetViewFilterTypes(ViewFilterTypes viewFilterTypes)
        {
            _viewFilterTypes = viewFilterTypes;
        }

        /// <summary>
        /// One row of the selection list, where SheetSets holds the names of the print sets the
        /// view belongs to and IsInAnyCollection is refreshed from it wherever the handler changes
        /// that list.
        /// </summary>
        public class ViewInfo
        {
            public ElementId Id { get; set; }
            public bool IsSelected { get; set; }
            public int PrintOrder { get; set; }
            public string ViewType { get; set; }
            public string SheetCollection { get; set; }
            public string SheetNumber { get; set; }
            public string CurrentRevision { get; set; }
            public string Name { get; set; }
            public bool IsSheet { get; set; }
            public bool Is3D { get; set; }
            public bool IsInAnyCollection { get; set; }
            public List<string> SheetSets { get; set; } = [];
        }
    }
}
