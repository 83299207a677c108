// Stands in for the Revit API (Autodesk.Revit.DB element classes): plain data holders read from the stand-in's model file.
using System.Collections;
using Autodesk.Revit.DB.Architecture;

namespace Autodesk.Revit.DB
{
    public class Level : Element
    {
        public double Elevation { get; internal set; }
    }

    public class Phase : Element { }

    public class PhaseArray : IEnumerable
    {
        internal readonly List<Phase> Items = new List<Phase>();
        public int Size => Items.Count;
        public bool IsEmpty => Items.Count == 0;
        public Phase get_Item(int index) => Items[index];
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    public class Material : Element
    {
        public Color Color { get; set; } = new Color(128, 128, 128);
        public int Transparency { get; set; }
        /// <summary>
        /// The name is not checked for uniqueness in this stub, unlike Revit, which throws when the
        /// name is already in use by another material.
        /// </summary>
        public static ElementId Create(Document document, string name)
        {
            return document.AddElement(new Material { Name = name }, BuiltInCategory.OST_Materials).Id;
        }
    }

    public class Family : Element
    {
        public Category FamilyCategory { get; internal set; }
        internal FamilyHostingBehavior Hosting = FamilyHostingBehavior.None;
        internal Document FamilyDocument;
        // The family's instance parameters: each placed instance gets them with these values.
        internal List<(Definition Definition, object Value)> InstanceParameters = new List<(Definition, object)>();
    }

    public enum FamilyHostingBehavior { None, Wall, Floor, Ceiling, Roof, Face }

    public class FamilySymbol : ElementType
    {
        public Family Family { get; internal set; }
        public bool IsActive { get; private set; }
        public void Activate() { IsActive = true; }
        internal List<GeometryObject> SymbolGeometry => Geometry;
        public override ElementType Duplicate(string name)
        {
            var copy = (FamilySymbol)base.Duplicate(name);
            copy.Family = Family;
            return copy;
        }
    }

    public class TextNoteType : ElementType { }
    public class ViewFamilyType : ElementType { public ViewFamily ViewFamily { get; internal set; } }
    public enum ViewFamily { Invalid, ThreeDimensional, FloorPlan, CeilingPlan, Elevation, Section, Drafting, Sheet, Schedule, AreaPlan, Legend }

    public class Instance : Element
    {
        internal Transform Placement = Transform.Identity;
        public Transform GetTransform() => new Transform(Placement);
        public Transform GetTotalTransform() => new Transform(Placement);
    }

    public class FamilyInstance : Instance
    {
        FamilySymbol symbol;
        public FamilySymbol Symbol { get => symbol; set { var old = symbol; symbol = value; TypeId = value.Id; Document?.Changed(this, () => { symbol = old; TypeId = old?.Id ?? ElementId.InvalidElementId; }); } }
        public Element Host { get; internal set; }
        public Reference HostFace { get; internal set; }
        public double HostParameter { get; internal set; }
        public bool FacingFlipped { get; internal set; }
        public bool HandFlipped { get; internal set; }
        public bool IsWorkPlaneFlipped { get; set; }
        public bool CanFlipWorkPlane => Symbol?.Family?.Hosting == FamilyHostingBehavior.Face;
        public XYZ FacingOrientation => Placement.BasisY * (FacingFlipped ? -1 : 1);
        public XYZ HandOrientation => Placement.BasisX * (HandFlipped ? -1 : 1);
        public FamilyInstance SuperComponent { get; internal set; }
        public ICollection<ElementId> GetSubComponentIds() => Document.Elements.OfType<FamilyInstance>().Where(f => f.SuperComponent == this).Select(f => f.Id).ToList();
        /// <summary>
        /// The phase argument is ignored in this stub, which returns the first room whose solid
        /// holds the instance's location point, unlike Revit, which finds the room in the given
        /// phase.
        /// </summary>
        public Room get_Room(Phase phase) => Document.Elements.OfType<Room>().FirstOrDefault(r => r.IsPointInRoom(((LocationPoint)Location).Point));
        /// <summary>
        /// The phase argument is ignored here too, unlike Revit, which finds the space in the given
        /// phase.
        /// </summary>
        public Mechanical.Space get_Space(Phase phase) => Document.Elements.OfType<Mechanical.Space>().FirstOrDefault(r => r.IsPointInSpace(((LocationPoint)Location).Point));
        internal override IEnumerable<GeometryObject> GetGeometryObjects()
        {
            if (Symbol == null || Symbol.SymbolGeometry.Count == 0) yield break;
            yield return new GeometryInstance { SymbolGeometry = new GeometryElement(Symbol.SymbolGeometry), Transform = GetTransform(), SymbolId = Symbol.Id };
        }
    }

    public class Panel : FamilyInstance { }
    public class AnnotationSymbol : FamilyInstance { }

    public class HostObject : Element { }
    public class Wall : HostObject
    {
        public bool Flipped { get; internal set; }
        public XYZ Orientation { get; internal set; } = XYZ.BasisY;
        public double Width { get; internal set; }
    }
    public class Floor : HostObject { }
    public class Ceiling : HostObject { }
    public class RoofBase : HostObject { }
    public class FaceWall : HostObject { }

