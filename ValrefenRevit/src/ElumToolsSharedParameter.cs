/*
 * Holds one parameter definition and formats it as a single tab-separated text row tagged PARAM.
 * The constructor only copies its arguments into the properties, and ToString builds the row,
 * using CategoriesToString to turn the category array into one column.
 */
using Autodesk.Revit.DB;
using System;
using System.Linq;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public class ElumToolsSharedParameter
    {
        public Guid Guid { get; set; }
        public string Name { get; set; }
        public string DataType { get; set; }
        public BuiltInCategory[] DataCategory { get; set; }
        public int GroupId { get; set; }
        public int Visible { get; set; }
        public string Description { get; set; }
        public int UserModifiable { get; set; }
        public int HideWhenNoValue { get; set; }

        public ElumToolsSharedParameter(
            Guid guid,
            string name,
            string dataType,
            BuiltInCategory[] dataCategory,
            int groupId,
            int visible,
            string description,
            int userModifiable,
            int hideWhenNoValue)
        {
            Guid = guid;
            Name = name;
            DataType = dataType;
            DataCategory = dataCategory;
            GroupId = groupId;
            Visible = visible;
            Description = description;
            UserModifiable = userModifiable;
            HideWhenNoValue = hideWhenNoValue;
        }

        /// <summary>
        /// Produces the category column of the row written by ToString.
        /// </summary>
        public static string CategoriesToString(BuiltInCategory[] categories)
        {
            // A null or empty array gives an empty string, so the column stays in place but blank.
            if (categories == null || categories.Length == 0)
                return "";
            // Each category is written as its underlying integer value, not its enum name, joined
            // by commas with no spaces.
            return string.Join(",", categories.Select(c => ((int)c).ToString()));
        }

        public override string ToString()
        {
            // The column order is fixed by this template. Guid uses its default format, which is
            // hyphenated and has no braces.
            return $"PARAM\t{Guid}\t{Name}\t{DataType}\t{CategoriesToString(DataCategory)}\t{GroupId}\t{Visible}\t{Description}\t{UserModifiable}\t{HideWhenNoValue}";
        }
    }
}
