/*
 * Holds one category and its chosen mode as a grid row; Name and Mode are the bound grid fields,
 * and BuiltInCategory is what gets stored in the settings lists.
 */
using Autodesk.Revit.DB;

namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class BuiltInCategoryExportMode
    {
        public BuiltInCategoryExportMode(Category category, SpatialElementElementMode mode)
        {
            this.Category = category;
            this.Mode = mode;
        }

        public Category Category { get; set; }

        public string Name
        {
            get
            {
                return this.Category.FullName();
            }
        }

        public BuiltInCategory BuiltInCategory
        {
            get
            {
                // Casts the category id's value to the enum; for built-in categories that value
                // matches the enum member.
                return (BuiltInCategory)this.Category.Id.Value;
            }
        }

        public SpatialElementElementMode Mode { get; set; }
    }
}
