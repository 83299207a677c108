using Autodesk.Revit.DB;

using Valrefen.Core;

using Microsoft.VisualBasic;
using Material = Autodesk.Revit.DB.Material;

namespace Valrefen.Revit
{
	/// <summary>
	/// A class that represents a daylight portal in Revit's schema
	/// </summary>
	[System.Runtime.Versioning.SupportedOSPlatform("windows")]
	public class DaylightPortal
	{
		private double ExteriorOffset = 0.25;
		private double MinimumRadius = 2;
		private double MaximumRadius = 10;
		private double MaximumTiltAngle = 85;
		public bool DebugMode { get; set; }
		private Dictionary<Document, MaterialMap> MaterialMaps;
		private Transform Transform;
		private Element _Element;
		private Element _Host;
		private Document _HostDocument;
		private bool? _IsValid;
		private Vector3 _InteriorDirection;
		private OrientedBoundingBox _BoundingBox;
		private Surface3 _TransitionSurface;
		private MaterialMapInfo _TransitionSurfaceMaterial;
		private double _TransitionSurfaceTransmittance;
		private double _TransparentSurfaceArea;
		private double _TranslucentSurfaceArea;
		private ISurfaceGeometry _ExteriorGeometry;
		private ISurfaceGeometry _InteriorGeometry;
		private ISurfaceGeometry _UnknownGeometry;
		private ISurfaceGeometry _AllGeometry;
		private Transform3 _ExteriorTransform;
		private Solid _ExteriorSolid;

		/// <summary>
		/// Creates a daylight portal from given Revit element
		/// </summary>
		/// <param name="element">The element which is a daylight portal in the Revit schema</param>
		public static DaylightPortal Create(Element element, Dictionary<Document, MaterialMap> materialMaps)
		{
			return Create(element, materialMaps, null, element.Document);
		}

		/// <summary>
		/// Creates a daylight portal from given Revit element, assuming it's hosted by another layer
		/// </summary>
		/// <param name="element">The element which is a daylight portal in the Revit schema</param>
		/// <param name="hostDocument">The host-containing document</param>
		public static DaylightPortal Create(Element element, Dictionary<Document, MaterialMap> materialMaps, Transform transform, Document hostDocument)
		{
			try
			{
				// Every rejection returns null rather than throwing. Callers treat null as "not a
				// daylight portal".
				if (element is null) return null;
				if (element.get_BoundingBox(null) is null) return null;
				if (element is not FamilyInstance fi) return null;
				if (FamilyInstanceHostInfo.Create(fi) is not FamilyInstanceHostInfo fhi) return null;
				switch (fhi.HostingBehavior)
				{
					case FamilyHostingBehavior.Wall:
						if (fhi.HostElement is Wall wall)
						{
							// Only openings in exterior walls count. Interior wall openings fall
							// through to null.
							if (!wall.IsExterior()) break;
							return new DaylightPortal(element, fi.Host, materialMaps, transform, hostDocument);
						}
						else if (fhi.HostElement is FaceWall faceWall)
						{
							if (!faceWall.IsExterior()) break;
							return new DaylightPortal(element, fi.Host, materialMaps, transform, hostDocument);
						}
						break;
					case FamilyHostingBehavior.Roof:
						// A roof-hosted instance whose host is not a RoofBase throws here. The
						// catch below logs it and returns null.
						_ = (RoofBase)fhi.HostElement;
						return new DaylightPortal(element, fi.Host, materialMaps, transform, hostDocument);
					case FamilyHostingBehavior.Face:
						if (fhi.HostElement is RoofBase)
							return new DaylightPortal(element, fi.Host, materialMaps, transform, hostDocument);
						break;
				}
			}
			catch (Exception ex)
			{
				// Errors are logged and swallowed, so one bad element does not stop processing the
				// rest.
				ex.Log(ExceptionMode.None, $"Error creating daylight portal:  {element.FullName()}");
				return null;
			}
			return null;
		}

