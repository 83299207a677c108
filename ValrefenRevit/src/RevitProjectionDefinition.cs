/*
 * Holds the inputs for one ray projection in a Revit model: the start point and direction, the
 * projection options, the 3D view and reference intersector used to cast it, and whether a surface
 * normal is required. The constructor only assigns values, and every property can still be changed
 * afterwards.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
	public class RevitProjectionDefinition : ProjectionDefintion
	{
		public RevitProjectionDefinition(Vector3 startPoint, Vector3 direction, ProjectedOptions options, View3D view, ReferenceIntersector intersector, bool normalRequired)
		{
			StartPoint = startPoint;
			Direction = direction;
			Options = options;
			View = view;
			Intersector = intersector;
			NormalRequired = normalRequired;
		}
		public Vector3 StartPoint { get; set; }
		public Vector3 Direction { get; set; }
		public ProjectedOptions Options { get; set; }
		public View3D View { get; set; }
		public ReferenceIntersector Intersector { get; set; }
		public bool NormalRequired { get; set; }
	}
}
