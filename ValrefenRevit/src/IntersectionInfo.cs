/*
 * Exposes an intersection's position, normal, projection direction, element unique id and category
 * id, plus a bin number, which is the only writable property.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;

namespace Valrefen.Revit {
	public interface IntersectionInfo {
		Vector3 ProjectionDirection { get; }
		int BinNumber { get; set; }
		Vector3 Position { get; }
		Vector3 Normal { get; }
		string ElementUniqueId { get; }
		string ElementCategoryId { get; }
	}
}
