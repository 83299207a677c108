/*
 * Mediates between a room selection view and a spatial elements service for batch calculations.
 * The constructor wires up the view's events, and Initialize loads the stored groups and fills the
 * grid. Each group edit calls the service, persists the groups with SaveGroupsToStorage and then
 * redraws through a view updater that shares the same view and service. Exceptions from these
 * actions are caught and shown as error dialogs. Each way of leaving the form sets its own
 * DialogResult: OK for Calculate, Yes for OK, Cancel for Close, and Retry when the user wants to
 * group by picking in the model.
 */
using Autodesk.Revit.UI;
using ElumTools.Revit.Commands.Calculate.BatchCalculator;
using Valrefen.Revit;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;

namespace ElumTools
{
    [SupportedOSPlatform("windows")]
    public class BatchCalculationManagerPresenter
    {
        #region Private Fields

        /// <summary>
        /// The view and the service are shared with the view updater, so both read and change the
        /// same group state.
        /// </summary>
        private readonly IRoomSelectionView _view;
        private readonly ISpatialElementsService _service;
        private readonly BatchCalculationManagerViewUpdater _viewUpdater;

        /// <summary>
        /// The fewest selected rows for Create Group to do anything; smaller selections are ignored
        /// without a message, matching the literal 2 the view updater uses to enable the button.
        /// </summary>
        public const int MinimumElementsForGrouping = 2;

        #endregion

        #region Constructor and Initialization

        /// <summary>
        /// Both dependencies are required, and a null throws before any event is attached, so no
        /// partly wired presenter is ever created.
        /// </summary>
        public BatchCalculationManagerPresenter(IRoomSelectionView view, ISpatialElementsService service)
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
            _viewUpdater = new BatchCalculationManagerViewUpdater(view, service);

            // Events are attached here, so button clicks on the view reach the handlers as soon as
            // the presenter exists, even before Initialize runs.
            AttachViewEvents();
        }

        /// <summary>
        /// Call after construction; stored groups are loaded before the grid is built so the group
        /// names column shows the saved assignments, and any failure is shown as a message instead
        /// of thrown.
        /// </summary>
        public void Initialize()
        {
            try
            {
                _service.LoadGroupsFromStorage();
                _viewUpdater.SetupRoomGrid();
                _viewUpdater.UpdateView();
            }
            catch (Exception ex)
            {
                _view.ShowErrorMessage($"Error initializing room selection: {ex.Message}", "Initialization Error");
            }
        }

        #endregion

        #region Public Methods - View Updates

        public void UpdateRoomGroupsColumn()
        {
            _viewUpdater.UpdateRoomGroupsColumn();
        }

        public void ShowCreateGroupDialog(List<SpatialElementInfo> selectedElements)
        {
            try
            {
                // Validation runs before the dialog opens; an invalid selection shows the
                // service's message, and nothing is saved.
                var validationResult = _service.ValidateGroupCreation(selectedElements);
                if (!validationResult.IsValid)
                {
                    _view.ShowWarningMessage(validationResult.ErrorMessage, "Validation Error");
                    return;
                }

                // Groups are saved and the view redrawn only when the dialog returns OK; any other
                // result leaves both untouched.
                if (_view.ShowCreateGroupDialog(selectedElements, _service) == DialogResult.OK)
                {
                    _service.SaveGroupsToStorage();
                    _viewUpdater.UpdateView();
                }
            }
            catch (Exception ex)
            {
                _view.ShowErrorMessage($"Error showing create group dialog: {ex.Message}", "Dialog Error");
            }
        }

        public void ShowEditGroupDialog(RoomGroup group)
        {
            try
            {
                if (_view.ShowEditGroupDialog(group, _view.Doc, _service) == DialogResult.OK)
                {
                    _service.SaveGroupsToStorage();
                    _viewUpdater.UpdateView();
                }
            }
            catch (Exception ex)
            {
                _view.ShowErrorMessage($"Error showing edit group dialog: {ex.Message}", "Dialog Error");
            }
        }

        public void RemoveGroup(string groupName)
        {
            try
            {
                // Remove, save and redraw happen in that order so storage and display agree; an
                // exception at any step skips the remaining steps and shows an error.
                _service.RemoveGroup(groupName);
                _service.SaveGroupsToStorage();
                _viewUpdater.UpdateView();
            }
            catch (Exception ex)
            {
                _view.ShowErrorMessage($"Error removing group: {ex.Message}", "Remove Group Error");
            }
        }

