using Autodesk.Revit.DB;
using Valrefen.Core;
using Transform3 = Valrefen.Core.Transform3;

namespace Valrefen.Revit;

public static partial class RevitExtensions
{
    #region Conversions

    public static Vector3 ToVector3(this XYZ point) => new Vector3(point.X, point.Y, point.Z);

    public static XYZ ToXYZ(this Vector3 vector) => new XYZ(vector.X, vector.Y, vector.Z);

    public static Transform3 ToTransform3(this Transform t) => new Transform3(new[]
    {
        t.BasisX.X, t.BasisY.X, t.BasisZ.X, t.Origin.X,
        t.BasisX.Y, t.BasisY.Y, t.BasisZ.Y, t.Origin.Y,
        t.BasisX.Z, t.BasisY.Z, t.BasisZ.Z, t.Origin.Z,
        0, 0, 0, 1,
    });

    public static Transform ToTransform(this Transform t) => new Transform(t);

    public static Transform ToTransform(this Transform3 t)
    {
        var origin = t.Transform(Vector3.Origin);
        return new Transform(Transform.Identity)
        {
            Origin = origin.ToXYZ(),
            BasisX = (t.Transform(Vector3.UnitX) - origin).ToXYZ(),
            BasisY = (t.Transform(Vector3.UnitY) - origin).ToXYZ(),
            BasisZ = (t.Transform(Vector3.UnitZ) - origin).ToXYZ(),
        };
    }

    /// <summary>
    /// The polygon's edges as lines, closed; edges too short for Revit are left out.
    /// </summary>
    public static List<Curve> CreateCurves(this Polygon3 polygon, Document doc)
    {
        var nodes = polygon.Nodes;
        var curves = new List<Curve>();
        for (int i = 0; i < nodes.Length; i++)
        {
            var a = nodes[i].ToXYZ();
            var b = nodes[(i + 1) % nodes.Length].ToXYZ();
            if (a.DistanceTo(b) > doc.Application.ShortCurveTolerance) curves.Add(Line.CreateBound(a, b));
        }
        return curves;
    }

    static CurveLoop ToCurveLoop(Polygon3 polygon, Document doc) => CurveLoop.Create(polygon.CreateCurves(doc));

    static Polygon3 ToPolygon3(IEnumerable<Curve> loop) => new Polygon3(loop.Select(c => c.GetEndPoint(0).ToVector3()));

    #endregion

    #region Boundaries

    /// <summary>
    /// The region inside the room's, space's or area's boundary, at its level.
    /// </summary>
    public static Region3 GetBoundary(this SpatialElement element)
    {
        var loops = element.GetBoundarySegments(new SpatialElementBoundaryOptions());
        if (loops == null || loops.Count == 0) return null;
        var polygons = loops.Select(loop => ToPolygon3(loop.Select(s => s.GetCurve()))).ToList();
        return new Region3(element.UniqueId, new Surface3(polygons.First(), polygons.Skip(1)));
    }

    public static Region3 GetBoundary(this FilledRegion region)
    {
        var polygons = region.GetBoundaries().Select(ToPolygon3).OrderByDescending(p => p.Area).ToList();
        return polygons.Count == 0 ? null : new Region3(region.UniqueId, new Surface3(polygons.First(), polygons.Skip(1)));
    }

    public static Vector3 GetCenterPoint(this SpatialElement element) => element.GetBoundary()?.Centroid();

    public static Vector3 GetCenterPoint(this FilledRegion region) => region.GetBoundary()?.Centroid();

    /// <summary>
    /// The surfaces of the room's or space's volume, each with its material.
    /// </summary>
    public static SurfaceGeometry3 GetSurfaces(this SpatialElement element)
    {
        var calculator = new SpatialElementGeometryCalculator(element.Document, new SpatialElementBoundaryOptions());
        var solid = calculator.CalculateSpatialElementGeometry(element)?.GetGeometry();
        return solid == null ? null : GeometryParser.CreateSurfacesFromSolid(solid, element.Document.Title, true);
    }