		/// <summary>
		/// Creates a daylight portal
		/// </summary>
		/// <param name="element">The element which is a daylight portal in the Revit schema</param>
		private DaylightPortal(Element element, Element host, Dictionary<Document, MaterialMap> materialMaps, Transform transform, Document hostDocument)
		{
			_Element = element;
			_Host = host;
			// A null transform means the element sits in the host document itself.
			transform = transform ?? Transform.Identity;
			Transform = transform;
			MaterialMaps = materialMaps;
			_HostDocument = hostDocument;
		}

		/// <summary>
		/// The element
		/// </summary>
		public Element Element => _Element;

		/// <summary>
		/// The host element
		/// </summary>
		public Element Host => _Host;

		/// <summary>
		/// The host document
		/// </summary>
		public Document HostDocument => _HostDocument;

		/// <summary>
		/// A value indicating whether the object is valid
		/// </summary>
		public bool IsValid
		{
			get
			{
				// The first access runs the extraction. An invalid portal stays false and is not
				// recomputed.
				if (_IsValid is null) ExtractGeometry();
				return _IsValid.Value;
			}
		}
		/// <summary>
		/// The "interior direction"
		/// </summary>
		public Vector3 InteriorDirection
		{
			get
			{
				if (_InteriorDirection is null) _InteriorDirection = CalculateInteriorDirection();
				return _InteriorDirection;
			}
		}
		private Vector3 CalculateInteriorDirection()
		{
			var fi = (FamilyInstance)Element;
			Vector3 interiorDirection = null;
			// Each host kind derives the inward normal differently. Any branch that leaves it null
			// falls back to facing orientation at the end.
			if (Host is RoofBase)
			{
				if (fi is Panel)
				{
					interiorDirection = fi.FacingOrientation.ToVector3();
					// On roofs, interior is assumed to point downward, so an upward facing is
					// reversed.
					if (interiorDirection.Z > 0)
						interiorDirection = -interiorDirection;
				}
				else
				{
					// Instance-local -Z is carried into world space as a direction.
					interiorDirection = fi.GetTransform().Inverse.ToTransform3().Inverse.Transform(-Vector3.UnitZ, true, false).Unit();
				}
			}
			else if (Host is Wall)
			{
				var wall = (Wall)Host;
				var locationCurve = ((LocationCurve)wall.Location).Curve;
				if (fi is Panel)
				{
					interiorDirection = fi.FacingOrientation.ToVector3();
					if (fi.FacingFlipped)
						interiorDirection = -interiorDirection;
					// Curtain panel facing follows the wall's own side convention, so the wall's
					// flip state decides the sign.
					if (!wall.Flipped)
						interiorDirection = -interiorDirection;
				}
				else
				{
					var orientation = fi.FacingOrientation.ToVector3();
					if (fi.FacingFlipped)
						orientation = -orientation;
					var locationCurveTangent = locationCurve.ComputeDerivatives(fi.HostParameter, false).BasisX.ToVector3().Unit();//Computes the derivatives of the curve at a given parameter.
					// Tangent crossed with up gives a horizontal normal to the location line,
					// taken as the exterior side before the wall's flip is applied.
					var exteriorDirection = Vector3.CrossProduct(locationCurveTangent, Vector3.UnitZ);
					if (wall.Flipped)
						exteriorDirection = -exteriorDirection;
					// Keeps facing when it agrees with the exterior normal, otherwise reverses it.
					// A perpendicular result counts as agreement.
					if (Vector3.AngleCosine(orientation, exteriorDirection) >= 0)
						interiorDirection = orientation;
					else
						interiorDirection = -orientation;
				}
			}
			else if (Host is FaceWall)
			{
				var faceWall = (FaceWall)Host;
				if (fi is Panel)
				{
					interiorDirection = fi.FacingOrientation.ToVector3();
					if (fi.FacingFlipped)
						interiorDirection = -interiorDirection;
				}
				else
				{
					// The largest exterior face stands in for the whole face wall.
					var faceWallFace = faceWall.GetExteriorFaces().EmptyIfNullValrefen().MaxBy(f => f.Area);
					if (faceWallFace is not null)
					{
						var orientation = fi.FacingOrientation.ToVector3();
						if (fi.FacingFlipped)
							orientation = -orientation;

						// The point is moved 5 along the facing before projecting, so it lands on
						// the face's side nearest the opening.
						var hostFaceOrigin = ((LocationPoint)fi.Location).Point.ToVector3().Transform(Transform3.CreateTranslation(5 * orientation));
						var faceWallFaceUv = faceWallFace.Project(hostFaceOrigin.ToXYZ())?.UVPoint;
						if (faceWallFaceUv is not null)
						{
							// The face normal is reversed before comparing with the facing.
							var exteriorDirection = faceWallFace.ComputeNormal(faceWallFaceUv).ToVector3().Reverse(); //Computes a normal to this face and returns it in the output variable normal at the specified UV point.
							if (Vector3.AngleCosine(orientation, exteriorDirection) >= 0)
							{
								interiorDirection = orientation;
							}
							else
							{
								interiorDirection = -orientation;
							}
						}
					}
				}
			}
			if (interiorDirection is null)
			{
				interiorDirection = fi.FacingOrientation.ToVector3();
				if (fi.FacingFlipped)
					interiorDirection = -interiorDirection;
			}
			return interiorDirection;
		}