    public enum ShellLayerType { Exterior, Interior }

    public static class HostObjectUtils
    {
        // The faces of a wall that look along (Exterior) or against (Interior) its orientation; of a floor, ceiling or roof, its top or bottom.
        public static IList<Reference> GetSideFaces(HostObject hostObject, ShellLayerType shellLayerType)
        {
            var outward = hostObject is Wall wall ? wall.Orientation : XYZ.BasisZ;
            if (shellLayerType == ShellLayerType.Interior) outward = -outward;
            return Geom.Solids(hostObject.get_Geometry(new Options())).SelectMany(s => s.FaceList)
                .Where(f => f.ComputeNormal(UV.Zero).DotProduct(outward) > 0.99)
                .Select(f => f.Reference ?? new Reference(hostObject, f, f.Loops[0][0])).ToList();
        }
    }
    public class CurtainSystemBase : HostObject { }
    public class Opening : Element { }
    public class PropertyLine : Element { }
    public class DatumPlane : Element { }
    public class WallSweep : Element { }
    public class CurveElement : Element { public Curve GeometryCurve => (Location as LocationCurve)?.Curve; }
    public class ModelCurve : CurveElement { }
    public class DetailCurve : CurveElement { }
    public class GraphicsStyle : Element { public Category GraphicsStyleCategory { get; internal set; } public GraphicsStyleType GraphicsStyleType { get; internal set; } }
    public enum GraphicsStyleType { Projection, Cut }

    public class FillPattern { public bool IsSolidFill { get; internal set; } }
    public class FillPatternElement : Element
    {
        internal FillPattern Pattern = new FillPattern();
        public FillPattern GetFillPattern() => Pattern;
    }

    public class DesignOption : Element
    {
        public bool IsPrimary { get; internal set; }
        /// <summary>
        /// The active design option id is always InvalidElementId in this stub, whatever the
        /// document holds, where Revit returns the id of the design option active in the document.
        /// </summary>
        public static ElementId GetActiveDesignOptionId(Document document) => ElementId.InvalidElementId;
    }

    public class SharedParameterElement : Element
    {
        public Guid GuidValue { get; internal set; }
        // The shared parameter that the document binds or a loaded family holds under this GUID, or null; the document keeps one, with an id of its own, for each.
        public static SharedParameterElement Lookup(Document document, Guid guid)
        {
            var definition = document.Bindings.Select(b => b.Definition).Concat(document.Elements.OfType<Family>().SelectMany(f => f.InstanceParameters.Select(p => p.Definition)))
                .OfType<ExternalDefinition>().FirstOrDefault(d => d.GUID == guid);
            if (definition == null) return null;
            if (!document.SharedParameterElements.TryGetValue(guid, out var element))
                document.SharedParameterElements[guid] = element = new SharedParameterElement { Document = document, Id = document.NextId(), Name = definition.Name, GuidValue = guid };
            return element;
        }
    }

    public class ProjectInfo : Element { }

    // The project's place on earth; latitude and longitude in radians.
    public class SiteLocation : Element
    {
        public string PlaceName { get; set; } = "";
        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public double TimeZone { get; set; }
    }

    public class ProjectPosition
    {
        public ProjectPosition(double eastWest, double northSouth, double elevation, double angle) { EastWest = eastWest; NorthSouth = northSouth; Elevation = elevation; Angle = angle; }
        public double EastWest { get; set; }
        public double NorthSouth { get; set; }
        public double Elevation { get; set; }
        public double Angle { get; set; }
    }

    // The shared coordinates of the project: an offset and a rotation of project north from true north.
    public class ProjectLocation : Element
    {
        internal ProjectPosition Position = new ProjectPosition(0, 0, 0, 0);
        /// <summary>
        /// The point argument is ignored in this stub, which returns a copy of the stored position,
        /// unlike Revit, which gives the project position at the given point.
        /// </summary>
        public ProjectPosition GetProjectPosition(XYZ point) => new ProjectPosition(Position.EastWest, Position.NorthSouth, Position.Elevation, Position.Angle);
    }

    public class SketchPlane : Element
    {
        public Plane GetPlane() => Plane;
        internal Plane Plane;
        public static SketchPlane Create(Document document, Plane plane)
        {
            return document.AddElement(new SketchPlane { Plane = plane, Name = "Sketch Plane" }, BuiltInCategory.INVALID);
        }
        public static SketchPlane Create(Document document, ElementId levelId)
        {
            var level = (Level)document.GetElement(levelId);
            return Create(document, Plane.CreateByNormalAndOrigin(XYZ.BasisZ, new XYZ(0, 0, level.Elevation)));
        }
    }

    public class FilledRegion : Element
    {
        internal List<CurveLoop> Loops = new List<CurveLoop>();
        public IList<CurveLoop> GetBoundaries() => Loops;
    }

    public class RevitLinkType : ElementType { }

    public class RevitLinkInstance : Instance
    {
        internal Document LinkDocument;
        public Document GetLinkDocument() => LinkDocument;
    }