    /// <summary>
    /// The element's low resolution surfaces projected onto the plane, as one region.
    /// </summary>
    public static Region3 GetFootprint(this ElementInfo info, Plane3 plane)
    {
        var regions = (info.LowResolutionSurfaces?.Surfaces).EmptyIfNullValrefen()
            .Select(s => new Polygon3(s.Boundary.Nodes.Select(n => n - plane.UnitNormal * plane.DistanceToPoint(n)), true))
            .Where(p => p.IsValid() && p.Area > 0)
            .Select(p => new Region3(new Surface3(p)));
        return Region3.Aggregate(regions);
    }

    /// <summary>
    /// The top face of the element's bounding box, in host coordinates.
    /// </summary>
    public static Region3 GetTopBoundingBox(this ElementInfo info)
    {
        var box = info.Element.get_BoundingBox(null);
        if (box == null) return null;
        var t = info.LinkTransform == null ? box.Transform : info.LinkTransform.Multiply(box.Transform);
        var corners = new[] { new XYZ(box.Min.X, box.Min.Y, box.Max.Z), new XYZ(box.Max.X, box.Min.Y, box.Max.Z), new XYZ(box.Max.X, box.Max.Y, box.Max.Z), new XYZ(box.Min.X, box.Max.Y, box.Max.Z) };
        return new Region3(info.UniqueLinkId, new Surface3(new Polygon3(corners.Select(c => t.OfPoint(c).ToVector3()))));
    }

    public static LineString3 ToLineString3(this Curve curve) => new LineString3(curve.Tessellate().Select(p => p.ToVector3()));

    /// <summary>
    /// A thin solid of the region, whose top face is the planar face analysis results are shown
    /// on.
    /// </summary>
    public static Face CreatePlanarFace(this Document doc, Region3 region, double thickness)
    {
        var solid = doc.CreateExtrusion(region, region.UnitNormal, thickness, new SolidOptions(doc.GetOrCreateClippingSolidMaterialId(), doc.GetClippingSolidGraphicsStyleId()));
        var normal = region.UnitNormal.ToXYZ();
        return solid?.Faces.Cast<Face>().OfType<PlanarFace>().FirstOrDefault(f => f.FaceNormal.IsAlmostEqualTo(normal));
    }

    /// <summary>
    /// The points projected onto the face, as its UV coordinates.
    /// </summary>
    public static List<UV> CreateFaceCoordinates(this Face face, IEnumerable<Vector3> points) =>
        points.Select(p => face.Project(p.ToXYZ())?.UVPoint).Where(uv => uv != null).ToList();

    /// <summary>
    /// The faces on the exterior side of a wall, floor or roof.
    /// </summary>
    public static List<Face> GetExteriorFaces(this HostObject host) =>
        HostObjectUtils.GetSideFaces(host, ShellLayerType.Exterior).Select(r => host.GetGeometryObjectFromReference(r) as Face).Where(f => f != null).ToList();

    /// <summary>
    /// The light source a light node of the exporter carries: its placement and the light
    /// properties of its asset (photometric web, colour, temperature, light loss factor, wattage
    /// and efficacy). A missing wattage or efficacy reads -1, as the family type's getters read a
    /// missing value, so an unchanged type still matches its light source.
    /// </summary>
    public static FbxLightSource FbxLightSource(this LightNode node)
    {
        var asset = node.GetAsset();
        var properties = asset == null ? new List<Autodesk.Revit.DB.Visual.AssetProperty>() : Enumerable.Range(0, asset.Size).Select(asset.Get).ToList();
        double Number(string name, double fallback) => (properties.FirstOrDefault(p => p.Name == name) as Autodesk.Revit.DB.Visual.AssetPropertyDouble)?.Value ?? fallback;
        string Text(string name) => (properties.FirstOrDefault(p => p.Name == name) as Autodesk.Revit.DB.Visual.AssetPropertyString)?.Value;
        Color4 Color(string name, Color4 fallback) => (properties.FirstOrDefault(p => p.Name == name) as Autodesk.Revit.DB.Visual.AssetPropertyDoubleArray4d)?.GetValueAsDoubles() is { } c ? new Color4(c[0], c[1], c[2], c[3]) : fallback;
        return new FbxLightSource(node.GetTransform().ToTransform3(), true, true, 0, Number("Initial Color Temperature", 3000), Autodesk.Revit.DB.Lighting.ColorPreset.Custom,
            Color("Filter Color", new Color4(1, 1, 1, 1)),
            Number("Efficacy", -1), 0, InitialIntensityInputMethod.WattageEfficacy, Number("Wattage", -1), Number("Light Loss Factor", 1), Autodesk.Revit.DB.Lighting.LightDimmingColor.None,
            false, Autodesk.Revit.DB.Lighting.LightShapeStyle.Point, 0, 0, 0, 0, Autodesk.Revit.DB.Lighting.LightDistributionStyle.PhotometricWeb, Text("Photometric Web File"), Text("Photometric Web Cache"));
    }

