/*
 * Shows rooms and spaces in a multi-select grid bound to a DataTable, with a right-hand panel of
 * group cards and a bottom row of buttons, and leaves the decisions to the presenter. Button
 * clicks, grid selection changes, load and close are re-raised as the view's own events, with the
 * form as sender. The presenter fills the table row by row, reads selections back through the
 * Index column, and rebuilds the card panel. The cards report batch-box changes through
 * OnCardBatchSelectionChanged, which refreshes GroupsForCalculation from the service and then the
 * Calculate button state.
 */
using System.Data;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid;
using Valrefen.Revit;

namespace ElumTools;

/// <summary>
/// The calculation sets window: the project's rooms and spaces in a grid, a card for each group beside
/// it, and the buttons the presenter listens to.
/// </summary>
[SupportedOSPlatform("windows")]
public class BatchCalculationsManagerForm : Form, IRoomSelectionView
{
    /// <summary>
    /// Added first to Controls, so its Fill docking takes the space left over after the right-hand
    /// group panel and the bottom label and button row are placed.
    /// </summary>
    readonly GridControl grdRooms = new() { Dock = DockStyle.Fill };
    readonly GridView gridViewRooms = new();
    readonly PanelControl groupPanel = new() { Dock = DockStyle.Right, Width = 340, AutoScroll = true };
    /// <summary>
    /// With RightToLeft flow, the first button added, Close, sits at the far right and the others
    /// follow leftward.
    /// </summary>
    readonly FlowLayoutPanel buttons = new() { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };
    readonly Label lblSelectedGroups = new() { Dock = DockStyle.Bottom, Height = 20 };
    readonly SimpleButton btnCreateGroup = new() { Text = "Create Group" }, btnGroupByLevel = new() { Text = "Group by Level" },
        btnGroupByModelSelection = new() { Text = "Select in Model" }, btnAssignToGroup = new() { Text = "Assign to Group" },
        btnClose = new() { Text = "Close", DialogResult = DialogResult.Cancel };
    internal readonly SimpleButton btnCalculate = new() { Text = "Calculate" };
    readonly SpatialElementsService Service;
    readonly SpatialElementRepository Repository;
    /// <summary>
    /// Ids of newly created groups, kept in the order they were added; it is a List, so a repeated
    /// id is stored again.
    /// </summary>
    readonly List<string> CreationSelection = new();
    /// <summary>
    /// One tooltip controller handed to every group card, so all cards share it.
    /// </summary>
    readonly DevExpress.Utils.ToolTipController toolTipController = new();

    public BatchCalculationsManagerForm(UIDocument uiDoc, SpatialElementRepository repository, SpatialElementsService service)
    {
        Doc = uiDoc.Document;
        Repository = repository;
        Service = service;
        Text = "Calculation Sets";
        Size = new System.Drawing.Size(1000, 600);
        // AddRoomToDataSource fills columns by position, so the four text columns must come before
        // the int Index and bool Selected columns.
        RoomDataSource = new DataTable();
        foreach (var column in new[] { "Name", "Type", "Description", "Groups" }) RoomDataSource.Columns.Add(column);
        RoomDataSource.Columns.Add("Index", typeof(int));
        RoomDataSource.Columns.Add("Selected", typeof(bool));
        grdRooms.MainView = gridViewRooms;
        gridViewRooms.OptionsSelection.MultiSelect = true;
        grdRooms.DataSource = RoomDataSource;
        buttons.Controls.AddRange(new Control[] { btnClose, btnCalculate, btnAssignToGroup, btnGroupByModelSelection, btnGroupByLevel, btnCreateGroup });
        Controls.AddRange(new Control[] { grdRooms, groupPanel, lblSelectedGroups, buttons });
        // Escape triggers the Close button, and its Cancel DialogResult ends a modal showing of
        // the form.
        CancelButton = btnClose;
        // Each handler re-raises the click with the form as sender; the null-conditional call does
        // nothing when no one has subscribed.
        btnCreateGroup.Click += (s, e) => CreateGroupClicked?.Invoke(this, e);
        btnCalculate.Click += (s, e) => CalculateClicked?.Invoke(this, e);
        btnGroupByLevel.Click += (s, e) => GroupByLevelClicked?.Invoke(this, e);
        btnGroupByModelSelection.Click += (s, e) => GroupByModelSelectionClicked?.Invoke(this, e);
        btnClose.Click += (s, e) => CloseClicked?.Invoke(this, e);
        gridViewRooms.SelectionChanged += (s, e) => GridSelectionChanged?.Invoke(this, e);
        Load += (s, e) => FormLoad?.Invoke(this, e);
        // The base prefix is needed because the new FormClosed event below hides Form.FormClosed,
        // and the base event is relayed through the hiding one.
        base.FormClosed += (s, e) => FormClosed?.Invoke(this, e);
    }

