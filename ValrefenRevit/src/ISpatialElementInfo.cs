/*
 * Carries a spatial element's name, string id, description and the names of its groups.
 */
using System.Collections.Generic;

namespace Valrefen.Revit {
	public interface ISpatialElementInfo {
		string Name { get; set; }
		string Id { get; set; }
		List<string> GroupNames { get; set; }
		string Description { get; set; }
	}
}
