/*
 * Casts rays outward from each daylight portal and collects the distinct model elements, including
 * those in Revit links, that the rays hit first. The public Find resets the result list and the
 * seen-id table, then hands each portal's ray segments to the private Find, which appends into
 * those shared fields. Paired profiler toggles time each portal and each intersector stage, and a
 * report is shown once all portals are done.
 */
using Valrefen.Core;
using Valrefen.Helios;
using Valrefen.WeatherData;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Autodesk.Revit.DB.Structure;
using Autodesk.Revit.DB.Analysis;
using Valrefen.Core.CalcPoints;
using Valrefen.Revit.My;

namespace Valrefen.Revit;

// DaylightExteriorGeometry
public class DaylightExteriorGeometryFinder
{
    public DaylightExteriorGeometryFinder(View3D view, SphericalRayCreator rayCreator)
    {
        View = view;
        RayCreator = rayCreator;
        Intersector = new ReferenceIntersector(view);
        Intersector.FindReferencesInRevitLinks = true;
        // Hits come from the host model and from linked models. The XOR removes curve elements
        // from the target set, so rays pass through them.
        Intersector.TargetType = FindReferenceTarget.All ^ FindReferenceTarget.CurveElement;
    }

    private View3D View;
    private SphericalRayCreator RayCreator;
    private ReferenceIntersector Intersector;
    /// <summary>
    /// The outer key is the reference's LinkedElementId and the inner set holds its ElementId. A
    /// hit is kept only when this pair is new, so an element reached by many rays is returned once.
    /// </summary>
    private Dictionary<ElementId, HashSet<ElementId>> ElementIdsByDocument = new Dictionary<ElementId, HashSet<ElementId>>();
    private ValrefenProfiler Profiler = new ValrefenProfiler("DaylightExteriorGeometryFinder", true);
    private List<Element> Elements = new List<Element>();

    public List<Element> Find(IEnumerable<DaylightPortal> portals)
    {
        // Both are rebuilt on every call, so elements found by a previous run are neither returned
        // again nor treated as duplicates.
        Elements = new List<Element>();
        ElementIdsByDocument = new Dictionary<ElementId, HashSet<ElementId>>();

        var ii = 0;
        foreach (DaylightPortal portal in portals)
        {
            Profiler.Toggle($"Portal_{ii}");
            Vector3 portalCenter = portal.BoundingBox.CenterMinusZ;
            Vector3 axis;
            if (!(-portal.InteriorDirection).Z.AlmostEquals(0))
            {
                axis = portal.BoundingBox.Transform.Row1.ToVector3();
            }
            else
            {
                axis = Vector3.UnitZ;
            }

            // find ray
            var allRays = RayCreator.CalculateRays(portal.ExteriorTransform);

            Find(allRays.Select(x => x.Line));
            Profiler.Toggle($"Portal_{ii}");
            ii++;
        }
        Profiler.ShowReport();

        return Elements;
    }
    private void Find(IEnumerable<LineSegment3> rays)
    {
        Profiler.Toggle("Intersector.Total");

        foreach (LineSegment3 line in rays)
        {
            // Add context to the result so that we can get the linked element transform
            Profiler.Toggle("Intersector.FindNearest");
            // Only the segment's start point and direction are passed, so the nearest hit may lie
            // beyond the segment's end. A miss yields null and is skipped.
            ReferenceWithContext result = Intersector.FindNearest(line.P1.ToXYZ(), line.Direction.ToXYZ());
            Profiler.Toggle("Intersector.FindNearest");
            if (result != null)
            {
                Profiler.Toggle("Intersector.ExtractResult");
                var reference = result.GetReference();

                // don't include the same element in two different overlapping face references
                if (!ElementIdsByDocument.ContainsKey(reference.LinkedElementId))
                    ElementIdsByDocument[reference.LinkedElementId] = new HashSet<ElementId>();

                if (ElementIdsByDocument[reference.LinkedElementId].Add(reference.ElementId))
                {
                    Profiler.Toggle("Intersector.ElementFound");
                    Elements.Add(View.Document.GetElement(reference));
                    Profiler.Toggle("Intersector.ElementFound");
                }
                Profiler.Toggle("Intersector.ExtractResult");
            }
        }

        Profiler.Toggle("Intersector.Total");
    }
}
