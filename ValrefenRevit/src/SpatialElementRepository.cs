/*
 * Gathers a Revit document's rooms, MEP spaces, areas and filled regions, wraps them as boundary
 * elements, and filters or validates element lists by spatial type. Every query reads the document
 * held in Doc, except the two methods that take a document argument.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Valrefen.Core;

namespace Valrefen.Revit
{
    /// <summary>
    /// Repository for spatial element operations that handles document-specific
    /// filtering and collection of spatial elements.
    /// </summary>
    public partial class SpatialElementRepository : ISpatialElementRepository
    {
        public Document Doc { get; private set; }
        public SpatialElementRepository(Document doc)
        {
            Doc = doc;
        }

        /// <summary>
        /// Keeps only SpatialElement instances from the list; a null list gives an empty list.
        /// </summary>
        List<SpatialElement> ISpatialElementRepository.GetSpatialElementsInfo(List<Element> elements)
        {
            return elements?.OfType<SpatialElement>().ToList() ?? new List<SpatialElement>();
        }

        /// <summary>
        /// The rooms, spaces, areas and filled regions of the document that make valid boundaries.
        /// </summary>
        public List<BoundaryElement> GetAllBoundaryElements(Document doc)
        {
            // Builds a new repository for the given document, so this instance's Doc is not used
            // here.
            return BoundaryElement.Create(new SpatialElementRepository(doc).GetSpatialElements().Select(e => new ElementInfo(e))).ToList();
        }

        /// <summary>
        /// Uses four separate collectors, each limited to element instances. The results are
        /// concatenated in the order rooms, spaces, areas, filled regions.
        /// </summary>
        public List<Autodesk.Revit.DB.Element> GetSpatialElements()
        {
            var elements = new List<Autodesk.Revit.DB.Element>();
            var spatialElementCollector = new FilteredElementCollector(Doc);
            spatialElementCollector.OfCategory(BuiltInCategory.OST_Rooms).WhereElementIsNotElementType();
            elements.AddRange(spatialElementCollector.ToElements());
            var spaceCollector = new FilteredElementCollector(Doc);
            spaceCollector.OfCategory(BuiltInCategory.OST_MEPSpaces).WhereElementIsNotElementType();
            elements.AddRange(spaceCollector.ToElements());
            var areaCollector = new FilteredElementCollector(Doc);
            areaCollector.OfCategory(BuiltInCategory.OST_Areas).WhereElementIsNotElementType();
            elements.AddRange(areaCollector.ToElements());
            var filledRegionCollector = new FilteredElementCollector(Doc);
            filledRegionCollector.OfClass(typeof(FilledRegion)).WhereElementIsNotElementType();
            elements.AddRange(filledRegionCollector.ToElements());
            return elements;
        }

        public Element GetProjectInfo(Document doc)
        {
            if (doc == null)
            {
                return null;
            }
            return doc.ProjectInformation;
        }

        /// <summary>
        /// Returns false for a null or empty list. Otherwise every element must be a room, MEP
        /// space or area, so a single filled region or other category makes the whole list invalid.
        /// </summary>
        public bool ValidateSpatialElements(List<Element> elements)
        {
            if (elements == null || elements.Count == 0)
            {
                return false;
            }
            foreach (var element in elements)
            {
                var categoryId = element.Category.Id.Value;
                if (categoryId != (long)BuiltInCategory.OST_Rooms && categoryId != (long)BuiltInCategory.OST_MEPSpaces && categoryId != (long)BuiltInCategory.OST_Areas)
                {
                    return false;
                }
            }
            return true;
        }
	}
}
