/*
 * A display and selection record for a Revit room, space or area, built from an element by
 * FromElement. It holds the name, id, type, a level and area description, the element's boundary
 * element, and the names of the groups it belongs to. RoomGroupsHandler matches the boundary
 * element id and edits GroupNames.
 */
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;

namespace Valrefen.Revit
{
    public class SpatialElementInfo : ISpatialElementInfo, IComparable<SpatialElementInfo>
    {
        public string Name { get; set; }
        public string Id { get; set; }
        public SpatialElementType ElementType { get; set; }
        public string Description { get; set; }
        public BoundaryElement BoundryElement { get; set; }
        /// <summary>
        /// Starts empty. RoomGroupsHandler adds, renames and removes entries in it.
        /// </summary>
        public List<string> GroupNames { get; set; } = new List<string>();
        public bool IsSelected { get; set; }
        /// <summary>
        /// Case-insensitive order by name. A null other sorts before this one.
        /// </summary>
        public int CompareTo(SpatialElementInfo other)
        {
            if (other == null) return 1;
            return string.Compare(Name, other.Name, StringComparison.OrdinalIgnoreCase);
        }
        /// <summary>
        /// Maps by category id: MEP spaces become Space, areas become Area, and every other
        /// category becomes Room. Expects element.Category to be non-null.
        /// </summary>
        private static SpatialElementType GetSpatialElementType(Autodesk.Revit.DB.Element element)
        {
            long categoryId = element.Category.Id.Value;
            if (categoryId == (long)BuiltInCategory.OST_MEPSpaces) return SpatialElementType.Space;
            if (categoryId == (long)BuiltInCategory.OST_Areas) return SpatialElementType.Area;
            return SpatialElementType.Room;
        }
        /// <summary>
        /// Builds text such as "Level: Level 1, Area: 216 sq ft" from the level's name and
        /// ROOM_AREA. The area is Revit's internal square feet formatted with F0, so 215.6 gives
        /// 216. Either part is left out when missing, when the area is zero, or when reading it
        /// throws.
        /// </summary>
        private static string GetElementDescription(Autodesk.Revit.DB.Element element)
        {
            string description = "";
            try
            {
                // ROOM_LEVEL_ID is tried first, and LEVEL_PARAM is the fallback for elements
                // without it.
                Parameter levelParam = element.get_Parameter(BuiltInParameter.ROOM_LEVEL_ID);
                if (levelParam == null)
                    levelParam = element.get_Parameter(BuiltInParameter.LEVEL_PARAM);
                if (levelParam != null && levelParam.AsElementId() != null)
                {
                    Autodesk.Revit.DB.Element level = element.Document.GetElement(levelParam.AsElementId());
                    if (level != null)
                        description = "Level: " + level.Name;
                }
            }
            catch
            {
            }
            try
            {
                Parameter areaParam = element.get_Parameter(BuiltInParameter.ROOM_AREA);
                if (areaParam == null)
                    return description;
                double area = areaParam.AsDouble();
                if (area > 0)
                {
                    if (!string.IsNullOrEmpty(description))
                        description += ", ";
                    // Reached only for a positive area, so a zero or negative value adds nothing
                    // to the description.
                    description += $"Area: {area:F0} sq ft";
                }
                return description;
            }
            catch
            {
            }
            return description;
        }
        /// <summary>
        /// A static delegate, so it can be passed straight to LINQ Select. Id is the element id's
        /// long value as a string. IsSelected starts false and GroupNames starts empty.
        /// </summary>
        public static Func<Autodesk.Revit.DB.Element, SpatialElementInfo> FromElement = element => new SpatialElementInfo
        {
            Name = element.Name,
            BoundryElement = BoundaryElement.Create(new ElementInfo(element)),
            Id = element.Id.Value.ToString(),
            ElementType = GetSpatialElementType(element),
            Description = GetElementDescription(element),
            IsSelected = false
        };
        public SpatialElementInfo()
        {
        }
    }
}