		/// <summary>
		/// The solid-valrefen bounding box
		/// </summary>
		public OrientedBoundingBox BoundingBox
		{
			get
			{
				if (_BoundingBox is null) ExtractGeometry();
				return _BoundingBox;
			}
		}

		/// <summary>
		/// The transitional surface from the interior to exterior
		/// </summary>
		public Surface3 TransitionSurface
		{
			get
			{
				if (_TransitionSurface is null) ExtractGeometry();
				return _TransitionSurface;
			}
		}

		/// <summary>
		/// The material of the transitional surface from the interior to exterior
		/// </summary>
		public MaterialMapInfo TransitionSurfaceMaterial
		{
			get
			{
				if (_TransitionSurfaceMaterial is null) ExtractGeometry();
				return _TransitionSurfaceMaterial;
			}
		}

		/// <summary>
		/// The transmittance of the transitional surface from the interior to exterior
		/// </summary>
		public double TransitionSurfaceTransmittance
		{
			// Zero until geometry has been extracted. Read IsValid or a geometry property first.
			get { return _TransitionSurfaceTransmittance; }
		}

		/// <summary>
		/// The surface type of the transitional surface from the interior to exterior
		/// </summary>
		public SurfaceType TransitionSurfaceType
		{
			get { return SurfaceType.Transparent; }
		}

		/// <summary>
		/// The combined transparent surface area of all faces
		/// </summary>
		public double TransparentSurfaceArea
		{
			get { return _TransparentSurfaceArea; }
		}

		/// <summary>
		/// The combined translucent surface area of all faces
		/// </summary>
		public double TranslucentSurfaceArea
		{
			get { return _TranslucentSurfaceArea; }
		}

		/// <summary>
		/// The exterior face solid-valrefen structures
		/// </summary>
		public ISurfaceGeometry ExteriorGeometry
		{
			get
			{
				if (_ExteriorGeometry is null) ExtractGeometry();
				return _ExteriorGeometry;
			}
		}

		/// <summary>
		/// The interior face solid-valrefen structures
		/// </summary>
		public ISurfaceGeometry InteriorGeometry
		{
			get
			{
				if (_InteriorGeometry is null) ExtractGeometry();
				return _InteriorGeometry;
			}
		}

		/// <summary>
		/// The unknown, undetermined direction (exterior or interior) face solid-valrefen structures
		/// </summary>
		public ISurfaceGeometry UnknownGeometry
		{
			get
			{
				if (_UnknownGeometry is null) ExtractGeometry();
				return _UnknownGeometry;
			}
		}

		/// <summary>
		/// All the transparent and translucent face solid-valrefen structures
		/// </summary>
		public ISurfaceGeometry AllGeometry
		{
			get
			{
				if (_AllGeometry is null)
					_AllGeometry = new SurfaceGeometry3(new ISurfaceGeometry[] { ExteriorGeometry, InteriorGeometry, UnknownGeometry });
				return _AllGeometry;
			}
		}


		public Transform3 ExteriorTransform
		{
			get
			{
				if (_ExteriorTransform is null) ExtractGeometry();
				return _ExteriorTransform;
			}
		}