        public void RemoveGroup(RoomGroup group)
        {
            // A null group is ignored; otherwise removal goes through the name-based overload.
            if (group is null)
                return;

            RemoveGroup(group.Name);
        }

        public void SaveRoomGroupsToStorage()
        {
            try
            {
                _service.SaveGroupsToStorage();
            }
            catch (Exception ex)
            {
                _view.ShowErrorMessage($"Error saving groups: {ex.Message}", "Save Error");
            }
        }

        /// <summary>
        /// Unlike UpdateGroupPanel, this also asks the view to recompute its calculate button
        /// states.
        /// </summary>
        public void RefreshView()
        {
            _viewUpdater.UpdateView();
            _view.UpdateCalculateButtonStates();
        }

        public void UpdateGroupPanel()
        {
            _viewUpdater.UpdateView();
        }

        /// <summary>
        /// Adds the target group's name to every element that carries the source group's name,
        /// skipping elements that already have it so no name appears twice. For example, with rooms
        /// A and B in North and B also in South, copying North to South adds South only to A. The
        /// result is saved, but the view is not redrawn here.
        /// </summary>
        public void CopyGroupAssignments(RoomGroup sourceGroup, RoomGroup targetGroup)
        {
            try
            {
                if (sourceGroup is null || targetGroup is null)
                    return;

                var spatialElements = _service.SpatialElementsInfo;
                // The matches are collected into a list before any GroupNames collection is
                // changed.
                var assignedElements = spatialElements.Where(e => e.GroupNames.Contains(sourceGroup.Name)).ToList();

                foreach (var element in assignedElements)
                {
                    if (!element.GroupNames.Contains(targetGroup.Name))
                    {
                        element.GroupNames.Add(targetGroup.Name);
                    }
                }

                _service.SaveGroupsToStorage();
            }
            catch (Exception ex)
            {
                _view.ShowErrorMessage($"Error copying group assignments: {ex.Message}", "Copy Error");
            }
        }

        /// <summary>
        /// Called when a single group's Calculate flag is toggled; it refreshes the selected-count
        /// label and the calculate buttons.
        /// </summary>
        public void OnGroupCalculateStateChanged()
        {
            try
            {
                _viewUpdater.UpdateSelectedGroupsCount();
                _view.UpdateCalculateButtonStates();
            }
            catch (Exception ex)
            {
                _view.ShowErrorMessage($"Error updating group state: {ex.Message}", "Update Error");
            }
        }

        /// <summary>
        /// Sets the flag on every group and redraws; only the in-memory flags change, and they are
        /// written to storage when the dialog commits through OK.
        /// </summary>
        public void SetAllGroupsCalculateState(bool calculateState)
        {
            try
            {
                foreach (var group in _service.GetGroups())
                    group.Calculate = calculateState;
                _viewUpdater.UpdateView();
            }
            catch (Exception ex)
            {
                _view.ShowErrorMessage($"Error updating group calculation states: {ex.Message}", "Update Error");
            }
        }

        /// <summary>
        /// Runs the model selection workflow with this presenter, and returns its result to
        /// BatchCalculationsCommand, which treats null as a user cancellation.
        /// </summary>
        public BoundarySelectionResult ManageBoundarySelection(UIDocument uiDoc)
        {
            var workflow = new ModelSelectionWorkflow(_view, _service, this, uiDoc);
            return workflow.Execute();
        }

        #endregion

        #region Event Handling

        /// <summary>
        /// Each view event is routed to exactly one handler; none are detached in this class.
        /// </summary>
        private void AttachViewEvents()
        {
            _view.CreateGroupClicked += OnCreateGroupClicked;
            _view.CalculateClicked += OnCalculateClicked;
            _view.GroupByModelSelectionClicked += OnGroupByModelSelectionClicked;
            _view.OkClicked += OnOkClicked;
            _view.CloseClicked += OnCloseClicked;
            _view.GridSelectionChanged += OnGridSelectionChanged;
            _view.FormLoad += OnFormLoad;
        }

        private void OnCreateGroupClicked(object? sender, EventArgs e)
        {
            HandleCreateGroup();
        }

