/*
 * Wraps a Revit element that defines a calculation area, mainly rooms, spaces, areas and filled
 * regions, and derives from it the geometry that later steps use. That geometry is a 2D boundary,
 * an insertion point, lower and upper vertical offsets, a solid surface set, an extrusion
 * definition, calc-point definitions and the luminaires associated with the extruded volume. Most
 * derived values are computed on first access and cached in private fields. ExtrusionDefinition
 * depends on Name, Boundary and both offsets, and GetAssociatedLuminaires depends on
 * ExtrusionDefinition, so reading them pulls the whole chain. Failures are logged and turned into
 * fallback values (null, origin, 0, empty collections) rather than thrown.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.DB.Structure;
using Valrefen.Core;
using Valrefen.Graphics;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public class BoundaryElement
    {
        /// <summary>
        /// Null means "not yet computed"; a failed lookup also leaves it null, so the next read of
        /// Boundary retries.
        /// </summary>
        private Region3? _Boundary;
        /// <summary>
        /// Stays null when the lookup fails or yields nothing, so InsertionPoint retries on every
        /// read until it succeeds.
        /// </summary>
        private Vector3? _InsertionPoint;
        /// <summary>
        /// Unlike Boundary, failures here store an empty SurfaceGeometry3, so a failed surface
        /// query is not retried.
        /// </summary>
        private SurfaceGeometry3? _SolidGeometry;
        /// <summary>
        /// Once built, the definition keeps the offsets read at that moment; later changes to the
        /// element are not reflected.
        /// </summary>
        private ExtrusionDefinition? _ExtrusionDefinition;
        /// <summary>
        /// Holds an empty list after a failure; only InvalidateCalcPointsDefinitions resets it to
        /// null.
        /// </summary>
        private List<CalcPointsDefinitionInstance>? _CalcPointsDefinitions;


        /**
         *  S T A T I C   M E T H O D S
         */
        public static bool IsInstance(ElementInfo element)
        {
            // Null input is logged and rejected instead of throwing, matching the fallback style
            // used throughout the class.
            if (element == null)
            {
                StringExtensions.Log("BoundaryElement.IsInstance: element is null, returning false");
                return false;
            }
            if (element.Element == null)
            {
                StringExtensions.Log("BoundaryElement.IsInstance: element.Element is null for ElementInfo, returning false");
                return false;
            }
            
            try
            {
                // SpatialElement is the Revit base of Room, Space and Area, so this one test
                // admits all three.
                if (element.Element is SpatialElement)
                {
                    return true;
                }

                if (element.Element is Autodesk.Revit.DB.FilledRegion)
                {
                    return true;
                }

                return false;
            }
            catch (Exception ex)
            {
                ex.Log($"BoundaryElement.IsInstance: Exception checking element type for {element.Element?.Id}");
                StringExtensions.Log("BoundaryElement.IsInstance: Returning false due to exception");
                return false;
            }
        }

        public static BoundaryElement? Create(ElementInfo element, bool allowAllElements = false)
        {
            if (element == null)
            {
                StringExtensions.Log("BoundaryElement.Create: element is null, returning null");
                return null;
            }
            if (element.Element == null)
            {
                StringExtensions.Log("BoundaryElement.Create: element.Element is null, returning null");
                return null;
            }
            
            try
            {
                // allowAllElements bypasses the type test; such elements get their boundary from
                // the top of their bounding box instead.
                if (BoundaryElement.IsInstance(element) || allowAllElements)
                {
                    return new BoundaryElement(element);
                }
                
                return null;
            }
            catch (Exception ex)
            {
                ex.Log($"BoundaryElement.Create: Exception creating boundary element for {element.Element?.Id}");
                StringExtensions.Log("BoundaryElement.Create: Returning null due to exception");
                return null;
            }
        }

        public static IEnumerable<BoundaryElement> Create(IEnumerable<ElementInfo> elements, bool allowAllElements = false) 
        {
            if (elements == null)
            {
                StringExtensions.Log("BoundaryElement.Create: elements collection is null, returning empty collection");
                return Enumerable.Empty<BoundaryElement>();
            }
            
            try
            {
                // Select is deferred, so each Create call runs only when the caller enumerates,
                // and that call's own try/catch handles per-element failures; WhereNotNullValrefen
                // drops the rejected elements.
                return elements.Select(e => BoundaryElement.Create(e, allowAllElements)).WhereNotNullValrefen();
            }
            catch (Exception ex)
            {
                ex.Log("BoundaryElement.Create: Exception creating boundary elements from collection");
                StringExtensions.Log("BoundaryElement.Create: Returning empty collection due to exception");
                return Enumerable.Empty<BoundaryElement>();
            }
        }

        public bool IsValid()
        {
            // Reading Boundary here triggers its lazy computation.
            if (Boundary == null)
            {
                StringExtensions.Log($"BoundaryElement.IsValid: Boundary is null for element {Element?.Element?.Id}, returning false");
                return false;
            }
            
            try
            {
                // Both checks are delegated to Region3; a region must pass IsValid before IsSimple
                // is tried.
                if (Boundary.IsValid() == false) 
                {
                    StringExtensions.Log($"BoundaryElement.IsValid: Boundary is not valid for element {Element?.Element?.Id}, returning false");
                    return false;
                }
                if (Boundary.IsSimple() == false)
                {
                    StringExtensions.Log($"BoundaryElement.IsValid: Boundary is not simple for element {Element?.Element?.Id}, returning false");
                    return false;
                }
                return true;
            }
            catch (Exception ex)
            {
                ex.Log($"BoundaryElement.IsValid: Exception validating boundary for element {Element?.Element?.Id}");
                StringExtensions.Log("BoundaryElement.IsValid: Returning false due to exception");
                return false;
            }
        }

        private BoundaryElement(ElementInfo element)
        {
            if (element == null)
            {
                StringExtensions.Log("BoundaryElement constructor: element is null (should not happen as Create() guards this)");
            }
            if (element?.Element == null)
            {
                StringExtensions.Log("BoundaryElement constructor: element.Element is null (should not happen as Create() guards this)");
            }
            // The null-forgiving assignment relies on the private constructor being reached only
            // through Create, which has already rejected null input.
            Element = element!;
        }

        /**
         *  P R O P E R T I E S
         */
        public ElementInfo Element { get; private set; }
        /// <summary>
        /// These four casts give at most one non-null result per element; elements admitted through
        /// allowAllElements can leave all four null, and UpperOffset and LowerOffset then fall
        /// through to 0.
        /// </summary>
        public Room? Room => Element.Element as Room;
        public Space? Space => Element.Element as Space;
        public Area? Area => Element.Element as Area;
        public Autodesk.Revit.DB.FilledRegion? Region => Element.Element as Autodesk.Revit.DB.FilledRegion;

        public string Name
        {
            get
            {
                if (Element == null || Element.Element == null)
                {
                    StringExtensions.Log("BoundaryElement.Name: Element is null, returning 'Unknown'");
                    return "Unknown";
                }
                
                try
                {
                    // The name comes from an element extension method; any exception there becomes
                    // "Unknown", which also becomes the ExtrusionDefinition name.
                    return Element.Element.GetBoundaryElementName();
                }
                catch (Exception ex)
                {
                    ex.Log($"BoundaryElement.Name: Exception getting name for element {Element.Element?.Id}");
                    StringExtensions.Log("BoundaryElement.Name: Returning 'Unknown' due to exception");
                    return "Unknown";
                }
            }
        }

        public Region3? Boundary 
        { 
            get
            {
                if (_Boundary == null)
                {
                    if (Element == null || Element.Element == null)
                    {
                        StringExtensions.Log("BoundaryElement.Boundary: Element is null, returning null");
                        return null;
                    }
                    
                    try
                    {
                        if (Element.Element is SpatialElement spatialElement)
                        {
                            // Spatial elements and filled regions supply their own boundary
                            // through extension methods.
                            _Boundary = spatialElement.GetBoundary();
                        }
                        else if (Element.Element is Autodesk.Revit.DB.FilledRegion filledRegion)
                        {
                            _Boundary = filledRegion.GetBoundary();
                        }
                        else
                        {
                            // Any other element uses the top face of its bounding box, shifted up
                            // by one unit along Z; a missing box leaves the boundary null.
                            _Boundary = Element.GetTopBoundingBox()?.Transform(Transform3.CreateTranslation(Vector3.UnitZ));
                        }
                        
                        if (_Boundary == null)
                        {
                            StringExtensions.Log($"BoundaryElement.Boundary: Failed to get boundary for element {Element.Element.Id}, returning null");
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"BoundaryElement.Boundary: Exception getting boundary for element {Element.Element?.Id}");
                        StringExtensions.Log("BoundaryElement.Boundary: Returning null due to exception");
                    }
                }
                return _Boundary;
            }
        }

        public Vector3 InsertionPoint
        {
            get
            {
                if (_InsertionPoint == null)
                {
                    if (Element == null || Element.Element == null)
                    {
                        StringExtensions.Log("BoundaryElement.InsertionPoint: Element is null, returning zero vector");
                        return Vector3.Origin;
                    }
                    
                    try
                    {
                        // The branch order matters: spatial elements and filled regions use their
                        // own center point, and only other elements fall back to the boundary
                        // centroid.
                        if (Element.Element is SpatialElement spatialElement)
                        {
                            _InsertionPoint = spatialElement.GetCenterPoint();
                        }
                        else if (Element.Element is Autodesk.Revit.DB.FilledRegion filledRegion)
                        {
                            _InsertionPoint = filledRegion.GetCenterPoint();
                        }
                        else if (Boundary != null)
                        {
                            _InsertionPoint = Boundary.Centroid();
                        }
                        else
                        {
                            StringExtensions.Log("BoundaryElement.InsertionPoint: Boundary is null, returning zero vector");
                            return Vector3.Origin;
                        }
                        
                        if (_InsertionPoint == null)
                        {
                            StringExtensions.Log($"BoundaryElement.InsertionPoint: Failed to get insertion point for element {Element.Element.Id}, returning zero vector");
                            return Vector3.Origin;
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"BoundaryElement.InsertionPoint: Exception getting insertion point for element {Element.Element?.Id}");
                        StringExtensions.Log("BoundaryElement.InsertionPoint: Returning zero vector due to exception");
                        return Vector3.Origin;
                    }
                }
                // The cached value is returned only after a successful lookup; each failure path
                // returns the origin without caching it.
                return _InsertionPoint;
            }
        }

        public Level? Level
        {
            get
            {
                if (Element == null || Element.Element == null)
                {
                    StringExtensions.Log("BoundaryElement.Level: Element is null, returning null");
                    return null;
                }
                
                try
                {
                    // Only spatial elements report a level; filled regions and other elements give
                    // null.
                    if (Element.Element is SpatialElement spatialElement)
                    {
                        return spatialElement.Level;
                    }
                    return null;
                }
                catch (Exception ex)
                {
                    ex.Log($"BoundaryElement.Level: Exception getting level for element {Element.Element?.Id}");
                    StringExtensions.Log("BoundaryElement.Level: Returning null due to exception");
                    return null;
                }
            }
        }

        public Vector3 ValidatePointRelativeToLevelZ(Vector3 point)
        {
            // Vector3 looks like a reference type here, so a null point is logged and replaced by
            // the origin.
            if (point == null)
            {
                StringExtensions.Log("BoundaryElement.ValidatePointRelativeToLevelZ: point is null, returning zero vector");
                return Vector3.Origin;
            }
            
            try
            {
                // Equal offsets, which include the case where both fell back to 0, switch the
                // check off and return the point unchanged.
                if (this.LowerOffset == this.UpperOffset)
                {
                    return point;
                }

                // The range check is inclusive at both ends. With LowerOffset -0.5 and UpperOffset
                // 2.5, a point at Z 1 is kept, while a point at Z 3 or Z -1 is moved to Z -0.5.
                // Out-of-range points always move to the lower bound, not to the nearer one. Point
                // Z is compared directly with the offsets, so it must use the same reference as
                // they do; for rooms and spaces that reference is the boundary's center height.
                if (point.Z <= this.UpperOffset && point.Z >= this.LowerOffset)
                {
                    return point;
                }

                // Each call reads UpperOffset and LowerOffset again, which repeats their
                // bounding-box and boundary lookups.
                return point.WithZ(this.LowerOffset);
            }
            catch (Exception ex)
            {
                ex.Log($"BoundaryElement.ValidatePointRelativeToLevelZ: Exception validating point for element {Element?.Element?.Id}");
                StringExtensions.Log("BoundaryElement.ValidatePointRelativeToLevelZ: Returning original point due to exception");
                return point;
            }
        }

        public double UpperOffset
        {
            get
            {
                try
                {
                    // Passing null to get_BoundingBox asks Revit for the model bounding box
                    // instead of a view-specific one.
                    if (this.Room != null)
                    {
                        var roomBBox = this.Room.get_BoundingBox(null);
                        if (roomBBox == null)
                        {
                            StringExtensions.Log($"BoundaryElement.UpperOffset: BoundingBox is null for Room {Room.Id}, returning 0");
                            return 0;
                        }
                        
                        if (Boundary?.BoundingBox == null)
                        {
                            StringExtensions.Log($"BoundaryElement.UpperOffset: Boundary.BoundingBox is null for Room {Room.Id}, returning 0");
                            return 0;
                        }
                        
                        // For rooms the offset is the top of the room volume minus the boundary's
                        // center height; a boundary at Z 10 with a room box top at Z 19 gives 9.
                        return roomBBox.Max.Z - Boundary.BoundingBox.Center.Z;
                    }
                    
                    if (this.Space != null)
                    {
                        var spaceBBox = this.Space.get_BoundingBox(null);
                        if (spaceBBox == null)
                        {
                            StringExtensions.Log($"BoundaryElement.UpperOffset: BoundingBox is null for Space {Space.Id}, returning 0");
                            return 0;
                        }
                        
                        if (Boundary?.BoundingBox == null)
                        {
                            StringExtensions.Log($"BoundaryElement.UpperOffset: Boundary.BoundingBox is null for Space {Space.Id}, returning 0");
                            return 0;
                        }
                        
                        // Spaces use the same rule as rooms, based on the space's own bounding
                        // box.
                        return spaceBBox.Max.Z - Boundary.BoundingBox.Center.Z;
                    }
                    
                    if (this.Area != null)
                    {
                        // Areas and filled regions have no volume of their own, so they read the
                        // offset from a shared parameter instead.
                        return this.Area.SharedParameter(SharedParameter.UpperOffset).AsDouble();
                    }
                    
                    if (this.Region != null)
                    {
                        return this.Region.SharedParameter(SharedParameter.UpperOffset).AsDouble();
                    }
                    
                    // Elements admitted only through allowAllElements end up here with an offset
                    // of 0.
                    return 0;
                }
                catch (Exception ex)
                {
                    ex.Log($"BoundaryElement.UpperOffset: Exception getting upper offset for element {Element?.Element?.Id}");
                    StringExtensions.Log("BoundaryElement.UpperOffset: Returning 0 due to exception");
                    return 0;
                }
            }
        }

        public double LowerOffset
        {
            get
            {
                try
                {
                    if (this.Room != null)
                    {
                        var roomBBox = this.Room.get_BoundingBox(null);
                        if (roomBBox == null)
                        {
                            StringExtensions.Log($"BoundaryElement.LowerOffset: BoundingBox is null for Room {Room.Id}, returning 0");
                            return 0;
                        }
                        
                        if (Boundary?.BoundingBox == null)
                        {
                            StringExtensions.Log($"BoundaryElement.LowerOffset: Boundary.BoundingBox is null for Room {Room.Id}, returning 0");
                            return 0;
                        }
                        
                        // For rooms this is the bottom of the room box minus the boundary's center
                        // height; a floor-level boundary at Z 10 with a box bottom at Z 10 gives
                        // 0.
                        return roomBBox.Min.Z - Boundary.BoundingBox.Center.Z;
                    }
                    
                    if (this.Space != null)
                    {
                        var spaceBBox = this.Space.get_BoundingBox(null);
                        if (spaceBBox == null)
                        {
                            StringExtensions.Log($"BoundaryElement.LowerOffset: BoundingBox is null for Space {Space.Id}, returning 0");
                            return 0;
                        }
                        
                        if (Boundary?.BoundingBox == null)
                        {
                            StringExtensions.Log($"BoundaryElement.LowerOffset: Boundary.BoundingBox is null for Space {Space.Id}, returning 0");
                            return 0;
                        }
                        
                        // Spaces follow the room rule, using the space's bounding box.
                        return spaceBBox.Min.Z - Boundary.BoundingBox.Center.Z;
                    }
                    
                    if (this.Area != null)
                    {
                        // Areas and filled regions read the lower offset from the matching shared
                        // parameter.
                        return this.Area.SharedParameter(SharedParameter.LowerOffset).AsDouble();
                    }
                    
                    if (this.Region != null)
                    {
                        return this.Region.SharedParameter(SharedParameter.LowerOffset).AsDouble();
                    }
                    
                    // A result of 0 here, together with an upper offset of 0, makes
                    // ValidatePointRelativeToLevelZ accept any point.
                    return 0;
                }
                catch (Exception ex)
                {
                    ex.Log($"BoundaryElement.LowerOffset: Exception getting lower offset for element {Element?.Element?.Id}");
                    StringExtensions.Log("BoundaryElement.LowerOffset: Returning 0 due to exception");
                    return 0;
                }
            }
        }

        public SurfaceGeometry3 SolidGeometry
        {
            get
            {
                if (_SolidGeometry == null)
                {
                    if (Element == null || Element.Element == null)
                    {
                        StringExtensions.Log("BoundaryElement.SolidGeometry: Element is null, returning empty SurfaceGeometry3");
                        return new SurfaceGeometry3();
                    }
                    
                    try
                    {
                        // Only rooms and spaces produce surfaces; areas, although they are spatial
                        // elements, fall to the else branch and get an empty geometry.
                        if (Element.Element is Room || Element.Element is Space)
                        {
                            _SolidGeometry = ((SpatialElement)Element.Element).GetSurfaces();
                            if (_SolidGeometry == null)
                            {
                                StringExtensions.Log($"BoundaryElement.SolidGeometry: GetSurfaces returned null for element {Element.Element.Id}, using empty SurfaceGeometry3");
                                _SolidGeometry = new SurfaceGeometry3();
                            }
                        }
                        else
                        {
                            _SolidGeometry = new SurfaceGeometry3();
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"BoundaryElement.SolidGeometry: Exception getting surfaces for element {Element.Element?.Id}");
                        StringExtensions.Log("BoundaryElement.SolidGeometry: Returning empty SurfaceGeometry3 due to exception");
                        _SolidGeometry = new SurfaceGeometry3();
                    }
                }
                return _SolidGeometry;
            }
        }

        public ExtrusionDefinition? ExtrusionDefinition
        {
            get
            {
                if (_ExtrusionDefinition == null)
                {
                    try
                    {
                        // A missing boundary returns null without caching, so the next read tries
                        // to build the definition again.
                        if (Boundary == null)
                        {
                            StringExtensions.Log($"BoundaryElement.ExtrusionDefinition: Boundary is null for element {Element?.Element?.Id}, returning null");
                            return null;
                        }
                        
                        // The definition combines the name, the boundary and both offsets, so this
                        // line can trigger every one of those lazy lookups.
                        _ExtrusionDefinition = new ExtrusionDefinition(Name, Boundary, LowerOffset, UpperOffset);
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"BoundaryElement.ExtrusionDefinition: Exception creating extrusion definition for element {Element?.Element?.Id}");
                        StringExtensions.Log("BoundaryElement.ExtrusionDefinition: Returning null due to exception");
                        return null;
                    }
                }
                return _ExtrusionDefinition;
            }
        }

        public List<CalcPointsDefinitionInstance> CalcPointsDefinitions
        {
            get
            {
                if (_CalcPointsDefinitions == null)
                {
                    if (Element == null || Element.Element == null)
                    {
                        StringExtensions.Log("BoundaryElement.CalcPointsDefinitions: Element is null, returning empty list");
                        return new List<CalcPointsDefinitionInstance>();
                    }
                    
                    try
                    {
                        // The calc-point definitions come from a static command cache keyed by the
                        // Revit element; the materialised list is kept until it is invalidated.
                        _CalcPointsDefinitions = ElumToolsCommandCache.GetCalcPointsDefinitionInstances(Element.Element).ToList();
                        if (_CalcPointsDefinitions == null)
                        {
                            StringExtensions.Log($"BoundaryElement.CalcPointsDefinitions: GetCalcPointsDefinitionInstances returned null for element {Element?.Element?.Id}, using empty list");
                            _CalcPointsDefinitions = new List<CalcPointsDefinitionInstance>();
                        }
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"BoundaryElement.CalcPointsDefinitions: Exception getting calc points definitions for element {Element.Element?.Id}");
                        StringExtensions.Log("BoundaryElement.CalcPointsDefinitions: Returning empty list due to exception");
                        _CalcPointsDefinitions = new List<CalcPointsDefinitionInstance>();
                    }
                }
                return _CalcPointsDefinitions;
            }
        }
        
        /// <summary>
        /// Invalidates the cached calcpoints definitions, forcing fresh data on next access.
        /// </summary>
        public void InvalidateCalcPointsDefinitions()
        {
            _CalcPointsDefinitions = null;
        }

        internal List<ElementInfo> GetAssociatedLuminaires(Phase phase, List<ElementId> ignoreElements)
        {
            // Every precondition failure returns a new empty list, so callers cannot tell "no
            // luminaires" apart from "lookup failed".
            if (Element == null || Element.Element == null)
            {
                StringExtensions.Log("BoundaryElement.GetAssociatedLuminaires: Element is null, returning empty list");
                return new List<ElementInfo>();
            }
            
            if (Element.Element.Document == null)
            {
                StringExtensions.Log($"BoundaryElement.GetAssociatedLuminaires: Document is null for element {Element.Element.Id}, returning empty list");
                return new List<ElementInfo>();
            }
            
            // Reading ExtrusionDefinition here builds it, and through it the boundary and offsets,
            // if they are not cached yet.
            if (this.ExtrusionDefinition == null)
            {
                StringExtensions.Log($"BoundaryElement.GetAssociatedLuminaires: ExtrusionDefinition is null for element {Element.Element.Id}, returning empty list");
                return new List<ElementInfo>();
            }
            
            try
            {
                // A single-extrusion calculation solid is built from this element's definition;
                // the three zero arguments are passed unchanged to the creator.
                var calculationSolidCreator = new ExtrusionCalculationSolidCreator(
                    Element.Element.Document,
                    new ExtrusionDefinition[] { this.ExtrusionDefinition },
                    0, 0, 0);
                
                if (calculationSolidCreator == null || calculationSolidCreator.CalculationSolid == null)
                {
                    StringExtensions.Log($"BoundaryElement.GetAssociatedLuminaires: CalculationSolid is null for element {Element.Element.Id}, returning empty list");
                    return new List<ElementInfo>();
                }
                
                var solid = calculationSolidCreator.CalculationSolid;
                // The solid, the phase and the elements to ignore are passed to the document-level
                // luminaire query, whose list is returned as is.
                var result = Element.Element.Document.GetAssociatedLuminaires(solid, phase, ignoreElements);
                
                if (result == null)
                {
                    StringExtensions.Log($"BoundaryElement.GetAssociatedLuminaires: GetAssociatedLuminaires returned null for element {Element.Element.Id}, returning empty list");
                    return new List<ElementInfo>();
                }
                
                return result;
            }
            catch (Exception ex)
            {
                ex.Log($"BoundaryElement.GetAssociatedLuminaires: Exception getting associated luminaires for element {Element.Element?.Id}");
                StringExtensions.Log("BoundaryElement.GetAssociatedLuminaires: Returning empty list due to exception");
                return new List<ElementInfo>();
            }
        }
    }
}
