/*
 * Describes a named material map: MaterialMapInfo entries keyed by string, import and export
 * switches, and whether the document's materials may be edited.
 */
using System.Collections.Generic;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.DB;
using Valrefen.Core;

namespace Valrefen.Revit {
	public interface IMaterialMap {
		Dictionary<string,MaterialMapInfo> Map { get; }
		string Name { get; }
		bool DocumentMaterialsAreEditable { get; }
		bool Export { get; set; }
		bool Import { get; set; }
	}
}
