/*
 * Holds a projection's start point, direction and ProjectedOptions, and all three can be set.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;

namespace Valrefen.Revit {
	public interface ProjectionDefintion {
		Vector3 StartPoint { get; set; }
		Vector3 Direction { get; set; }
		ProjectedOptions Options { get; set; }
	}
}