		public Solid ExteriorSolid
		{
			get
			{
				if (_ExteriorSolid is null)
					_ExteriorSolid = CreateExteriorSolid();
				return _ExteriorSolid;
			}
		}


		private Solid CreateExteriorSolid()
		{
			if (DebugMode && double.TryParse(Microsoft.VisualBasic.Interaction.InputBox("MaximumRadius = ", "", ""), out var maximumRadius))
				MaximumRadius = maximumRadius;


			LineString3 arc1 = LineString3.CreateCircularArc(
				new Vector3(0, 0, 0),
				new Vector3(0, 0, MinimumRadius),
				new Vector3(MinimumRadius, 0, 0),
				ValrefenUnitConversion.ToRadians(0),
				ValrefenUnitConversion.ToRadians(MaximumTiltAngle),
				ValrefenUnitConversion.ToRadians(5)
				);

			LineString3 arc2 = LineString3.CreateCircularArc(
				new Vector3(0, 0, 0),
				new Vector3(MaximumRadius, 0, 0),
				new Vector3(0, 0, MaximumRadius),
				ValrefenUnitConversion.ToRadians(90 - MaximumTiltAngle),
				ValrefenUnitConversion.ToRadians(90),
				ValrefenUnitConversion.ToRadians(5)
				);

			var nodes = new List<Vector3>();
			nodes.AddRange(arc1.Nodes);
			nodes.AddRange(arc2.Nodes);

			var region = new Region3(new Surface3(new Polygon3(nodes)));

			int firstAngle = 0; //start of the sweep
			double secondAngle = 2 * Math.PI; //end of the sweep

			return Element.Document.CreateRevolution(region, firstAngle, secondAngle, ExteriorTransform);
		}

		private void ExtractGeometry()
		{
			var instanceTransform = ((FamilyInstance)Element).GetTransform().Inverse.ToTransform3();
			var boundingBox = Element.get_BoundingBox(null);
			var size = (boundingBox.Max - boundingBox.Min).ToVector3();
			var radius = size.Magnitude();

			var origin = Vector3.MidPoint(boundingBox.Max.ToVector3(), boundingBox.Min.ToVector3()).Transform(instanceTransform);
			// Rotation only, with no translation, so the world direction becomes a direction in
			// the instance's own frame.
			var interiorDirection = InteriorDirection.Transform(instanceTransform, true, false);//The interior direction of the instance relative to its own transform
			//Move the instance to the origin, then align its interior direction to (0,0,1), so that any planes are perpendicular to (0,0,1)
			var instanceTransform1 = instanceTransform.TranslateToOrigin(origin).RotateAlign(interiorDirection, Vector3.UnitZ);

			// Solids come out already centred and rotated, so the glazing faces are perpendicular
			// to Z and the clipping plane can be a flat rectangle at one Z height.
			var solids = GeometryParser.GetSolidsFromElement(Element, instanceTransform1.ToTransform());

			// The plane is found in the instance's aligned frame, so its distance from origin is a
			// Z height, and null means the opening has no glazing faces.
			var transitionSurfacePlane = CalculateTransitionSurfacePlane(solids);
			if (transitionSurfacePlane is null)
			{
				_IsValid = false;
				return;
			}

			// The bounding-box diagonal is at least as long as any extent of the element. A square
			// twice that wide, extruded that far each way, covers the whole element from either
			// side of the plane. For example, a diagonal of 3 gives a 6 by 6 rectangle extruded 6
			// each way.
			var width = radius * 2;
			Region3 clippingSurface = new Region3(new Surface3(Polygon3.CreateRectangle(width, width, new Vector3(0, 0, transitionSurfacePlane.DistanceFromOrigin))));

			var solidOptions = new SolidOptions(HostDocument.GetOrCreateClippingSolidMaterialId(), HostDocument.GetClippingSolidGraphicsStyleId());
			// Extruding against the normal makes this the exterior half-space, because interior
			// was aligned to +Z.
			var exteriorClippingSolid = Element.Document.CreateExtrusion(clippingSurface, -clippingSurface.UnitNormal, width, solidOptions);
			var interiorClippingSolid = Element.Document.CreateExtrusion(clippingSurface, clippingSurface.UnitNormal, width, solidOptions);
			ExtractGeometry(solids, exteriorClippingSolid, interiorClippingSolid);


			var allGeometryBoundingBox = new AxisAlignedBoundingBox3(AllGeometry);
			// The box is measured in the aligned frame. Its transform carries it back, centred on
			// the geometry's centre.
			_BoundingBox = new OrientedBoundingBox(allGeometryBoundingBox, instanceTransform1.TranslateToOrigin(allGeometryBoundingBox.Center).Inverse);


			// Maps aligned-frame results back into the instance's world position and then through
			// the link transform, so the outputs are in host-document coordinates.
			var transform = instanceTransform1.Inverse.PreMultiply(Transform.ToTransform3());


			// Built in the aligned frame at the glazing plane height, sized to the geometry's XY
			// extent, then transformed with everything else.
			_TransitionSurface = new Surface3(Polygon3.CreateRectangle(BoundingBox.Size.X, BoundingBox.Size.Y, new Vector3(allGeometryBoundingBox.Center.X, allGeometryBoundingBox.Center.Y, transitionSurfacePlane.DistanceFromOrigin)));

			_TransitionSurface = _TransitionSurface.Transform(transform);
			_ExteriorGeometry = _ExteriorGeometry.Transform(transform);
			_InteriorGeometry = _InteriorGeometry.Transform(transform);
			_UnknownGeometry = _UnknownGeometry.Transform(transform);
			_AllGeometry = null;
			// Set only after every cached field is filled. The lazy getters call ExtractGeometry
			// until their field is non-null.
			_IsValid = true;

			// Uses the reversed interior direction, so +Z points outdoors. The base sits
			// ExteriorOffset below the lowest geometry point, which is the exterior side in this
			// frame.
			_ExteriorTransform = Transform.ToTransform3().PreMultiply(instanceTransform.TranslateToOrigin(origin).RotateAlign(-interiorDirection, Vector3.UnitZ).Translate(new Vector3(0, 0, allGeometryBoundingBox.Minimum.Z - ExteriorOffset)).Inverse);
		}