    public BatchCalculationManagerPresenter Presenter { get; set; }
    public Document Doc { get; }
    public DataTable RoomDataSource { get; set; }
    public GridView MainGridView => gridViewRooms;
    public bool CreateGroupButtonEnabled { get => btnCreateGroup.Enabled; set => btnCreateGroup.Enabled = value; }
    public bool CalculateButtonEnabled { get => btnCalculate.Enabled; set => btnCalculate.Enabled = value; }
    public bool GroupByModelSelectionButtonEnabled { get => btnGroupByModelSelection.Enabled; set => btnGroupByModelSelection.Enabled = value; }
    public bool AssignToGroupButtonEnabled { get => btnAssignToGroup.Enabled; set => btnAssignToGroup.Enabled = value; }
    public List<Element> SelectedRooms { get; set; } = new();
    public bool CombineMode { get; set; }
    public List<RoomGroup> GroupsForCalculation { get; set; } = new();
    public bool PerformModelSelection { get; set; }

    public event EventHandler CreateGroupClicked, CalculateClicked, GroupByLevelClicked, GroupByModelSelectionClicked;
    public event EventHandler OkClicked, CloseClicked, GridSelectionChanged, FormLoad;
    public new event EventHandler FormClosed;

    public void CloseForm() => Close();
    public void ClearRoomDataSource() => RoomDataSource.Rows.Clear();
    public void AddRoomToDataSource(string name, string type, string description, string groups, int index, bool isSelected) =>
        RoomDataSource.Rows.Add(name, type, description, groups, index, isSelected);
    /// <summary>
    /// Every row whose Index equals roomIndex gets the new text, so duplicate indices all change
    /// and an unknown index changes nothing; ToList gathers the matches before any write.
    /// </summary>
    public void UpdateRoomGroupsColumn(int roomIndex, string groups) =>
        RoomDataSource.Rows.Cast<DataRow>().Where(r => (int)r["Index"] == roomIndex).ToList().ForEach(r => r["Groups"] = groups);
    public void BestFitColumns() => gridViewRooms.BestFitColumns();
    /// <summary>
    /// Grid row handles follow the view's sorting and filtering, so each selected handle is mapped
    /// to the value in its Index column, the index that was passed to AddRoomToDataSource.
    /// </summary>
    public List<int> GetSelectedRoomIndices() => gridViewRooms.GetSelectedRows().Select(row => (int)gridViewRooms.GetRowCellValue(row, "Index")).ToList();
    public void ClearGridSelection() => gridViewRooms.ClearSelection();

    /// <summary>
    /// Each card is handed whatever Presenter holds at call time, along with the shared grid view,
    /// panel and tooltip controller.
    /// </summary>
    public void UpdateGroupPanel(List<RoomGroup> groups, List<RoomGroup> filteredGroups)
    {
        // Old cards are removed first; a null filteredGroups shows all groups, but an empty
        // filtered list leaves the panel empty.
        groupPanel.Controls.Clear();
        foreach (var group in filteredGroups ?? groups)
            groupPanel.Controls.Add(new RoomGroupPanelCard(group, Doc, Service, Repository, gridViewRooms, groupPanel, Presenter, toolTipController) { Dock = DockStyle.Top });
    }

    /// <summary>
    /// For count 2 and names A and B the label reads "2 selected: A, B".
    /// </summary>
    public void UpdateSelectedGroupsCountLabel(int count, List<string> groupNames) =>
        lblSelectedGroups.Text = $"{count} selected: {string.Join(", ", groupNames)}";
    public void UpdateCalculateButtonStates() => btnCalculate.Enabled = GroupsForCalculation.Any();
    public void ShowErrorMessage(string message, string title) => MessageBox.Show(this, message, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
    public void ShowWarningMessage(string message, string title) => MessageBox.Show(this, message, title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
    public void ShowInfoMessage(string message, string title) => MessageBox.Show(this, message, title, MessageBoxButtons.OK, MessageBoxIcon.Information);

    public DialogResult ShowCreateGroupDialog(List<SpatialElementInfo> selectedElements, ISpatialElementsService service)
    {
        // The using declaration disposes the dialog once the modal call returns; the form is set
        // as its owner.
        using var dialog = new EditGroupDialog(selectedElements, service);
        return dialog.ShowDialog(this);
    }

    public DialogResult ShowEditGroupDialog(RoomGroup group, Document doc, ISpatialElementsService roomGroupsHandler)
    {
        using var dialog = new EditGroupDialog(group, doc, roomGroupsHandler);
        return dialog.ShowDialog(this);
    }

    /// <summary>
    /// A card's batch box changed: the group joins or leaves the groups to calculate.
    /// </summary>
    public void OnCardBatchSelectionChanged(string groupId, bool selected)
    {
        GroupsForCalculation = Service.GetGroupsForCalculation();
        UpdateCalculateButtonStates();
    }

    /// <summary>
    /// Marks a newly created group as chosen for the next calculation.
    /// </summary>
    public void AddGroupToCreationSelection(string groupId) => CreationSelection.Add(groupId);
}