        private void OnCalculateClicked(object? sender, EventArgs e)
        {
            HandleCalculate();
        }

        private void OnGroupByModelSelectionClicked(object? sender, EventArgs e)
        {
            HandleGroupByModelSelection();
        }

        private void OnOkClicked(object? sender, EventArgs e)
        {
            CommitChangesAndClose();
        }

        /// <summary>
        /// Clearing the room selection means only the groups marked for calculation are passed on,
        /// and DialogResult Yes separates this exit from Calculate's OK.
        /// </summary>
        private void CommitChangesAndClose()
        {
            // Clear selected rooms as we work with groups now
            _view.SelectedRooms.Clear();
            _view.GroupsForCalculation = _service.GetGroupsForCalculation();
            _service.SaveGroupsToStorage();
            _view.DialogResult = DialogResult.Yes;
        }

        private void OnCloseClicked(object? sender, EventArgs e)
        {
            // Close sets Cancel and also closes the form explicitly.
            _view.DialogResult = DialogResult.Cancel;
            _view.CloseForm();
        }

        private void OnGridSelectionChanged(object? sender, EventArgs e)
        {
            // A change in grid selection only re-evaluates which buttons are enabled.
            _viewUpdater.UpdateButtonStates();
        }

        private void OnFormLoad(object? sender, EventArgs e)
        {
            _viewUpdater.UpdateView();
        }

        #endregion

        #region Command Handlers

        private void HandleCreateGroup()
        {
            try
            {
                // Fewer than MinimumElementsForGrouping selected rows, or no index list, returns
                // without any message.
                var selectedIndices = _view.GetSelectedRoomIndices();
                if (selectedIndices == null || selectedIndices.Count < MinimumElementsForGrouping)
                {
                    return;
                }

                var selectedElements = _service.GetSelectedSpatialElements(selectedIndices);
                var validationResult = _service.ValidateGroupCreation(selectedElements);

                if (!validationResult.IsValid)
                {
                    _view.ShowWarningMessage(validationResult.ErrorMessage, "Validation Error");
                    return;
                }

                // Get the current group count before creating
                int currentGroupCount = _service.GetGroups().Count();
                
                if (_view.ShowCreateGroupDialog(selectedElements, _service) == DialogResult.OK)
                {
                    _service.SaveGroupsToStorage();
                    
                    // Check if a new group was actually created and saved
                    var allGroups = _service.GetGroups().ToList();
                    if (allGroups.Count > currentGroupCount)
                    {
                        // Ensure the newest group is set as selected in the creation panel
                        var newestGroup = allGroups[allGroups.Count - 1];
                        
                        // Set the newest group as selected in the creation panel if it's a BatchCalculationsManagerForm
                        if (_view is BatchCalculationsManagerForm form)
                        {
                            // Only the concrete BatchCalculationsManagerForm can mark a group in
                            // its creation panel, so other view implementations skip this step.
                            form.AddGroupToCreationSelection(newestGroup.GroupId.ToString());
                        }
                    }
                    
                    _viewUpdater.UpdateRoomGroupsColumn();
                    _viewUpdater.UpdateView();
                    // The grid selection is cleared after the redraw so the next group starts from
                    // an empty selection.
                    _view.ClearGridSelection();
                }
            }
            catch (Exception ex)
            {
                _view.ShowErrorMessage($"Error creating group: {ex.Message}", "Create Group Error");
            }
        }

        /// <summary>
        /// Same hand-off as OK, except that nothing is saved and the dialog result is OK.
        /// </summary>
        private void HandleCalculate()
        {
            try
            {
                // Clear rooms and work with groups only
                _view.SelectedRooms.Clear();
                _view.GroupsForCalculation = _service.GetGroupsForCalculation();
                _view.DialogResult = DialogResult.OK;
            }
            catch (Exception ex)
            {
                _view.ShowErrorMessage($"Error processing calculation: {ex.Message}", "Calculate Error");
            }
        }

        private void HandleGroupByModelSelection()
        {
            // The flag is set before the form closes with Retry, so the code that showed the form
            // can tell this exit apart from the others.
            _view.PerformModelSelection = true;
            _view.DialogResult = DialogResult.Retry;
            _view.CloseForm();
        }

        #endregion
    }
}
