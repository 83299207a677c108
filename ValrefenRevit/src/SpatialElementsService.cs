/*
 * Builds an in-memory list of the model's spatial elements from a repository and manages named
 * room groups over that list, storing the groups through the project information object the
 * repository returns. The constructor fetches elements, wraps each in a BoundaryElement, converts
 * those into SpatialElementInfo records, hands the list to a RoomGroupsHandler and then loads any
 * stored groups. Group queries and edits are delegated to the handler. CreateGroup and
 * AddElementToGroup also add the group name to the matching SpatialElementInfo entries, and they
 * and SetGroupCalculationID then save the groups. Most methods log failures and return null, false
 * or an empty list instead of throwing; the constructor is the exception and rethrows.
 */
using System;
using System.Collections.Generic;

using Autodesk.Revit.DB;

using Valrefen.Core;

using System.Linq;
using System.Runtime.Versioning;
namespace Valrefen.Revit
{
    /// <summary>
    /// Marks the service as Windows-only for the platform compatibility analyzer, matching the
    /// Revit API it depends on.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class SpatialElementsService : ISpatialElementsService
    {
        /// <summary>
        /// Assigned only in the constructor and not rebuilt afterwards. The same list instance is
        /// passed to the RoomGroupsHandler, and group operations change its entries' GroupNames in
        /// place.
        /// </summary>
        private List<SpatialElementInfo> _spatialElementsInfo;
        /// <summary>
        /// Owns the group collection. Every group read, validation, rename, removal and persistence
        /// call goes through it.
        /// </summary>
        private RoomGroupsHandler _roomGroupsHandler;

        private Document _doc;
        /// <summary>
        /// Used both at construction and again by GetBoundriesById and the storage methods, so
        /// every later lookup re-queries it.
        /// </summary>
        private ISpatialElementRepository _repository;

        /// <summary>
        /// Initializes a new instance of the SpatialElementsService class.
        /// </summary>
        /// <param name="repository">Repository for spatial element operations.</param>
        /// <param name="doc">Revit document.</param>
        /// <exception cref="ArgumentNullException">Thrown when repository or doc is null.</exception>
        public SpatialElementsService(ISpatialElementRepository repository, Document doc)
        {
            // These checks sit outside the try, so an ArgumentNullException is logged once here
            // and not logged again by the outer catch.
            if (repository == null)
            {
                StringExtensions.Log("SpatialElementsService constructor: repository is null");
                throw new ArgumentNullException(nameof(repository), "ISpatialElementRepository cannot be null");
            }
            if (doc == null)
            {
                StringExtensions.Log("SpatialElementsService constructor: doc is null");
                throw new ArgumentNullException(nameof(doc), "Document cannot be null");
            }

            try
            {
                _repository = repository;
                _doc = doc;

                // A null result is treated as an empty model, and the service is still built with
                // no elements.
                var spatialElements = _repository.GetSpatialElements();
                if (spatialElements == null)
                {
                    StringExtensions.Log("SpatialElementsService constructor: GetSpatialElements returned null, using empty list");
                    spatialElements = new List<Autodesk.Revit.DB.Element>();
                }

                // Each element is wrapped on its own. If one fails, its Id is logged and it is
                // dropped, so a single bad element does not stop construction.
                var spatialBoundaries = spatialElements
                    .Where(x => x != null)
                    .Select(x => 
                    {
                        try { return BoundaryElement.Create(new ElementInfo(x)); }
                        catch (Exception ex) { ex.Log($"SpatialElementsService constructor: Exception creating BoundaryElement for element ID {x?.Id}"); return null; }
                    })
                    .Where(x => x != null)
                    .ToList();

                // Because the argument is a List<BoundaryElement>, this call binds to the internal
                // overload. That overload converts the boundaries directly and does not query the
                // repository again.
                _spatialElementsInfo = GetSpatialElementsInfo(spatialBoundaries);

                if (_spatialElementsInfo == null)
                {
                    StringExtensions.Log("SpatialElementsService constructor: GetSpatialElementsInfo returned null, using empty list");
                    _spatialElementsInfo = new List<SpatialElementInfo>();
                }

                // The handler must exist before loading, because LoadGroupsFromStorage returns
                // early when _roomGroupsHandler is null.
                _roomGroupsHandler = new RoomGroupsHandler(_spatialElementsInfo);

                // A failed load is logged and construction continues, so the service is still
                // usable with whatever groups the handler starts with.
                try
                {
                    LoadGroupsFromStorage();
                }
                catch (Exception ex)
                {
                    ex.Log("SpatialElementsService constructor: Exception loading groups from storage, continuing with empty groups");
                }
            }
            catch (Exception ex)
            {
                ex.Log("SpatialElementsService constructor: Exception during initialization");
                // Any other failure is logged and then rethrown with `throw;`, which keeps the
                // original stack trace for the caller.
                throw;
            }
        }

        /// <summary>
        /// Gets the list of all spatial elements in the model.
        /// </summary>
        public List<SpatialElementInfo> SpatialElementsInfo
        {
            // Returns the live list, not a copy, so changes made through this property affect what
            // the group methods search and tag.
            get
            {
                if (_spatialElementsInfo == null)
                {
                    StringExtensions.Log("SpatialElementsService.SpatialElementsInfo: _spatialElementsInfo is null, returning empty list");
                    return new List<SpatialElementInfo>();
                }
                return _spatialElementsInfo;
            }
        }

        /// <summary>
        /// Fetches the project information again on every call and passes it, together with the
        /// document, to the handler. A null project info means there is nothing to load; this is
        /// logged and is not treated as an error.
        /// </summary>
        public void LoadGroupsFromStorage()
        {
            if (_repository == null)
            {
                StringExtensions.Log("SpatialElementsService.LoadGroupsFromStorage: _repository is null, cannot load groups");
                return;
            }
            if (_doc == null)
            {
                StringExtensions.Log("SpatialElementsService.LoadGroupsFromStorage: _doc is null, cannot load groups");
                return;
            }
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log("SpatialElementsService.LoadGroupsFromStorage: _roomGroupsHandler is null, cannot load groups");
                return;
            }

            try
            {
                var projectInfo = _repository.GetProjectInfo(_doc);
                if (projectInfo != null)
                {
                    _roomGroupsHandler.LoadFromStorage(projectInfo, _doc);
                }
                else
                {
                    StringExtensions.Log("SpatialElementsService.LoadGroupsFromStorage: projectInfo is null, no groups to load");
                }
            }
            catch (Exception ex)
            {
                ex.Log("SpatialElementsService.LoadGroupsFromStorage: Exception loading groups from storage");
            }
        }