    #endregion

    #region Solids

    /// <summary>
    /// The solid of the definition's region widened by boundaryBuffer, from its lower offset less
    /// lowerBuffer to its upper offset plus upperBuffer, transformed.
    /// </summary>
    public static Solid CreateBufferedSolid(this Document doc, ExtrusionDefinition definition, double boundaryBuffer, double upperBuffer, double lowerBuffer, Transform3 transform, SolidOptions options)
    {
        try
        {
            var region = boundaryBuffer == 0 ? definition.Region : definition.Region.Buffer(boundaryBuffer);
            var surface = region.LargestSurface;
            var bottom = definition.LowerOffset - lowerBuffer;
            var height = definition.UpperOffset + upperBuffer - bottom;
            var place = Transform3.CreateTranslation(new Vector3(0, 0, bottom));
            if (transform != null) place = place.PreMultiply(transform);
            var loops = new[] { surface.Boundary }.Concat(surface.Openings)
                .Select(p => ToCurveLoop(p.Transform(place), doc)).ToList();
            var direction = (place.Transform(Vector3.UnitZ) - place.Transform(Vector3.Origin)).ToXYZ();
            return options == null
                ? GeometryCreationUtilities.CreateExtrusionGeometry(loops, direction, height)
                : GeometryCreationUtilities.CreateExtrusionGeometry(loops, direction, height, options);
        }
        catch (Exception ex)
        {
            ex.Log($"RevitExtensions.CreateBufferedSolid: could not create a solid for {definition?.Name}");
            return null;
        }
    }

    /// <summary>
    /// A shell of the given thickness around the definitions' solids, offset outwards by offset.
    /// </summary>
    public static Solid CreateBufferedShell(this Document doc, IEnumerable<ExtrusionDefinition> definitions, double offset, double thickness, Transform3 transform, SolidOptions options)
    {
        var outer = doc.UnionSolids(definitions.Select(d => doc.CreateBufferedSolid(d, offset + thickness, thickness, thickness, transform, options)).ToList());
        var inner = doc.UnionSolids(definitions.Select(d => doc.CreateBufferedSolid(d, offset, 0, 0, transform, options)).ToList());
        return inner == null ? outer : doc.ExecuteSolidBooleanOperation(outer, inner, BooleanOperationsType.Difference);
    }

    public static Solid UnionSolids(this Document doc, IEnumerable<Solid> solids)
    {
        Solid result = null;
        foreach (var solid in solids.Where(s => s != null))
        {
            result = result == null ? solid : doc.ExecuteSolidBooleanOperation(result, solid, BooleanOperationsType.Union) ?? result;
        }
        return result;
    }

    /// <summary>
    /// The boolean of two solids, or null where Revit can't compute it.
    /// </summary>
    public static Solid ExecuteSolidBooleanOperation(this Document doc, Solid a, Solid b, BooleanOperationsType operation)
    {
        if (a == null || b == null) return null;
        try
        {
            return BooleanOperationsUtils.ExecuteBooleanOperation(a, b, operation);
        }
        catch (Exception ex)
        {
            ex.Log($"RevitExtensions.ExecuteSolidBooleanOperation: {operation} failed");
            return null;
        }
    }

    public static Solid CreateExtrusion(this Document doc, Region3 region, Vector3 direction, double distance, SolidOptions options)
    {
        var surface = region.LargestSurface;
        var loops = new[] { surface.Boundary }.Concat(surface.Openings).Select(p => ToCurveLoop(p, doc)).ToList();
        return GeometryCreationUtilities.CreateExtrusionGeometry(loops, direction.ToXYZ(), distance, options);
    }

