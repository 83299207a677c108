/*
 * Defines the contract for a room-selection dialog. The dialog raises events such as
 * CalculateClicked or GridSelectionChanged, and the handling code reads and sets its state through
 * properties and update methods. Rooms appear as rows of RoomDataSource, added one at a time with
 * an index, and a selection comes back as a list of indices from GetSelectedRoomIndices. The group
 * dialogs receive an ISpatialElementsService, so the dialog itself works on groups only through
 * that service.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using DevExpress.XtraGrid.Views.Grid;
using Autodesk.Revit.DB;

namespace Valrefen.Revit {
	public interface IRoomSelectionView {
		DialogResult DialogResult { get; set; }
		Document Doc { get; }
		DataTable RoomDataSource { get; set; }
		GridView MainGridView { get; }
		bool CreateGroupButtonEnabled { get; set; }
		bool CalculateButtonEnabled { get; set; }
		bool GroupByModelSelectionButtonEnabled { get; set; }
		bool AssignToGroupButtonEnabled { get; set; }
		List<Element> SelectedRooms { get; set; }
		bool CombineMode { get; set; }
		List<RoomGroup> GroupsForCalculation { get; set; }
		bool PerformModelSelection { get; set; }

		DialogResult ShowDialog();
		void CloseForm();
		void ClearRoomDataSource();
		void AddRoomToDataSource(string name, string type, string description, string groups, int index, bool isSelected);
		void UpdateRoomGroupsColumn(int roomIndex, string groups);
		void BestFitColumns();
		List<int> GetSelectedRoomIndices();
		void ClearGridSelection();
		void UpdateGroupPanel(List<RoomGroup> groups, List<RoomGroup> filteredGroups);
		void UpdateSelectedGroupsCountLabel(int count, List<string> groupNames);
		void UpdateCalculateButtonStates();
		void ShowErrorMessage(string message, string title);
		void ShowWarningMessage(string message, string title);
		void ShowInfoMessage(string message, string title);
		DialogResult ShowCreateGroupDialog(List<SpatialElementInfo> selectedElements, ISpatialElementsService service);
		DialogResult ShowEditGroupDialog(RoomGroup group, Document doc, ISpatialElementsService roomGroupsHandler);

		event EventHandler CreateGroupClicked;
		event EventHandler CalculateClicked;
		event EventHandler GroupByLevelClicked;
		event EventHandler GroupByModelSelectionClicked;
		/// <summary>
		/// One statement declares five events, and each has its own subscribers.
		/// </summary>
		event EventHandler OkClicked, CloseClicked, GridSelectionChanged, FormLoad, FormClosed;
	}
}