    public class BoundarySegment
    {
        readonly Curve curve;
        internal BoundarySegment(Curve c, ElementId element) { curve = c; ElementId = element; }
        public Curve GetCurve() => curve;
        public ElementId ElementId { get; }
        /// <summary>
        /// The linked element id is always InvalidElementId in this stub, even where Revit would
        /// give the id of a bounding element in a linked model.
        /// </summary>
        public ElementId LinkElementId => ElementId.InvalidElementId;
    }

    public enum SpatialElementBoundaryLocation { Finish, Center, CoreBoundary, CoreCenter }
    public class SpatialElementBoundaryOptions
    {
        public SpatialElementBoundaryLocation SpatialElementBoundaryLocation { get; set; }
    }

    // Rooms, spaces and areas: a plan boundary (outer loop first) at the level elevation, extruded by Height.
    public class SpatialElement : Element
    {
        internal List<CurveLoop> Boundary = new List<CurveLoop>();
        internal List<List<ElementId>> BoundingElements = new List<List<ElementId>>();
        public double Height { get; internal set; } = 8;
        public Level Level => Document.GetElement(LevelIdValue) as Level;
        public string Number { get; set; } = "";
        // A room's name is its ROOM_NAME parameter, where it has one.
        public override string Name { get => get_Parameter(BuiltInParameter.ROOM_NAME)?.AsString() ?? base.Name; set { if (get_Parameter(BuiltInParameter.ROOM_NAME) is Parameter p) p.Set(value); else base.Name = value; } }
        public double Area => Boundary.Count == 0 ? 0 : Boundary.Select((l, i) => PlanArea(l) * (i == 0 ? 1 : -1)).Sum();
        static double PlanArea(CurveLoop l) { var p = l.Points(); double a = 0; for (int i = 0; i < p.Count; i++) a += p[i].X * p[(i + 1) % p.Count].Y - p[(i + 1) % p.Count].X * p[i].Y; return Math.Abs(a / 2); }
        public IList<IList<BoundarySegment>> GetBoundarySegments(SpatialElementBoundaryOptions options) =>
            Boundary.Select((l, i) => (IList<BoundarySegment>)l.Select((c, k) => new BoundarySegment(c, i < BoundingElements.Count && k < BoundingElements[i].Count ? BoundingElements[i][k] : ElementId.InvalidElementId)).ToList()).ToList();
        internal Solid GetSolid()
        {
            double z = Level?.Elevation ?? 0;
            var loops = Boundary.Select(l => CurveLoop.CreateViaTransform(l, Transform.CreateTranslation(new XYZ(0, 0, z - l.Points()[0].Z)))).ToList();
            return GeometryCreationUtilities.CreateExtrusionGeometry(loops, XYZ.BasisZ, Height);
        }
        internal bool Contains(XYZ point)
        {
            double z = Level?.Elevation ?? 0;
            if (Boundary.Count == 0 || point.Z < z - 1e-6 || point.Z > z + Height + 1e-6) return false;
            return GetSolid().Contains(point);
        }
    }

    public class Area : SpatialElement { }

    public class SpatialElementGeometryResults
    {
        readonly Solid solid;
        internal SpatialElementGeometryResults(Solid s) { solid = s; }
        public Solid GetGeometry() => solid;
    }

    public class SpatialElementGeometryCalculator
    {
        /// <summary>
        /// The document and boundary options are ignored in this stub, so every boundary location
        /// gives the same result, unlike Revit, which takes the boundary from the options.
        /// </summary>
        public SpatialElementGeometryCalculator(Document document, SpatialElementBoundaryOptions options) { }
        /// <summary>
        /// The geometry is the stored boundary extruded by Height from the level elevation, not a
        /// shape that Revit would compute from the bounding elements.
        /// </summary>
        public SpatialElementGeometryResults CalculateSpatialElementGeometry(SpatialElement spatialElement) => new SpatialElementGeometryResults(spatialElement.GetSolid());
    }

    public enum SpatialElementType { Room, Space, Area }

    public class AreaVolumeSettings : Element
    {
        public bool ComputeVolumes { get; set; }
        public static AreaVolumeSettings GetAreaVolumeSettings(Document document) => document.AreaVolume;
    }

}

namespace Autodesk.Revit.DB.ExtensibleStorage
{
    public class DataStorage : Element
    {
        public static DataStorage Create(Document document)
        {
            return document.AddElement(new DataStorage { Name = "DataStorage" }, BuiltInCategory.INVALID);
        }
    }
}

namespace Autodesk.Revit.DB.Architecture
{
    public class Room : SpatialElement { public bool IsPointInRoom(XYZ point) => Contains(point); }
    public class Stairs : Element { }
}

namespace Autodesk.Revit.DB.Mechanical
{
    public class Space : SpatialElement { public bool IsPointInSpace(XYZ point) => Contains(point); }
}

namespace Autodesk.Revit.DB.Structure
{
    public enum StructuralType { NonStructural, Beam, Brace, Column, Footing, UnknownFraming }
}