    /// <summary>
    /// The solid swept by turning the region about the transform's Z axis between the angles.
    /// </summary>
    public static Solid CreateRevolution(this Document doc, Region3 region, double startAngle, double endAngle, Transform3 transform3)
    {
        var loops = new[] { ToCurveLoop(region.LargestSurface.Boundary, doc) };
        var transform = transform3.ToTransform();
        var frame = new Frame(transform.Origin, transform.BasisX, transform.BasisY, transform.BasisZ);
        return GeometryCreationUtilities.CreateRevolvedGeometry(frame, loops, startAngle, endAngle);
    }

    /// <summary>
    /// The elements of the categories whose bounding boxes meet the solid's, in the phase where
    /// one is given, less the excluded ids, or only the included ids where those are given.
    /// </summary>
    public static List<Element> GetElementsIntersectingBoundingBox(this Document doc, Solid solid, Phase phase, IEnumerable<BuiltInCategory> categories, ICollection<ElementId> excludeIds, ICollection<ElementId> includeIds)
    {
        var box = solid.GetBoundingBox();
        var min = box.Transform.OfPoint(box.Min);
        var max = box.Transform.OfPoint(box.Max);
        var categoryIds = new HashSet<long>(categories.Select(c => (long)c));
        using var collector = new FilteredElementCollector(doc);
        return collector.WhereElementIsNotElementType()
            .Where(e => e.Category != null && categoryIds.Contains(e.Category.Id.Value))
            .Where(e => e.get_BoundingBox(null) is BoundingBoxXYZ b
                && b.Min.X <= max.X && b.Max.X >= min.X && b.Min.Y <= max.Y && b.Max.Y >= min.Y && b.Min.Z <= max.Z && b.Max.Z >= min.Z)
            .Where(e => excludeIds == null || !excludeIds.Contains(e.Id))
            .Where(e => includeIds == null || includeIds.Contains(e.Id))
            .Where(e => phase == null || e.GetPhaseStatus(phase.Id) is ElementOnPhaseStatus.Existing or ElementOnPhaseStatus.New)
            .ToList();
    }

    /// <summary>
    /// True when the solid holds all of the box of the given half size around the point, padded
    /// by the tolerance.
    /// </summary>
    public static bool SolidContainsBufferedBoundingBox(this Solid solid, Vector3 point, double halfSize, double tolerance)
    {
        var p = point.ToXYZ();
        var d = halfSize + tolerance;
        var options = new SolidCurveIntersectionOptions { ResultType = SolidCurveIntersectionMode.CurveSegmentsOutside };
        foreach (var axis in new[] { XYZ.BasisX, XYZ.BasisY, XYZ.BasisZ })
        {
            var outside = solid.IntersectWithCurveSafe(Line.CreateBound(p - axis * d, p + axis * d), options);
            if (outside == null || outside.SegmentCount > 0) return false;
        }
        return true;
    }

    /// <summary>
    /// The solid's intersection with the curve, or null where Revit can't compute it.
    /// </summary>
    public static SolidCurveIntersection IntersectWithCurveSafe(this Solid solid, Curve curve, SolidCurveIntersectionOptions options)
    {
        try
        {
            return solid.IntersectWithCurve(curve, options);
        }
        catch (Exception ex)
        {
            ex.Log("RevitExtensions.IntersectWithCurveSafe: intersection failed");
            return null;
        }
    }

    /// <summary>
    /// The nearest element face hit by a ray from the point along the direction (both ways when
    /// bothDirections), with the face that was hit.
    /// </summary>
    public static (Element element, GeometryObject randomGeometryObject) FindGeometry(this Document doc, XYZ point, XYZ direction, bool bothDirections)
    {
        var view = doc.FindOrCreateWorkingView3d(ElumToolsWorkingView.WorkingView);
        if (view == null) return (null, null);
        var intersector = new ReferenceIntersector(view) { FindReferencesInRevitLinks = false };
        intersector.TargetType = FindReferenceTarget.Face;
        var hits = intersector.Find(point, direction).ToList();
        if (bothDirections) hits.AddRange(intersector.Find(point, -direction));
        var nearest = hits.OrderBy(h => h.Proximity).FirstOrDefault();
        if (nearest == null) return (null, null);
        var element = doc.GetElement(nearest.GetReference());
        return (element, element?.GetGeometryObjectFromReference(nearest.GetReference()));
    }

    #endregion
}