        /// <summary>
        /// Uses the same project-info lookup as LoadGroupsFromStorage. Errors are logged and not
        /// thrown, so the callers that save afterwards cannot tell whether the save succeeded.
        /// </summary>
        public void SaveGroupsToStorage()
        {
            if (_repository == null)
            {
                StringExtensions.Log("SpatialElementsService.SaveGroupsToStorage: _repository is null, cannot save groups");
                return;
            }
            if (_doc == null)
            {
                StringExtensions.Log("SpatialElementsService.SaveGroupsToStorage: _doc is null, cannot save groups");
                return;
            }
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log("SpatialElementsService.SaveGroupsToStorage: _roomGroupsHandler is null, cannot save groups");
                return;
            }

            try
            {
                var projectInfo = _repository.GetProjectInfo(_doc);
                if (projectInfo != null)
                {
                    _roomGroupsHandler.SaveToStorage(projectInfo);
                }
                else
                {
                    StringExtensions.Log("SpatialElementsService.SaveGroupsToStorage: projectInfo is null, cannot save groups");
                }
            }
            catch (Exception ex)
            {
                ex.Log("SpatialElementsService.SaveGroupsToStorage: Exception saving groups to storage");
            }
        }

        /// <summary>
        /// Applies the calculation ID to every group with this name and then saves all groups.
        /// </summary>
        public void SetGroupCalculationID(string name, string id)
        {
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log($"SpatialElementsService.SetGroupCalculationID: _roomGroupsHandler is null for group '{name}', cannot set calculation ID");
                return;
            }
            if (_roomGroupsHandler.Groups == null)
            {
                StringExtensions.Log($"SpatialElementsService.SetGroupCalculationID: Groups is null for group '{name}', cannot set calculation ID");
                return;
            }

            try
            {
                // Names are compared case-sensitively, with null treated as "", so a null name
                // matches groups whose Name is null or empty. ToList takes a snapshot before the
                // loop, so AssignCalculationId cannot change the sequence while it is being
                // iterated.
                foreach (var value in _roomGroupsHandler.Groups.Where(x => x != null && (x.Name ?? "") == (name ?? "")).ToList())
                {
                    // A failure on one group is logged and the loop moves on to the next matching
                    // group.
                    try { value.AssignCalculationId(id); }
                    catch (Exception ex) { ex.Log($"SpatialElementsService.SetGroupCalculationID: Exception assigning ID '{id}' to group '{name}'"); }
                }
                // Runs even when no group matched, so the current groups are written back
                // unchanged in that case.
                SaveGroupsToStorage();
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.SetGroupCalculationID: Exception for group '{name}', ID '{id}'");
            }
        }
        /// <summary>
        /// Returns the handler's RoomGroup, or null if any guard fails or an exception occurs. On
        /// success, the group name is also added to the GroupNames of each selected element in
        /// _spatialElementsInfo.
        /// </summary>
        public RoomGroup CreateGroup(string groupName, List<SpatialElementInfo> selectedElements, CalculationMode calculationMode, Valrefen.Helios.HR_DisplayComponent hrDisplayComponent, bool isIsolated = false)
        {
            if (string.IsNullOrEmpty(groupName))
            {
                StringExtensions.Log($"SpatialElementsService.CreateGroup: groupName is null or empty, cannot create group");
                return null;
            }
            if (selectedElements == null)
            {
                StringExtensions.Log($"SpatialElementsService.CreateGroup: selectedElements is null for group '{groupName}', cannot create group");
                return null;
            }
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log($"SpatialElementsService.CreateGroup: _roomGroupsHandler is null for group '{groupName}', cannot create group");
                return null;
            }
            if (_spatialElementsInfo == null)
            {
                StringExtensions.Log($"SpatialElementsService.CreateGroup: _spatialElementsInfo is null for group '{groupName}', cannot create group");
                return null;
            }

            try
            {
                // The handler is called first. If it throws, the outer catch returns null and no
                // element is tagged and nothing is saved.
                var result = _roomGroupsHandler.AssignGroup(groupName, selectedElements, calculationMode, hrDisplayComponent, isIsolated);

                // Elements are matched by their string Id. For example, if the selection has Ids
                // "101" and "205", only entries in _spatialElementsInfo whose Id is "101" or "205"
                // are tagged, even if they are different object instances from the ones passed in.
                var selectedIds = selectedElements.Where(x => x != null && x.Id != null).Select(xx => xx.Id).ToList();

                foreach (var element in _spatialElementsInfo.Where(x => x != null && x.Id != null && selectedIds.Contains(x.Id)).ToList())
                {
                    try
                    {
                        if (element.GroupNames == null)
                        {
                            element.GroupNames = new List<string>();
                        }
                        // GroupNames is a plain list, so if an element already lists this group
                        // name, the name is appended a second time.
                        element.GroupNames.Add(groupName);
                    }
                    catch (Exception ex) { ex.Log($"SpatialElementsService.CreateGroup: Exception adding group name '{groupName}' to element '{element.Id}'"); }
                }
                

                // Saves only after the handler call and the tagging, so the stored state includes
                // the new group.
                SaveGroupsToStorage();

                return result;
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.CreateGroup: Exception creating group '{groupName}'");
                return null;
            }
        }

        /// <summary>
        /// Only delegates to the handler. Unlike CreateGroup, it does not save and does not change
        /// any element's GroupNames.
        /// </summary>
        public void RemoveGroup(string groupName)
        {
            if (string.IsNullOrEmpty(groupName))
            {
                StringExtensions.Log("SpatialElementsService.RemoveGroup: groupName is null or empty, cannot remove group");
                return;
            }
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log($"SpatialElementsService.RemoveGroup: _roomGroupsHandler is null for group '{groupName}', cannot remove group");
                return;
            }

            try
            {
                _roomGroupsHandler.RemoveGroup(groupName);
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.RemoveGroup: Exception removing group '{groupName}'");
            }
        }

        /// <summary>
        /// Only delegates the rename to the handler. It does not save, and it leaves the old name
        /// in the elements' GroupNames.
        /// </summary>
        public void EditGroupName(string oldName, string newName)
        {
            if (string.IsNullOrEmpty(oldName) || string.IsNullOrEmpty(newName))
            {
                StringExtensions.Log($"SpatialElementsService.EditGroupName: oldName or newName is null or empty (old: '{oldName}', new: '{newName}'), cannot edit group");
                return;
            }
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log($"SpatialElementsService.EditGroupName: _roomGroupsHandler is null for group '{oldName}', cannot edit group");
                return;
            }

            try
            {
                _roomGroupsHandler.EditGroupName(oldName, newName);
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.EditGroupName: Exception editing group name from '{oldName}' to '{newName}'");
            }
        }

        // Business logic methods
        public (bool IsValid, string ErrorMessage) ValidateGroupCreation(List<SpatialElementInfo> selectedElements)
        {
            // A group needs at least two elements. For example, a selection of 1 fails, a
            // selection of 2 passes, and a null selection fails with the same message.
            if (selectedElements == null || selectedElements.Count < 2)
            {
                return (false, "Please select at least two spatial elements.");
            }
            return (true, string.Empty);
        }

        public (bool IsValid, string ErrorMessage) ValidateGroupName(string groupName)
        {
            // Whitespace-only names are rejected here, which is stricter than CheckIfNameIsValid,
            // since that method rejects only null or empty names.
            if (string.IsNullOrWhiteSpace(groupName))
            {
                return (false, "Group name cannot be empty.");
            }
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log($"SpatialElementsService.ValidateGroupName: _roomGroupsHandler is null for group '{groupName}', returning false");
                return (false, "Internal error: Room groups handler is not initialized.");
            }
            try
            {
                // A false result from the handler is reported to the user with the "already
                // exists" message.
                if (!_roomGroupsHandler.CheckIfNameIsValid(groupName))
                {
                    return (false, "A group with this name already exists.");
                }
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.ValidateGroupName: Exception validating group name '{groupName}'");
                return (false, "Error validating group name.");
            }
            return (true, string.Empty);
        }

        /// <summary>
        /// Returns a new list, so callers can change it without affecting the handler's collection.
        /// </summary>
        public List<RoomGroup> GetGroupsForCalculation()
        {
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log("SpatialElementsService.GetGroupsForCalculation: _roomGroupsHandler is null, returning empty list");
                return new List<RoomGroup>();
            }
            if (_roomGroupsHandler.Groups == null)
            {
                StringExtensions.Log("SpatialElementsService.GetGroupsForCalculation: Groups is null, returning empty list");
                return new List<RoomGroup>();
            }

            try
            {
                // A group qualifies only if Calculate is true and BoundaryElementsId has at least
                // one entry. A flagged group with no boundary IDs is skipped.
                return _roomGroupsHandler.Groups
                    .Where(x => x != null && x.Calculate && x.BoundaryElementsId != null && x.BoundaryElementsId.Any())
                    .ToList();
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.GetGroupsForCalculation: Exception getting groups for calculation");
                return new List<RoomGroup>();
            }
        }

        /// <summary>
        /// Indices are positions in _spatialElementsInfo, such as rows in a list shown to the user.
        /// </summary>
        public List<SpatialElementInfo> GetSelectedSpatialElements(List<int> indices)
        {
            if (indices == null || _spatialElementsInfo == null)
            {
                return new List<SpatialElementInfo>();
            }
            // Out-of-range indices are silently dropped, and repeated indices repeat the element.
            // For example, with 3 elements, indices [0, 5, -1, 0] return element 0 twice.
            return indices
                .Where(idx => idx >= 0 && idx < _spatialElementsInfo.Count)
                .Select(idx => _spatialElementsInfo[idx])
                .ToList();
        }

        public IEnumerable<RoomGroup> GetGroups()
        {
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log("SpatialElementsService.GetGroups: _roomGroupsHandler is null, returning empty list");
                return new List<RoomGroup>();
            }
            if (_roomGroupsHandler.Groups == null)
            {
                StringExtensions.Log("SpatialElementsService.GetGroups: Groups is null, returning empty list");
                return new List<RoomGroup>();
            }
            // Returns the handler's own collection, not a copy, unlike the other group queries.
            return _roomGroupsHandler.Groups;
        }

        /// <summary>
        /// Null or empty input, a missing handler, and any exception all return false, so false
        /// does not always mean the name is taken.
        /// </summary>
        public bool CheckIfNameIsValid(string inputName)
        {
            if (string.IsNullOrEmpty(inputName))
            {
                StringExtensions.Log("SpatialElementsService.CheckIfNameIsValid: inputName is null or empty, returning false");
                return false;
            }
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log($"SpatialElementsService.CheckIfNameIsValid: _roomGroupsHandler is null for input '{inputName}', returning false");
                return false;
            }
            try
            {
                return _roomGroupsHandler.CheckIfNameIsValid(inputName);
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.CheckIfNameIsValid: Exception checking name '{inputName}'");
                return false;
            }
        }

        public List<RoomGroup> GetGroupsWithName(string searchText)
        {
            if (string.IsNullOrEmpty(searchText))
            {
                StringExtensions.Log("SpatialElementsService.GetGroupsWithName: searchText is null or empty, returning empty list");
                return new List<RoomGroup>();
            }
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log($"SpatialElementsService.GetGroupsWithName: _roomGroupsHandler is null for search '{searchText}', returning empty list");
                return new List<RoomGroup>();
            }
            if (_roomGroupsHandler.Groups == null)
            {
                StringExtensions.Log($"SpatialElementsService.GetGroupsWithName: Groups is null for search '{searchText}', returning empty list");
                return new List<RoomGroup>();
            }

            try
            {
                // Matching is a case-insensitive substring search that lowercases both sides with
                // the current culture. For example, "kit" matches "Kitchen A" and "Small kitchen".
                string lowerSearchText = searchText.ToLower();
                return _roomGroupsHandler.Groups.
                    Where(g => g != null && g.Name != null && g.Name.ToLower().Contains(lowerSearchText))
                    .ToList();
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.GetGroupsWithName: Exception searching for groups with text '{searchText}'");
                return new List<RoomGroup>();
            }
        }

        /// <summary>
        /// Adds the group name to the chosen elements, passes the elements to the handler's
        /// AssignGroup, and then saves. Unlike CreateGroup, elements are matched by their Revit
        /// element Id value, not by the SpatialElementInfo string Id.
        /// </summary>
        public void AddElementToGroup(string name, List<SpatialElementInfo> elements, CalculationMode calculationMode, Valrefen.Helios.HR_DisplayComponent hR_DisplayComponent, bool isIsolated)
        {
            if (string.IsNullOrEmpty(name))
            {
                StringExtensions.Log($"SpatialElementsService.AddElementToGroup: name is null or empty, cannot add elements");
                return;
            }
            if (elements == null)
            {
                StringExtensions.Log($"SpatialElementsService.AddElementToGroup: elements list is null for group '{name}', cannot add elements");
                return;
            }
            if (_spatialElementsInfo == null)
            {
                StringExtensions.Log($"SpatialElementsService.AddElementToGroup: _spatialElementsInfo is null for group '{name}', cannot add elements");
                return;
            }
            if (_roomGroupsHandler == null)
            {
                StringExtensions.Log($"SpatialElementsService.AddElementToGroup: _roomGroupsHandler is null for group '{name}', cannot add elements");
                return;
            }

            try
            {
                var roomes = new List<long>();
                // Collects the Revit Id value of each element. Entries missing any link in the
                // BoundryElement chain are logged and skipped, so roomes can be shorter than
                // elements.
                foreach (var x in elements.Where(x => x != null))
                {
                    try
                    {
                        if (x.BoundryElement?.Element?.Element?.Id != null)
                        {
                            roomes.Add(x.BoundryElement.Element.Element.Id.Value);
                        }
                        else
                        {
                            StringExtensions.Log($"SpatialElementsService.AddElementToGroup: Element or nested property is null, skipping");
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"SpatialElementsService.AddElementToGroup: Exception getting element ID for group '{name}'");
                    }
                }

                foreach (var groupElementId in roomes)
                {
                    try
                    {
                        // This is a linear search that tags only the first entry with a matching
                        // Id value. With n selected elements and m known elements, it costs up to
                        // n times m comparisons.
                        var room = _spatialElementsInfo.FirstOrDefault(x => x != null && x.BoundryElement?.Element?.Element?.Id != null &&
                            x.BoundryElement.Element.Element.Id.Value == groupElementId);
                        
                        if (room != null)
                        {
                            if (room.GroupNames == null)
                            {
                                room.GroupNames = new List<string>();
                            }
                            // As in CreateGroup, a name that is already present is appended again.
                            room.GroupNames.Add(name);
                        }
                        else
                        {
                            StringExtensions.Log($"SpatialElementsService.AddElementToGroup: Element with ID '{groupElementId}' not found in _spatialElementsInfo for group '{name}'");
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"SpatialElementsService.AddElementToGroup: Exception updating element '{groupElementId}' for group '{name}'");
                    }
                }

                try
                {
                    // This runs after tagging. If it throws, the tags already added stay in place
                    // and the save below still runs.
                    _roomGroupsHandler.AssignGroup(name, elements, calculationMode, hR_DisplayComponent, isIsolated);
                }
                catch (Exception ex)
                {
                    ex.Log($"SpatialElementsService.AddElementToGroup: Exception assigning group '{name}'");
                }

                // The save runs whether or not the handler call succeeded.
                SaveGroupsToStorage();
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.AddElementToGroup: Exception adding elements to group '{name}'");
            }
        }

        // Filtering methods
        public IEnumerable<BoundaryElement> FilterValidBoundaries(IEnumerable<BoundaryElement> boundaries)
        {
            if (boundaries == null)
            {
                return new List<BoundaryElement>();
            }
            // The Where clause is deferred, so IsValidBoundary runs only when the result is
            // enumerated, and it runs again on each enumeration.
            return boundaries.Where(x => IsValidBoundary(x));
        }

        /// <summary>
        /// A boundary is valid when it is non-null and its Element is non-null. The wrapped Revit
        /// element inside it is not checked here.
        /// </summary>
        public bool IsValidBoundary(BoundaryElement boundary)
        {
            if (boundary == null)
            {
                return false;
            }
            if (boundary.Element == null)
            {
                return false; // BoundaryElement has Element property that needs to be set
            }
            return true;
        }

        /// <summary>
        /// Converts boundaries that already exist into info records in input order. Null
        /// boundaries, boundaries with no Revit element, and conversions that throw are logged and
        /// dropped, so the result can be shorter than the input.
        /// </summary>
        internal List<SpatialElementInfo> GetSpatialElementsInfo(List<BoundaryElement> boundries)
        {
            if (boundries == null)
            {
                StringExtensions.Log("SpatialElementsService.GetSpatialElementsInfo: boundries is null, returning empty list");
                return new List<SpatialElementInfo>();
            }

            try
            {
                return boundries.Where(x => x != null)
                    .Select(x =>
                    {
                        try
                        {
                            if (x.Element?.Element == null)
                            {
                                StringExtensions.Log($"SpatialElementsService.GetSpatialElementsInfo: Element or nested Element is null, skipping");
                                return null;
                            }
                            var info = new SpatialElementInfo();
                            // A null Revit name becomes an empty string, so Name is never null.
                            info.Name = x.Element.Element.Name ?? string.Empty;
                            if (x.Element.Element.Id == null)
                            {
                                StringExtensions.Log("SpatialElementsService.GetSpatialElementsInfo: Element ID is null, using empty string");
                                info.Id = string.Empty;
                            }
                            else
                            {
                                // The Id is the decimal text of the element Id's long value. For
                                // example, 123456 becomes "123456". CreateGroup matches on this
                                // string.
                                info.Id = x.Element.Element.Id.Value.ToString();
                            }
                            info.ElementType = GetSpatialElementType(x.Element.Element);
                            // Description is the runtime class name of the Revit element, not a
                            // user-facing label.
                            info.Description = x.Element.Element.GetType()?.Name ?? string.Empty;
                            info.BoundryElement = x; // Set BoundryElement to identify which element this info belongs to
                            return info;
                        }
                        catch (Exception ex)
                        {
                            ex.Log($"SpatialElementsService.GetSpatialElementsInfo: Exception creating SpatialElementInfo");
                            return null;
                        }
                    })
                    .Where(x => x != null)
                    .ToList();
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.GetSpatialElementsInfo: Exception processing boundaries");
                return new List<SpatialElementInfo>();
            }
        }

        /// <summary>
        /// Unlike the internal overload, this one uses the selected boundaries only for their Ids.
        /// It re-reads the matching elements through the repository and the document, and builds
        /// fresh BoundaryElement objects from them.
        /// </summary>
        public List<SpatialElementInfo> GetSpatialElementsInfo(IEnumerable<BoundaryElement> selectedBoundaries)
        {
            if (selectedBoundaries == null)
            {
                StringExtensions.Log("SpatialElementsService.GetSpatialElementsInfo: selectedBoundaries is null, returning empty list");
                return new List<SpatialElementInfo>();
            }

            try
            {
                // Boundaries without a full Element.Element.Id chain contribute no Id. If none are
                // left, an empty list is returned before the repository is queried.
                var boundryIds = selectedBoundaries
                    .Where(x => x?.Element?.Element?.Id != null) 
                    .Select(x => x.Element.Element.Id)
                    .ToList();

                if (!boundryIds.Any())
                {
                    StringExtensions.Log("SpatialElementsService.GetSpatialElementsInfo: No valid boundary IDs found, returning empty list");
                    return new List<SpatialElementInfo>();
                }

                // The result follows the repository's element order, not the order of the
                // selection. An Id selected twice yields only one entry.
                var boundries = GetBoundriesById(boundryIds);
                
                if (boundries == null)
                {
                    StringExtensions.Log("SpatialElementsService.GetSpatialElementsInfo: GetBoundriesById returned null, returning empty list");
                    return new List<SpatialElementInfo>();
                }

                // The conversion below is the same per-boundary logic as in the internal overload,
                // so the two produce info records in the same shape.
                return boundries.Where(x=>x!=null)
                    .Select(x =>
                    {
                        try
                        {
                            if (x.Element?.Element == null)
                            {
                                StringExtensions.Log($"SpatialElementsService.GetSpatialElementsInfo: Element or nested Element is null, skipping");
                                return null;
                            }
                            var info = new SpatialElementInfo();
                            info.Name = x.Element.Element.Name ?? string.Empty;
                            if (x.Element.Element.Id == null)
                            {
                                StringExtensions.Log("SpatialElementsService.GetSpatialElementsInfo: Element ID is null, using empty string");
                                info.Id = string.Empty;
                            }
                            else
                            {
                                info.Id = x.Element.Element.Id.Value.ToString();
                            }
                            info.ElementType = GetSpatialElementType(x.Element.Element);
                            info.Description = x.Element.Element.GetType()?.Name ?? string.Empty;
                            info.BoundryElement = x; // Set BoundryElement to identify which element this info belongs to
                            return info;
                        }
                        catch (Exception ex)
                        {
                            ex.Log($"SpatialElementsService.GetSpatialElementsInfo: Exception creating SpatialElementInfo");
                            return null;
                        }
                    })
                    .Where(x => x != null)
                    .ToList();
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.GetSpatialElementsInfo: Exception processing selected boundaries");
                return new List<SpatialElementInfo>();
            }
        }

        /// <summary>
        /// Falls back to Room when the element is null, its category or category Id is null, the
        /// category is not one of the three checked, or an exception occurs. Room is therefore also
        /// the result for anything unrecognized.
        /// </summary>
        private SpatialElementType GetSpatialElementType(Autodesk.Revit.DB.Element element)
        {
            if (element == null)
            {
                StringExtensions.Log("SpatialElementsService.GetSpatialElementType: element is null, returning Room as default");
                return SpatialElementType.Room;
            }

            try
            {
                if (element.Category?.Id == null)
                {
                    StringExtensions.Log("SpatialElementsService.GetSpatialElementType: Category or Id is null, returning Room as default");
                    return SpatialElementType.Room;
                }

                // Compares the category Id's long value against three fixed built-in category
                // values in turn. Any other value is logged and falls through to the Room default.
                var categoryId = element.Category.Id.Value;
                if (categoryId == -2003600L) // OST_MEPSpaces
                    return SpatialElementType.Space;
                if (categoryId == -2003200L) // OST_Areas
                    return SpatialElementType.Area;
                if (categoryId == -2000160L) // OST_Rooms
                    return SpatialElementType.Room;
                else
                {
                    StringExtensions.Log($"SpatialElementsService.GetSpatialElementType: Unknown category ID '{element.Category.Id.Value}', returning Room as default");
                    return SpatialElementType.Room;
                }
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.GetSpatialElementType: Exception determining spatial element type, returning Room as default");
                return SpatialElementType.Room;
            }
        }
        #region Repky Methods
        /// <summary>
        /// Returns a BoundaryElement for each repository element whose Id is in boundryIds. Each is
        /// rebuilt from the element that the document returns for that Id.
        /// </summary>
        private List<BoundaryElement> GetBoundriesById(IEnumerable<ElementId> boundryIds)
        {
            if (boundryIds == null)
            {
                StringExtensions.Log("SpatialElementsService.GetBoundriesById: boundryIds is null, returning empty list");
                return new List<BoundaryElement>();
            }
            if (_repository == null)
            {
                StringExtensions.Log("SpatialElementsService.GetBoundriesById: _repository is null, returning empty list");
                return new List<BoundaryElement>();
            }
            if (_doc == null)
            {
                StringExtensions.Log("SpatialElementsService.GetBoundriesById: _doc is null, returning empty list");
                return new List<BoundaryElement>();
            }

            try
            {
                // The repository is queried again on every call, so elements added to or removed
                // from the model since construction are taken into account.
                var allElements = _repository.GetSpatialElements();
                if (allElements == null)
                {
                    StringExtensions.Log("SpatialElementsService.GetBoundriesById: GetSpatialElements returned null, returning empty list");
                    return new List<BoundaryElement>();
                }

                // Null Ids are removed first. If none remain, an empty list is returned without
                // scanning the elements.
                var boundryIdsList = boundryIds.Where(x => x != null).ToList();

                if (!boundryIdsList.Any())
                {
                    StringExtensions.Log("SpatialElementsService.GetBoundriesById: No valid boundary IDs provided, returning empty list");
                    return new List<BoundaryElement>();
                }

                // Membership is tested with List.Contains, which uses ElementId equality and costs
                // a linear scan per element.
                return allElements.Where(x => x != null && x.Id != null && boundryIdsList.Contains(x.Id))
                    .Select(x =>
                    {
                        try
                        {
                            // The element is looked up again in the document by Id instead of
                            // wrapping x directly. A null lookup result is logged, and that entry
                            // is dropped.
                            var element = _doc.GetElement(x.Id);
                            if (element == null)
                            {
                                StringExtensions.Log($"SpatialElementsService.GetBoundriesById: GetElement returned null for ID '{x.Id}'");
                                return null;
                            }
                            // Creation failures are caught per element, so one failed element does
                            // not empty the whole result.
                            return BoundaryElement.Create(new ElementInfo(element));
                        }
                        catch (Exception ex)
                        {
                            ex.Log($"SpatialElementsService.GetBoundriesById: Exception creating BoundaryElement for ID '{x.Id}'");
                            return null;
                        }
                    })
                    .Where(x => x != null)
                    .ToList();
            }
            catch (Exception ex)
            {
                ex.Log($"SpatialElementsService.GetBoundriesById: Exception getting boundaries by IDs");
                return new List<BoundaryElement>();
            }
        }
        #endregion
    }
}