		/// <summary>
		/// A method to extract the exterior, interior and unknown geometry from the solids of an element
		/// </summary>
		private void ExtractGeometry(List<Solid> solids, Solid exteriorClippingSolid, Solid interiorClippingSolid)
		{
			var exteriorSurfaces = new List<SurfaceGeometry3>();
			var interiorSurfaces = new List<SurfaceGeometry3>();
			var unknownSurfaces = new List<SurfaceGeometry3>();
			foreach (var solid in solids)
			{
				// A solid whose intersection with a half-space is null is sent whole to unknown.
				// The exterior and interior tests are independent.
				var exteriorSurface = Element.Document.ExecuteSolidBooleanOperation(exteriorClippingSolid, solid, BooleanOperationsType.Intersect);
				if (exteriorSurface is null)
					unknownSurfaces.Add(GeometryParser.CreateSurfacesFromSolid(solid, Element.Document.Title, true));
				else
					exteriorSurfaces.Add(GeometryParser.CreateSurfacesFromSolid(exteriorSurface, Element.Document.Title, true));


				var interiorSurface = Element.Document.ExecuteSolidBooleanOperation(interiorClippingSolid, solid, BooleanOperationsType.Intersect);
				if (interiorSurface is null)
					unknownSurfaces.Add(GeometryParser.CreateSurfacesFromSolid(solid, Element.Document.Title, true));
				else
					interiorSurfaces.Add(GeometryParser.CreateSurfacesFromSolid(interiorSurface, Element.Document.Title, true));
			}
			// Empty surface sets are dropped so they do not reach the bounding box or consumers.
			_ExteriorGeometry = new SurfaceGeometry3(exteriorSurfaces.Where(g => !g.IsEmpty));
			_InteriorGeometry = new SurfaceGeometry3(interiorSurfaces.Where(g => !g.IsEmpty));
			_UnknownGeometry = new SurfaceGeometry3(unknownSurfaces.Where(g => !g.IsEmpty));
		}

