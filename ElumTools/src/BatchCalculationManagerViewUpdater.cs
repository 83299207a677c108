/*
 * Pushes the service's spatial element and group state into the room selection view. SetupRoomGrid
 * builds the grid rows. UpdateView redraws the group name cells, the group panel, the button
 * states and the selected-group count, then refreshes the grid. Each row stores its position in
 * SpatialElementsInfo under "Index", so later updates find the matching element even when the
 * displayed rows appear in a different order.
 */
using DevExpress.XtraGrid.Views.Base;
using Valrefen.Revit;
using System;
using System.Linq;
using System.Runtime.Versioning;

namespace ElumTools
{
    public class BatchCalculationManagerViewUpdater
    {
        #region Private Fields

        private readonly IRoomSelectionView _view;
        private readonly ISpatialElementsService _service;

        #endregion

        #region Constructor

        /// <summary>
        /// Both dependencies are required; a null throws immediately.
        /// </summary>
        public BatchCalculationManagerViewUpdater(IRoomSelectionView view, ISpatialElementsService service)
        {
            if (view is null)
            {
                throw new ArgumentNullException(nameof(view));
            }

            if (service is null)
            {
                throw new ArgumentNullException(nameof(service));
            }

            _view = view;
            _service = service;
        }

        #endregion

        #region Public Methods

        public void SetupRoomGrid()
        {
            // With no element list the grid is left as it is; otherwise the data source is cleared
            // first so that repeated calls do not duplicate rows.
            if (_service.SpatialElementsInfo is null) return;

            _view.ClearRoomDataSource();

            var instanceList = _service.SpatialElementsInfo;
            // The loop counter becomes the row's Index, and group names are joined with ", ", so
            // ["North", "Level 1"] is shown as "North, Level 1".
            for (var i = 0; i <= instanceList.Count - 1; i++)
            {
                var info = _service.SpatialElementsInfo[i];
                _view.AddRoomToDataSource(
                    info.Name,
                    info.ElementType.ToString(),
                    info.Description,
                    string.Join(", ", info.GroupNames),
                    i,
                    info.IsSelected
                );
            }

            _view.BestFitColumns();
            RefreshCheckBoxColumn();
        }

        public void RefreshCheckBoxColumn()
        {
            if (_view.MainGridView is null) return;

            // Refresh the data source to apply the checkbox state
            _view.MainGridView.RefreshData();
        }

        public void UpdateView()
        {
            UpdateRoomGroupsColumn();
            UpdateGroupPanel();
            UpdateButtonStates();
            UpdateSelectedGroupsCount();
            RefreshCheckBoxColumn();
        }

        public void UpdateRoomGroupsColumn()
        {
            if (_service.SpatialElementsInfo is null) return;

            // Walks the displayed rows and maps each one through its Index cell; the bound check
            // skips stale rows, such as a row holding index 5 after the list has shrunk to 3
            // elements.
            for (int displayRowHandle = 0, loopTo = _view.MainGridView.RowCount - 1; displayRowHandle <= loopTo; displayRowHandle++)
            {
                var instanceID = (int)_view.MainGridView.GetRowCellValue(displayRowHandle, "Index");
                if (instanceID < _service.SpatialElementsInfo.Count)
                {
                    var roomInfo = _service.SpatialElementsInfo[instanceID];
                    var groupNames = string.Join(", ", roomInfo.GroupNames);
                    _view.UpdateRoomGroupsColumn(instanceID, groupNames);
                }
            }
        }

        public void UpdateGroupPanel()
        {
            var sortedGroups = _service.GetGroups().ToList();
            // The ordering comes from RoomGroup's own comparison; the second argument to
            // UpdateGroupPanel is passed as null.
            sortedGroups.Sort(); // Use the IComparable implementation
            _view.UpdateGroupPanel(sortedGroups, null);
        }

        #endregion

        #region State Updates

        public void UpdateButtonStates()
        {
            // Create needs at least two selected rows and Assign at least one, so a single
            // selected row enables Assign only; Calculate depends only on whether any group is
            // marked for calculation.
            var selectedCount = _view.GetSelectedRoomIndices().Count;
            _view.CreateGroupButtonEnabled = selectedCount >= 2;
            _view.AssignToGroupButtonEnabled = selectedCount > 0;

            // Calculate button is enabled if there are groups available for calculation
            var hasGroups = _service.GetGroupsForCalculation().Any();
            _view.CalculateButtonEnabled = hasGroups;
        }

        /// <summary>
        /// Updates the count label and applies the same calculate-button rule again, so UpdateView
        /// sets that button twice with the same result.
        /// </summary>
        public void UpdateSelectedGroupsCount()
        {
            var groupsForCalculation = _service.GetGroupsForCalculation();
            var calculationGroupsList = groupsForCalculation.Select(g => g.Name).ToList();

            _view.UpdateSelectedGroupsCountLabel(groupsForCalculation.Count, calculationGroupsList);

            // Update calculate button state
            _view.CalculateButtonEnabled = groupsForCalculation.Any();
        }

        #endregion
    }
}
