/*
 * Manages named groups of spatial elements for calculation. Groups are loaded from and saved to
 * storage, created from selected SpatialElementInfo items with a CalculationMode and display
 * component, renamed or removed, and handed out for calculation. Validation methods return a
 * validity flag together with an error message, which a caller can check before CreateGroup.
 */
using Autodesk.Revit.DB.Electrical;
using Valrefen.Helios;
using System.Collections.Generic;
using System.Runtime.Versioning;

namespace Valrefen.Revit {
	/// <summary>
	/// Marks the interface as Windows-only, so the platform-compatibility analyzer warns wherever
	/// it is used from code not limited to Windows.
	/// </summary>
	[SupportedOSPlatform( "windows" )]
	public interface ISpatialElementsService {
		List<SpatialElementInfo> SpatialElementsInfo { get; }
		void LoadGroupsFromStorage();
		void SaveGroupsToStorage();
		/// <summary>
		/// isIsolated defaults to false, so a caller that leaves it out gets a group that is not
		/// isolated.
		/// </summary>
		RoomGroup CreateGroup(string groupName, List<SpatialElementInfo> selectedElements, CalculationMode calculationMode, HR_DisplayComponent hrDisplayComponent, bool isIsolated = false);
		void RemoveGroup(string groupName);
		void EditGroupName(string oldName, string newName);
		// Validation
		(bool IsValid, string ErrorMessage) ValidateGroupCreation(List<SpatialElementInfo> selectedElements);
		(bool IsValid, string ErrorMessage) ValidateGroupName(string groupName);
		// Calculation preparation
		List<RoomGroup> GetGroupsForCalculation();
		List<SpatialElementInfo> GetSelectedSpatialElements(List<int> indices);
		IEnumerable<RoomGroup> GetGroups();
		bool CheckIfNameIsValid(string inputName);
		IEnumerable<BoundaryElement> FilterValidBoundaries(IEnumerable<BoundaryElement> boundaries);
		bool IsValidBoundary(BoundaryElement boundary);
		List<SpatialElementInfo> GetSpatialElementsInfo(IEnumerable<BoundaryElement> selectedBoundaries);
	}
	/// <summary>
	/// Declares twelve members with the same signatures as ISpatialElementsService, without its
	/// three boundary methods. The two are unrelated types, so a class that implements one does not
	/// implement the other.
	/// </summary>
	public interface ISpatialElementsService1 {
		List<SpatialElementInfo> SpatialElementsInfo { get; }
		void EditGroupName(string oldName, string newName);
		void LoadGroupsFromStorage();
		void RemoveGroup(string groupName);
		void SaveGroupsToStorage();
		bool CheckIfNameIsValid(string inputName);
		RoomGroup CreateGroup(string groupName, List<SpatialElementInfo> selectedElements, CalculationMode calculationMode, HR_DisplayComponent hrDisplayComponent, bool isIsolated = false);
		IEnumerable<RoomGroup> GetGroups();
		List<RoomGroup> GetGroupsForCalculation();
		List<SpatialElementInfo> GetSelectedSpatialElements(List<int> indices);
		(bool IsValid, string ErrorMessage) ValidateGroupCreation(List<SpatialElementInfo> selectedElements);
		(bool IsValid, string ErrorMessage) ValidateGroupName(string groupName);
	}
}