		/// <summary>
		/// Calculates the plane of the transitional surface from the faces with transparent or translucent materials
		/// </summary>
		private Plane3 CalculateTransitionSurfacePlane(List<Solid> solids)
		{
			double totalArea = 0;
			double totalWeightedTransmittance = 0;
			// The sums are reset here because each call recounts them from the given solids.
			_TransparentSurfaceArea = 0;
			_TranslucentSurfaceArea = 0;
			var materialsAndAreas = new Dictionary<ElementId, double>();
			var transitionSurfaceMaterialIds = GetTransitionSurfaceMaterialIds();
			var transitionSurfaceFacesGeometry = new List<ISurfaceGeometry>();

			foreach (var solid in solids)
			{
				foreach (Face face in solid.Faces)
				{
					if (face.MaterialElementId != ElementId.InvalidElementId)
					{
						MaterialMapInfo info = null;
						if (transitionSurfaceMaterialIds.TryGetValue(face.MaterialElementId, out info))
						{
							var area = face.Area;
							if (materialsAndAreas.ContainsKey(face.MaterialElementId))
								materialsAndAreas[face.MaterialElementId] += area;
							else
								materialsAndAreas[face.MaterialElementId] = area;
							totalArea += area;
							// Transparent and translucent faces both count toward transmittance
							// and total area, but their areas are kept apart.
							totalWeightedTransmittance += info.Transmittance * area;
							if (info.SurfaceType == SurfaceType.Transparent)
								_TransparentSurfaceArea += area;
							if (info.SurfaceType == SurfaceType.Translucent)
								_TranslucentSurfaceArea += area;
							transitionSurfaceFacesGeometry.Add(GeometryParser.CreateSurfacesFromFace(face, face.SurfaceMaterialId(Element.Document.Title)));
						}
					}
				}
			}

			// The area check also guards the division below against zero.
			if (transitionSurfaceFacesGeometry.Count == 0 ||
				NumericExtensions.AlmostEquals(totalArea, 0))
				return null;

			// The material with the largest summed area names the surface. Transmittance is still
			// averaged over all glazing materials.
			var priorityMaterialId = materialsAndAreas.MaxBy(x => x.Value).Key;
			_TransitionSurfaceMaterial = transitionSurfaceMaterialIds[priorityMaterialId];
			// Area-weighted mean transmittance. For example, 2 at 0.8 and 1 at 0.5 gives (1.6 +
			// 0.5) / 3 = 0.7.
			_TransitionSurfaceTransmittance = totalWeightedTransmittance / totalArea;
			AxisAlignedBoundingBox3 transitionSurfaceFaces = new AxisAlignedBoundingBox3(transitionSurfaceFacesGeometry);
			// The highest glazing face in Z is taken as the plane. Because +Z is interior, this is
			// the innermost glazing face.
			return new Plane3(new Vector3(0, 0, 1), transitionSurfaceFaces.Maximum.Z);
		}

		/// <summary>
		/// A method to filter material ids for transmittance and surface type
		/// </summary>
		private Dictionary<ElementId, MaterialMapInfo> GetTransitionSurfaceMaterialIds()
		{
			Dictionary<ElementId, MaterialMapInfo> result = new Dictionary<ElementId, MaterialMapInfo>();
			// The map must contain the element's own document. A missing key throws here.
			var materialMap = MaterialMaps[Element.Document];
			foreach (var elementId in Element.GetMaterialIdsAll())
			{
				var material = Element.Document.GetElement(elementId) as Material;
				if (material is not null)
				{
					MaterialMapInfo info = null;
					// Matched by material name, not id, so the map can serve any document whose
					// names agree. Elements without an entry are not glazing.
					if (materialMap.Map.TryGetValue(material.Name, out info))
					{
						if (info.SurfaceType == SurfaceType.Transparent || info.SurfaceType == SurfaceType.Translucent)
						{
							// GetMaterialIdsAll can repeat ids. The first entry wins.
							if (!result.ContainsKey(material.Id))
								result.Add(material.Id, info);
						}
					}
				}

			}
			return result;
		}
	}

}
