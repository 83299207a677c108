/*
 * Keeps a list of room groups alongside a list of spatial elements and persists the groups through
 * extensible storage on the project information element. Groups are matched by name, with a null
 * name compared as empty. Renaming and removing a group also edit each element's GroupNames,
 * assigning only records element ids on the group, and loading from storage rebuilds the element
 * names from each group's stored ids. Every method except the constructor wraps its work in
 * try/catch and logs; on failure it returns null, false or nothing.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Helios;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Color = System.Drawing.Color;

namespace Valrefen.Revit
{
    public class RoomGroupsHandler
    {
        /// <summary>
        /// The handler edits GroupNames on the elements in _spatialElements. Groups is public and
        /// may be replaced wholesale by LoadFromStorage.
        /// </summary>
        private List<SpatialElementInfo> _spatialElements; public List<RoomGroup> Groups = new();
        /// <summary>
        /// Ten colors, handed out round-robin by group count.
        /// </summary>
        private Color[] GroupColors = new Color[]
        {
            Color.MediumPurple,
            Color.Teal,
            Color.Orange,
            Color.ForestGreen,
            Color.SteelBlue,
            Color.Goldenrod,
            Color.Crimson,
            Color.SlateBlue,
            Color.DarkCyan,
            Color.DarkOrange
        };
        /// <summary>
        /// A null list becomes an empty one. A non-null list is kept by reference, so GroupNames
        /// edits made here are visible to whoever holds the same list.
        /// </summary>
        public RoomGroupsHandler(List<SpatialElementInfo> spatialElements)
        {
            if (spatialElements == null)
            {
                "RoomGroupsHandler constructor: spatialElements is null, initializing empty list".Log();
                _spatialElements = new List<SpatialElementInfo>();
            }
            else
            {
                _spatialElements = spatialElements;
            }
        }
        /// <summary>
        /// Creates the group when no group has this name, otherwise merges into the existing one.
        /// Returns the group, or null on null input or failure. Ids come from each element's
        /// BoundryElement chain, and elements whose chain is null are skipped. The elements' own
        /// GroupNames are not changed here.
        /// </summary>
        public RoomGroup AssignGroup(string groupName, List<SpatialElementInfo> spatialElements, CalculationMode calculationMode = CalculationMode.None, HR_DisplayComponent hrDisplayComponent = default(HR_DisplayComponent), bool calculateEachElementInIsolation = false)
        {
            if (spatialElements == null)
            {
                ("RoomGroupsHandler.AssignGroup: spatialElements is null for group '" + groupName + "', returning null").Log();
                return null;
            }

            if (Groups == null)
            {
                "RoomGroupsHandler.AssignGroup: Groups collection is null, initializing empty list".Log();
                Groups = new List<RoomGroup>();
            }

            try
            {
                // First match wins. Because null is compared as empty, a null groupName finds a
                // group named "".
                var group = Groups.FirstOrDefault(g => (g.Name ?? "") == (groupName ?? ""));
                if (group == null) // create new group
                {
                    try
                    {
                        var elementIds = new List<long>();
                        foreach (var el in spatialElements)
                        {
                            if (el?.BoundryElement?.Element?.Element?.Id != null)
                            {
                                // No duplicate check on this path; the update branch below does
                                // one.
                                elementIds.Add(el.BoundryElement.Element.Element.Id.Value);
                            }
                            else
                            {
                                ("RoomGroupsHandler.AssignGroup: Skipping spatial element with null navigation chain in group '" + groupName + "'").Log();
                            }
                        }

                        group = new RoomGroup()
                        {
                            Name = groupName,
                            Color = GroupColors[Groups.Count % GroupColors.Length],
                            IsIsolated = calculateEachElementInIsolation,
                            Calculate = true,
                            CalculationMode = calculationMode,
                            HR_DisplayComponent = hrDisplayComponent,
                            BoundaryElementsId = elementIds
                        };
                        Groups.Add(group);
                    }
                    catch (Exception ex)
                    {
                        ex.Log("RoomGroupsHandler.AssignGroup: Exception creating new group '" + groupName + "'");
                        // Add is the last step, so a failure while building the group leaves
                        // Groups unchanged.
                        return null;
                    }
                }
                else // update group
                {
                    // Mode and display component are overwritten with the arguments, including
                    // their defaults when omitted. Name, Color, IsIsolated and Calculate keep
                    // their values.
                    group.CalculationMode = calculationMode;
                    group.HR_DisplayComponent = hrDisplayComponent;

                    if (group.BoundaryElementsId == null)
                    {
                        ("RoomGroupsHandler.AssignGroup: BoundaryElementsId is null for group '" + groupName + "', initializing").Log();
                        group.BoundaryElementsId = new List<long>();
                    }


                    foreach (var spatialElement in spatialElements)
                    {
                        if (spatialElement?.BoundryElement?.Element?.Element?.Id == null)
                        {
                            "RoomGroupsHandler.AssignGroup: Skipping element with null navigation chain".Log();
                            continue;
                        }

                        try
                        {
                            ElementId elemId = spatialElement.BoundryElement.Element.Element.Id;
                            // Existing ids are kept and only unseen ones are appended, so repeated
                            // calls grow the set without duplicates.
                            if (!group.BoundaryElementsId.Any(x => x == elemId.Value))
                            {
                                group.BoundaryElementsId.Add(elemId.Value);
                            }
                        }
                        catch (Exception ex)
                        {
                            ex.Log("RoomGroupsHandler.AssignGroup: Exception adding element to group '" + groupName + "'");
                        }
                    }
                }

                return group;
            }
            catch (Exception ex)
            {
                ex.Log("RoomGroupsHandler.AssignGroup: Exception assigning group '" + groupName + "'");
                return null;
            }
        }
        /// <summary>
        /// Removes only the first group with this name, then takes the name out of every spatial
        /// element's GroupNames. List.Remove drops one occurrence per element. A name that matches
        /// no group is only logged.
        /// </summary>
        public void RemoveGroup(string groupName)
        {
            if (Groups == null)
            {
                ("RoomGroupsHandler.RemoveGroup: Groups collection is null for group '" + groupName + "'").Log();
                return;
            }

            try
            {
                var group = Groups.FirstOrDefault(g => (g.Name ?? "") == (groupName ?? ""));
                if (group != null)
                {
                    Groups.Remove(group);

                    if (_spatialElements == null)
                    {
                        "RoomGroupsHandler.RemoveGroup: _spatialElements is null, cannot update group names".Log();
                        return;
                    }

                    foreach (var element in _spatialElements)
                    {
                        if (element?.GroupNames != null)
                        {
                            try
                            {
                                element.GroupNames.Remove(groupName);
                            }
                            catch (Exception ex)
                            {
                                ex.Log("RoomGroupsHandler.RemoveGroup: Exception removing group name '" + groupName + "' from spatial element");
                            }
                        }
                    }
                }
                else
                {
                    ("RoomGroupsHandler.RemoveGroup: Group '" + groupName + "' not found").Log();
                }
            }
            catch (Exception ex)
            {
                ex.Log("RoomGroupsHandler.RemoveGroup: Exception removing group '" + groupName + "'");
            }
        }
        /// <summary>
        /// Renames the first group matching oldName and updates the element-side names. newName is
        /// not compared with existing names here; CheckIfNameIsValid is the separate check for
        /// that.
        /// </summary>
        public void EditGroupName(string oldName, string newName)
        {
            if (Groups == null)
            {
                ($"RoomGroupsHandler.EditGroupName: Groups collection is null, cannot rename '{oldName}' to '{newName}'").Log();
                return;
            }

            try
            {
                var group = Groups.FirstOrDefault(g => (g.Name ?? "") == (oldName ?? ""));
                if (group != null)
                {
                    group.Name = newName;

                    if (_spatialElements == null)
                    {
                        "RoomGroupsHandler.EditGroupName: _spatialElements is null, cannot update group names".Log();
                        return;
                    }

                    foreach (var element in _spatialElements)
                    {
                        if (element?.GroupNames == null)
                        {
                            "RoomGroupsHandler.EditGroupName: Skipping spatial element with null GroupNames".Log();
                            continue;
                        }

                        try
                        {
                            // Remove then Add moves the renamed entry to the end of the element's
                            // list. For example, ["A","B"] with A renamed to C becomes ["B","C"].
                            if (element.GroupNames.Contains(oldName))
                            {
                                element.GroupNames.Remove(oldName);
                                element.GroupNames.Add(newName);
                            }
                        }
                        catch (Exception ex)
                        {
                            ex.Log($"RoomGroupsHandler.EditGroupName: Exception updating group name from '{oldName}' to '{newName}' for spatial element");
                        }
                    }
                }
                else
                {
                    ("RoomGroupsHandler.EditGroupName: Group '" + oldName + "' not found").Log();
                }
            }
            catch (Exception ex)
            {
                ex.Log($"RoomGroupsHandler.EditGroupName: Exception renaming group from '{oldName}' to '{newName}'");
            }
        }
        /// <summary>
        /// Writes the whole Groups list at once through ExtensibleStorage.set_CalculationSets.
        /// Nothing is written when projectInfo or Groups is null.
        /// </summary>
        public void SaveToStorage(Element projectInfo)
        {
            if (projectInfo == null)
            {
                "RoomGroupsHandler.SaveToStorage: projectInfo is null, cannot save groups".Log();
                return;
            }

            if (Groups == null)
            {
                "RoomGroupsHandler.SaveToStorage: Groups collection is null, cannot save".Log();
                return;
            }

            try
            {
                ExtensibleStorage.set_CalculationSets(projectInfo, Groups);
            }
            catch (Exception ex)
            {
                ex.Log($"RoomGroupsHandler.SaveToStorage: Exception saving {Groups.Count} groups to storage");
            }
        }
        /// <summary>
        /// Loads stored groups only when none are in memory, then adds each group's name to the
        /// GroupNames of every spatial element whose boundary element id matches a stored id. The
        /// spatial element list must be filled before this call for any names to be attached. doc
        /// is not used in the body.
        /// </summary>
        public void LoadFromStorage(Element projectInfo, Document doc)
        {
            if (projectInfo == null)
            {
                "RoomGroupsHandler.LoadFromStorage: projectInfo is null, cannot load groups".Log();
                return;
            }

            if (_spatialElements == null)
            {
                "RoomGroupsHandler.LoadFromStorage: _spatialElements is null, initializing empty list".Log();
                _spatialElements = new List<SpatialElementInfo>();
            }

            try
            {
                // A non-empty in-memory list takes precedence over storage, so a second call, or a
                // call after AssignGroup, changes nothing.
                if (Groups != null && Groups.Any())
                {
                    "RoomGroupsHandler.LoadFromStorage: Groups already loaded, skipping".Log();
                    return;
                }

                var storedGroups = ExtensibleStorage.get_CalculationSets(projectInfo);
                if (storedGroups == null)
                {
                    "RoomGroupsHandler.LoadFromStorage: No stored groups found in extensible storage".Log();
                    return;
                }

                // Groups becomes the stored list itself. Null entries and groups without ids stay
                // in it and are only skipped below.
                Groups = storedGroups;
                foreach (var group in Groups)
                {
                    if (group == null)
                    {
                        "RoomGroupsHandler.LoadFromStorage: Skipping null group".Log();
                        continue;
                    }

                    if (group.BoundaryElementsId == null)
                    {
                        ("RoomGroupsHandler.LoadFromStorage: BoundaryElementsId is null for group '" + group.Name + "', skipping").Log();
                        continue;
                    }

                    try
                    {
                        var boundaryElementIds = group.GetBoundaryElementsId();
                        if (boundaryElementIds == null)
                        {
                            ("RoomGroupsHandler.LoadFromStorage: GetBoundaryElementsId returned null for group '" + group.Name + "', skipping").Log();
                            continue;
                        }

                        // boundaryElementIds is built one-to-one from BoundaryElementsId, so both
                        // have the same count and index i refers to the same id.
                        for (int i = 0; i < group.BoundaryElementsId.Count; i++)
                        {
                            try
                            {
                                var idx = boundaryElementIds[i];
                                // Ids are only skipped when no spatial elements are loaded at all.
                                if (_spatialElements.Count > 0)
                                {
                                    // Compares the stored id with each element's boundary element
                                    // id. Ids with no match are logged and attach no name.
                                    var spatialElement = _spatialElements.FirstOrDefault(x => x?.BoundryElement?.Element?.Element?.Id != null && x.BoundryElement.Element.Element.Id == idx);
                                    if (spatialElement != null)
                                    {
                                        if (spatialElement.GroupNames == null)
                                        {
                                            "RoomGroupsHandler.LoadFromStorage: GroupNames is null for spatial element, initializing".Log();
                                            spatialElement.GroupNames = new List<string>();
                                        }

                                        // The Contains check keeps each group name once per
                                        // element, even if the same id is stored twice.
                                        if (!spatialElement.GroupNames.Contains(group.Name))
                                        {
                                            spatialElement.GroupNames.Add(group.Name);
                                        }
                                    }
                                    else
                                    {
                                        ($"RoomGroupsHandler.LoadFromStorage: Could not find spatial element with ID {idx} for group '{group.Name}'").Log();
                                    }
                                }
                                else
                                {
                                    ($"RoomGroupsHandler.LoadFromStorage: No spatial elements loaded for index {i} of group '{group.Name}'").Log();
                                }
                            }
                            catch (Exception ex)
                            {
                                ex.Log($"RoomGroupsHandler.LoadFromStorage: Exception processing boundary element at index {i} for group '{group.Name}'");
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.Log("RoomGroupsHandler.LoadFromStorage: Exception processing group '" + group.Name + "'");
                    }
                }
            }
            catch (Exception ex)
            {
                ex.Log("RoomGroupsHandler.LoadFromStorage: Exception loading groups from storage");
            }
        }
        /// <summary>
        /// Returns true when no non-null group already has exactly this name. The comparison is
        /// ordinal and case-sensitive, so "Zone" and "zone" can both exist. An exception returns
        /// false.
        /// </summary>
        public bool CheckIfNameIsValid(string groupName)
        {
            if (Groups == null)
            {
                "RoomGroupsHandler.CheckIfNameIsValid: Groups collection is null, returning true (name is valid)".Log();
                return true; // If no groups, name is valid
            }

            try
            {
                return !Groups.Where(x => x != null).Select(x => x.Name).Contains(groupName);
            }
            catch (Exception ex)
            {
                ex.Log("RoomGroupsHandler.CheckIfNameIsValid: Exception checking if name '" + groupName + "' is valid, returning false");
                return false;
            }
        }
    }
}
