/*
 * Wraps a Revit element that behaves as a line, meaning a boundary element, model curve, detail
 * curve or property line, and derives its 3D line strings, display name and calculation-point
 * definitions on demand. Create admits only elements that pass IsInstance and returns null
 * otherwise; the bulk overload drops those nulls. Lines prefers the boundary geometry when a
 * boundary element exists, then falls back to the curve geometry or the property line's curves,
 * tagging each result with the element's unique id. Each derived list is built on first read and
 * cached.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
	/// <summary>
	/// Elements that represent lines and might have functional properties
	/// </summary>
	[SupportedOSPlatform("windows")]
	public class LineElement
	{
		/// <summary>
		/// Stays null if no branch in Lines applies, in which case the lookup is retried on every
		/// read.
		/// </summary>
		private List<LineString3> _Lines;
		private List<CalcPointsDefinitionInstance> _CalcPointsDefinitions;

		private LineElement(ElementInfo element)
		{
			Element = element.Element;
			// Lines and Name treat a null result here as a plain curve element and fall back to
			// the raw Revit element.
			this.BoundaryElement = Valrefen.Revit.BoundaryElement.Create(element, false);
		}

		public static bool IsInstance(ElementInfo element)
		{
			if (element?.Element is null) return false;
			// Checked before the curve types, so an element that qualifies as a boundary always
			// takes the boundary path in Lines.
			if (BoundaryElement.IsInstance(element)) return true;
			if (element.Element is ModelCurve) return true;
			if (element.Element is DetailCurve) return true;
			if (element.Element is PropertyLine) return true;

			return false;
		}
		public static LineElement Create(ElementInfo element)
		{
			if (IsInstance(element))
				return new LineElement(element);
			else
				return null;
		}

		/// <summary>
		/// For three inputs where only two are line-like, this yields two wrappers.
		/// </summary>
		public static IEnumerable<LineElement> Create(IEnumerable<ElementInfo> elements) => elements.Select(e => Create(e)).WhereNotNullValrefen();
		public Element Element { get; private set; }

		public BoundaryElement BoundaryElement { get; private set; }
		private CurveElement CurveElement => Element as CurveElement;
		private PropertyLine PropertyLine => Element as PropertyLine;
		public List<LineString3> Lines
		{
			get
			{
				if (_Lines is null)
				{
					if (BoundaryElement is not null)
					{
						// A boundary can produce several line strings, and all of them carry the
						// same element id.
						_Lines = BoundaryElement.Boundary.ToLineStrings().Select(l => l.WithId(Element.UniqueId)).ToList();
					}
					else if (CurveElement is not null)
					{
						Curve curve = CurveElement.GeometryCurve;
						_Lines = [RevitExtensions.ToLineString3(curve).WithId(Element.UniqueId)];
					}
					else if (PropertyLine is not null)
					{
						List<Curve> curves = GeometryParser.GetCurvesFromElement(PropertyLine, null);
						_Lines = curves.Select(c => RevitExtensions.ToLineString3(c).WithId(Element.UniqueId)).ToList();
					}
				}
				return _Lines;
			}
		}
		public string Name
		{
			get
			{
				if (BoundaryElement is not null)
					return BoundaryElement.Name;
				else
					return Element.Name;
			}
		}
		public List<CalcPointsDefinitionInstance> CalcPointsDefinitions
		{
			get
			{
				if (_CalcPointsDefinitions is null)
				{
					// Read from the cache once; the stored list is returned on later reads.
					_CalcPointsDefinitions = ElumToolsCommandCache.GetCalcPointsDefinitionInstances(Element).ToList();
				}
				return _CalcPointsDefinitions;
			}
		}
	}
}
