/*
 * Reads spatial elements, boundary elements and the project information element from a Revit
 * document, and checks whether a list of elements is valid.
 */
using Autodesk.Revit.DB;
using System.Collections.Generic;

namespace Valrefen.Revit {
	public interface ISpatialElementRepository {
		List<Element> GetSpatialElements();
		List<SpatialElement> GetSpatialElementsInfo(List<Element> elements);
		Element GetProjectInfo(Document doc);
		bool ValidateSpatialElements(List<Element> elements);
		public List<BoundaryElement> GetAllBoundaryElements(Document doc);
	}
}
