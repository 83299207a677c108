/*
 * Walks Revit element geometry and converts Revit faces, meshes, curve loops and boundary segments
 * into the Core surface, region, polygon and triangle-mesh types. ParseElement fetches an
 * element's geometry with the stored options and applies an optional transform. It then recurses
 * into geometry instances and raises an event for each solid, mesh and curve it meets. The private
 * SolidParser, SurfaceGeometryParser and CurveParser subscribe to those events to collect results
 * for the static shortcut methods. Planar faces become regions built from their edge loops, with
 * merged triangulation as the fallback, and other faces become triangle meshes. Material ids join
 * a group string and a Revit element id with a delimiter, and the helpers at the end split them
 * back apart.
 */
using System.Collections.Generic;
using System.Linq;
using BIM = Autodesk.Revit.DB;
using System;
using Valrefen.Core;
using System.Runtime.CompilerServices;

namespace Valrefen.Revit
{
	/// <summary>
	/// Instance members drive the event-based traversal, and static members do the geometry
	/// conversion and testing.
	/// </summary>
	[System.Runtime.Versioning.SupportedOSPlatform("windows")]
	public class GeometryParser
	{
		/// <summary>
		/// The Parsing and Parsed element handlers take the transform and a cancel flag by
		/// reference, so a subscriber can change the transform used for the element or stop it.
		/// </summary>
		public delegate void ParsedElementEventHandler(BIM.Element element, ref BIM.Transform transform, ref bool cancel);
		public delegate void ParsingElementEventHandler(BIM.Element element, ref BIM.Transform transform, ref bool cancel);
		public delegate void ParsedGeometryElementEventHandler(BIM.GeometryElement geometryElement, ref BIM.Transform transform);
		public delegate void ParsingGeometryElementEventHandler(BIM.GeometryElement geometryElement, ref BIM.Transform transform);
		public delegate void ParsedGeometryInstanceEventHandler(BIM.GeometryInstance geometryInstance);
		public delegate void ParsingGeometryInstanceEventHandler(BIM.GeometryInstance geometryInstance);
		public delegate void ParseSolidEventHandler(BIM.Solid solid);
		public delegate void ParseMeshEventHandler(BIM.Mesh mesh);
		public delegate void ParseCurveEventHandler(BIM.Curve curve);
		
		#region Geometry Options
		/// <summary>
		/// Options passed to Element.get_Geometry on every ParseElement call, so the detail level
		/// and reference settings chosen here decide which geometry the events report.
		/// </summary>
		public BIM.Options GeometryOptions { get; set; }
		#endregion
		
		#region Events
		/// <summary>
		/// Events fire in nesting order: ParsingElement, then for each geometry element Parsing,
		/// per-object events and Parsed, then ParsedElement last. Instance events wrap the
		/// recursion into instance geometry.
		/// </summary>
		public event ParsingElementEventHandler ParsingElement;
		public event ParsedElementEventHandler ParsedElement;
		public event ParsingGeometryElementEventHandler ParsingGeometryElement;
		public event ParsedGeometryElementEventHandler ParsedGeometryElement;
		public event ParsingGeometryInstanceEventHandler ParsingGeometryInstance;
		public event ParsedGeometryInstanceEventHandler ParsedGeometryInstance;
		public event ParseSolidEventHandler ParseSolid;
		public event ParseMeshEventHandler ParseMesh;
		public event ParseCurveEventHandler ParseCurve;
		#endregion
		
		#region Properties
		/// <summary>
		/// Set at the start of ParseElement and cleared only on a successful finish, so handlers
		/// can read the element being parsed; after a cancel it still holds that element.
		/// </summary>
		public BIM.Element? Element { get; set; }
		/// <summary>
		/// Per-call cancel state; handlers write to it through the ref argument that the
		/// ParseElement steps copy in and out.
		/// </summary>
		private bool Cancel { get; set; }
		#endregion

		/// <summary>
		/// The options are stored as given; ParseElement passes them straight to get_Geometry.
		/// </summary>
		public GeometryParser(BIM.Options geometryOptions)
		{
			GeometryOptions = geometryOptions;
		}

		/// <summary>
		/// Starts a top-level parse with no transform and with ParsingElement enabled.
		/// </summary>
		public bool ParseElement(BIM.Element element)
		{
			BIM.Transform nullTransform = null;
			return ParseElement(element, ref nullTransform, false);
		}

		// Passing a reference parameter causes a different overload resolution using the first ParseElement function
        public bool ParseElement(BIM.Element element, ref BIM.Transform transform, bool elementIsInitialized)
        {
			// Reset per call, so a cancel from an earlier element does not carry over to this one.
			Element = element;
			Cancel = false;

			// A caller that has already handled the pre-parse step passes true to skip
			// ParsingElement; a handler may still swap in a transform here.
			if (!elementIsInitialized)
			{
				// Events cannot pass a property by reference, so the flag goes through a local and
				// is copied back after the handlers run.
				bool cancel = Cancel;
				ParsingElement?.Invoke(element, ref transform, ref cancel);
				Cancel = cancel;
			}

			// This check comes after ParsingElement, so handlers can be invoked with a null
			// element.
			if (element == null)
				return false;

			if (Cancel)
				return false;

			// A null geometry result skips traversal but still raises ParsedElement below.
			BIM.GeometryElement? geometryElement = element.get_Geometry(GeometryOptions);

            if (geometryElement != null)
			    ParseGeometryElement(geometryElement, ref transform);

			// ParsedElement can also cancel; in that case the method returns false even though its
			// geometry events have already fired.
			bool cancel2 = Cancel;
			ParsedElement?.Invoke(element, ref transform, ref cancel2);
			Cancel = cancel2;

			if (Cancel)
				return false;

			// Cleared only here, so Element stays non-null during every event raised for this
			// element.
			Element = null;

			return true;
		}

		/// <summary>
		/// Applies the transform, announces the geometry element, dispatches each contained object
		/// by type, then announces completion.
		/// </summary>
		private void ParseGeometryElement(BIM.GeometryElement geometryElement, ref BIM.Transform transform)
		{
			if (geometryElement == null)
				return;

			// The transform is applied before ParsingGeometryElement fires, so if a handler
			// changes it, that change reaches ParsedGeometryElement and the caller but not the
			// geometry already transformed here.
			if (transform != null)
				geometryElement = geometryElement.GetTransformed(transform);

			ParsingGeometryElement?.Invoke(geometryElement, ref transform);

			foreach (var geometryObject in geometryElement)
			{
				// The type tests run in order: instance, solid, mesh, curve. Other geometry object
				// types match none of them and raise no event.
				if (geometryObject is BIM.GeometryInstance)
					ParseGeometryInstance((BIM.GeometryInstance)geometryObject);
				else if (geometryObject is BIM.Solid)
					ParseSolid?.Invoke((BIM.Solid)geometryObject);
				else if (geometryObject is BIM.Mesh)
					ParseMesh?.Invoke((BIM.Mesh)geometryObject);
				else if (geometryObject is BIM.Curve)
					ParseCurve?.Invoke((BIM.Curve)geometryObject);
			}
			// Receives the transformed geometry element, not the one passed in.
			ParsedGeometryElement?.Invoke(geometryElement, ref transform);
		}

		/// <summary>
		/// Nested instances recurse through ParseGeometryElement, so an instance inside an instance
		/// is walked to any depth.
		/// </summary>
		private void ParseGeometryInstance(BIM.GeometryInstance geometryInstance)
		{
			if (geometryInstance == null)
				return;

			ParsingGeometryInstance?.Invoke(geometryInstance);

			// Rather than take the transform here we return the instance geometry transformed at the level of it's Parent
			BIM.Transform nullTransform = null;
			// GetInstanceGeometry already places the symbol geometry in the parent's coordinates,
			// so a null transform keeps it from being transformed a second time.
			ParseGeometryElement(geometryInstance.GetInstanceGeometry(), ref nullTransform);

			ParsedGeometryInstance?.Invoke(geometryInstance);
		}

		#region Helpers
		/// <summary>
		/// Static, so while CreateSurfacesFromElement holds it true, every triangulation call made
		/// anywhere uses level 0 instead of the settings value.
		/// </summary>
		private static bool DisableTriangulation { get; set; } = false;
		/// <summary>
		/// When true, CreateSurfacesFromCylindricalFace opens a modal viewer of its result.
		/// </summary>
		private static bool ShowCylindricalFaceViewer { get; set; } = false;
		#endregion

		#region Region3 - SharedCoordinates = false,  SurfaceOpenings = true

		/// <summary>
		/// Clips each planar face of the solid that is coplanar with clippingFace. Both faces are
		/// triangulated into regions and combined with an And merge. Every resulting surface gets
		/// the material of the clipping face or of the solid's face, as the flag selects. Null
		/// input, no overlap or any outer exception gives null.
		/// </summary>
		public static Core.Region3? IntersectSolidWithFace(BIM.Solid solid, BIM.PlanarFace clippingFace, bool useClippingFaceMaterial, string materialGroup)
		{
			if (solid == null)
			{
				"GeometryParser.IntersectSolidWithFace: solid is null, returning null".Log();
				return null;
			}
			
			if (clippingFace == null)
			{
				"GeometryParser.IntersectSolidWithFace: clippingFace is null, returning null".Log();
				return null;
			}
			
			try 
			{
				var intersectedSurfaces = new List<Core.Surface3>();
				// Faces that are not planar are skipped, so curved faces never take part in the
				// clipping.
				foreach (BIM.Face face in solid.Faces)
				{
					if (face is BIM.PlanarFace == false)
						continue;

					var planarFace = face as BIM.PlanarFace;

                    // Coplanar faces
					if (FacesAreCoplanar(planarFace, clippingFace))
					{
						// Intersect the surfaces
						var surfaces = CreateTriangulatedRegionFromFace(planarFace, planarFace.SurfaceMaterialId(materialGroup));
						// Material ids are stamped again on the merge output below, so these ids
						// only travel through the merge itself.
						var clippingSurfaces = CreateTriangulatedRegionFromFace(clippingFace, clippingFace.SurfaceMaterialId(materialGroup));
						if (surfaces != null && clippingSurfaces != null)
						{
							try
							{
								// A merge that throws skips only this face; surfaces gathered from
								// the earlier faces are kept.
								var intersection = Core.Region3.Merge(surfaces, clippingSurfaces, Core.GeometryBooleanOperation.And, true, false);
								if (intersection != null)
								{
									foreach (var surface in intersection.Surfaces)
									{
										// Surfaces from the merge are restamped, so the result
										// carries one material per source face whatever the merge
										// produced.
										if (useClippingFaceMaterial)
											intersectedSurfaces.Add(surface.WithMaterialId(clippingFace.SurfaceMaterialId(materialGroup)));
										else
											intersectedSurfaces.Add(surface.WithMaterialId(planarFace.SurfaceMaterialId(materialGroup)));
									}
								}
							}
							catch (Exception)
							{
								// Skip this face if merge fails, continue with other faces
								continue;
							}
						}
					}
				}
				
				// An empty list here means no coplanar face overlapped the clipping face.
				if (intersectedSurfaces == null || !intersectedSurfaces.Any())
				{
					"GeometryParser.IntersectSolidWithFace: No surfaces generated, returning null".Log();
					return null;
				}
				
				// The region's normal comes from the first surface's boundary, and validation is
				// off, so surfaces from faces with opposite normals are accepted as they are.
				var region = new Core.Region3(intersectedSurfaces, intersectedSurfaces.First().Boundary.UnitNormal, mode: Core.Region3.ValidationMode.None);
				if (region.Surfaces.Count() == 0)
					return null;
				return region;
			}
			catch (Exception ex)
			{
				ex.Log("GeometryParser.IntersectSolidWithFace: Exception intersecting solid with face");
				"GeometryParser.IntersectSolidWithFace: Returning null due to exception".Log();
				return null;
			}
		}

		/// <summary>
		/// Same clipping as the face overload, except that the clipping shape is an existing
		/// Region3. Results always take the solid face's material, and the region's normal orients
		/// the result.
		/// </summary>
		public static Core.Region3? IntersectSolidWithFace(string materialGroup, BIM.Solid solid, Core.Region3 clippingRegion)
		{
			if (solid == null)
			{
				"GeometryParser.IntersectSolidWithFace (Region3): solid is null, returning null".Log();
				return null;
			}
			
			if (clippingRegion == null)
			{
				"GeometryParser.IntersectSolidWithFace (Region3): clippingRegion is null, returning null".Log();
				return null;
			}
			
			try 
			{
				var intersectedSurfaces = new List<Core.Surface3>();
				foreach (BIM.Face face in solid.Faces)
				{
					if (face is BIM.PlanarFace == false)
						continue;

					var planarFace = face as BIM.PlanarFace;

                    // Coplanar faces
                    if (FacesAreCoplanar(planarFace, clippingRegion))
					{
						// Intersect the surfaces
						var surfaces = CreateTriangulatedRegionFromFace(planarFace, planarFace.SurfaceMaterialId(materialGroup));
						// The clipping region is used without triangulation, so its own surfaces
						// and openings feed the And merge directly.
						var clippingSurfaces = clippingRegion;
						if (surfaces != null && clippingSurfaces != null)
						{
							try
							{
								// A failed merge skips this face and keeps the results from
								// earlier faces.
								var intersection = Core.Region3.Merge(surfaces, clippingSurfaces, Core.GeometryBooleanOperation.And, true, false);
								if (intersection != null)
								{
									foreach (var surface in intersection.Surfaces)
									{
										intersectedSurfaces.Add(surface.WithMaterialId(planarFace.SurfaceMaterialId(materialGroup)));
									}
								}
							}
							catch (Exception)
							{
								// Skip this face if merge fails, continue with other faces
								continue;
							}
						}
					}
				}
				
				if (intersectedSurfaces == null || !intersectedSurfaces.Any())
				{
					"GeometryParser.IntersectSolidWithFace (Region3): No surfaces generated, returning null".Log();
					return null;
				}
				
				// Create region using the clipping region's normal (both regions are coplanar)
				var normal = clippingRegion.UnitNormal;
				// A region built with ValidationMode.None keeps surfaces even if their winding
				// disagrees with the clipping normal.
				var region = new Core.Region3(intersectedSurfaces, normal, mode: Core.Region3.ValidationMode.None);
				if (region.Surfaces.Count() == 0)
					return null;
				return region;
			}
			catch (Exception ex)
			{
				ex.Log("GeometryParser.IntersectSolidWithFace (Region3): Exception intersecting solid with region");
				"GeometryParser.IntersectSolidWithFace (Region3): Returning null due to exception".Log();
				return null;
			}
		}

		/// <summary>
		/// Normals may be parallel or opposite. The planes match when b's origin lies on a's plane,
		/// which is when b's normal dotted with the origin offset is near zero. For example, a at
		/// z=0 with normal +Z and b at z=2 with normal -Z gives a dot of -2, so the faces are not
		/// coplanar.
		/// </summary>
		public static bool FacesAreCoplanar(BIM.PlanarFace a, BIM.PlanarFace b)
		{
			// Ensure normals are pointed in the same direction
			if (a.FaceNormal.IsAlmostEqualTo(b.FaceNormal) || a.FaceNormal.IsAlmostEqualTo(-b.FaceNormal))
			{
				// Test that the origin of one plane is on the plane of the other by taking the dot product
				// of the normal that does not move with the vector between planes - the result should be zero
				// if the origin of one is on the plane of the other
				return (b.FaceNormal.DotProduct(b.Origin - a.Origin)).AlmostEquals(0.0);
			}
			return false;
		}

		/// <summary>
		/// The first node of the region's first boundary stands in for a point on its plane. A
		/// region with no surfaces makes First throw.
		/// </summary>
		public static bool FacesAreCoplanar(BIM.PlanarFace a, Core.Region3 b)
		{
			// Ensure normals are pointed in the same direction
			if (a.FaceNormal.IsAlmostEqualTo(b.UnitNormal.ToXYZ()) || a.FaceNormal.IsAlmostEqualTo(-b.UnitNormal.ToXYZ()))
			{
				// Test that the origin of one plane is on the plane of the other by taking the dot product
				// of the normal that does not move with the vector between planes - the result should be zero
				// if the origin of one is on the plane of the other
				return (b.UnitNormal.ToXYZ().DotProduct(b.Surfaces.First().Boundary.Nodes.First().ToXYZ() - a.Origin)).AlmostEquals(0.0);
			}
			return false;
		}

		/// <summary>
		/// Each face's normal and origin are first moved into global coordinates through its own
		/// transform. Faces from differently placed instances can then be compared with the same
		/// test as the untransformed overload.
		/// </summary>
		public static bool FacesAreCoplanar(BIM.PlanarFace a, BIM.Transform transformA, BIM.PlanarFace b, BIM.Transform transformB)
		{
			// Transform normals to global orientation
			var normalA = transformA.OfVector(a.FaceNormal);
			var normalB = transformB.OfVector(b.FaceNormal);
			
			// Ensure normals are pointed in the same direction
			if (normalA.IsAlmostEqualTo(normalB) || normalA.IsAlmostEqualTo(-normalB))
			{
				// Transform origins to global position
				var originA = transformA.OfPoint(a.Origin);
				var originB = transformB.OfPoint(b.Origin);
				
				// Test that the origin of one plane is on the plane of the other by taking the dot product
				// of the normal that does not move with the vector between planes - the result should be zero
				// if the origin of one is on the plane of the other
				return (normalB.DotProduct(originB - originA)).AlmostEquals(0.0);
			}
			return false;
		}


		/// <summary>
		/// A null solid yields an empty SurfaceGeometry3, not null.
		/// </summary>
		public static Core.SurfaceGeometry3 CreateSurfacesFromSolid(BIM.Solid solid, string materialGroup, bool includeSurfacesWithInvalidMaterial)
		{
			var geometries = new List<Core.ISurfaceGeometry>();
			if (solid != null)
			{
				foreach (BIM.Face face in solid.Faces)
				{
					// A face counts as having a material only when its MaterialElementId is
					// non-null and not InvalidElementId. Otherwise it is skipped unless
					// includeSurfacesWithInvalidMaterial is set.
					bool materialIsDefined = face.MaterialElementId != null && face.MaterialElementId != BIM.ElementId.InvalidElementId;
					if (includeSurfacesWithInvalidMaterial || materialIsDefined)
						geometries.Add(CreateSurfacesFromFace(face, face.SurfaceMaterialId(materialGroup)));
				}
			}
			return new Core.SurfaceGeometry3(geometries);
		}

		/// <summary>
		/// Planar faces become regions with openings; every other face type becomes a triangle
		/// mesh.
		/// </summary>
		public static Core.ISurfaceGeometry CreateSurfacesFromFace(BIM.Face face, string materialId)
		{
			if (face is BIM.PlanarFace)
				return CreateRegionFromPlanarFace((BIM.PlanarFace)face, materialId);
			return CreateTriangulatedSurfacesFromFace(face, materialId);
		}
		
		/// <summary>
		/// The edge-loop conversion keeps the face's exact outline. It returns null when a face has
		/// no loop facing along the normal, and only then does the triangulated version run.
		/// </summary>
		public static Core.Region3? CreateRegionFromPlanarFace(BIM.PlanarFace face, string materialId)
		{
			// First try the edge loops method
			var edgeLoopsRegion = CreateRegionFromPlanarFaceEdgeLoops3(face, materialId);
			if (edgeLoopsRegion != null)
				return edgeLoopsRegion;
			
			// Fall back to triangulation method
			return CreateRegionFromPlanarFaceMergedTriangles(face, materialId);
		}

		/// <summary>
		/// Triangulates the face, then merges the triangles into larger polygons. If the merge
		/// returns null, the raw triangles are kept.
		/// </summary>
		public static Core.Region3? CreateRegionFromPlanarFaceMergedTriangles(BIM.PlanarFace face, string materialId)
		{
			var region = CreateTriangulatedRegionFromFace(face, materialId);
			if (region.IsEmpty)
				return null;

			// Merge(false) is handed the whole triangle set, and its output can lose the material
			// ids, which the next step restores.
			var resultRegion = region.Merge(false);
			if (resultRegion == null)
                resultRegion = region;
			// Every surface is rebuilt with the requested material, keeping the merged region's
			// normal.
			resultRegion = new Core.Region3(resultRegion.Surfaces.Select(x => x.WithMaterialId(materialId)), resultRegion.UnitNormal);
			return resultRegion;
		}

		/// <summary>
		/// Converts a BIM.PlanarFace to a Region3 without geometric merge operations.
		/// Each edge loop whose normal matches the face normal starts a new surface; loops facing the
		/// opposite way are added to that surface as openings. Returns null for degenerate loops.
		/// </summary>
		public static Core.Region3? CreateRegionFromPlanarFaceEdgeLoops(BIM.Document doc, BIM.PlanarFace face)
		{
			// Loop normals are compared with exact equality, so this face normal is unitised to
			// match the unit normals of the polygons.
			var normal2 = face.ComputeNormal(BIM.UV.Zero).ToVector3().Unit();

            var surfaces = new List<Core.Surface3>();
			List<Core.Polygon3>? polygons = null;
			var unpairedPolygons = new List<Core.Polygon3>();
			foreach (BIM.EdgeArray edgeloop in face.EdgeLoops)
			{
				var polygon = CreatePolygonFromEdgeLoop(edgeloop, face);
				if (polygon == null)
					return null;
				// Each loop along the face normal starts a new list for a new outer surface.
				// Openings seen before any outer loop are attached to the first outer loop that
				// follows.
				if (polygon.UnitNormal == normal2)
				{
					polygons = new List<Core.Polygon3>();
					polygons.Add(polygon);
					if (unpairedPolygons.Count > 0)
					{
						foreach (var p in unpairedPolygons)
							polygons.Add(p);
						unpairedPolygons.Clear();
					}
					var surface = new Core.Surface3(polygons, face.SurfaceMaterialId(doc.Title));
						surfaces.Add(surface);
				}
				else if (polygon.UnitNormal == -normal2)
				{
					// An opposite-facing loop goes to the list of the most recent outer loop, or
					// waits in unpairedPolygons if no outer loop has appeared yet.
					if (polygons == null)
						unpairedPolygons.Add(polygon);
					else
						polygons.Add(polygon);
				}
				else
				{
					// Degenerate loop
					return null;
				}
			}
			// Validation is off while building, so the loop below checks orientation itself: each
			// boundary must face along the region normal and each opening must face the other way.
			var region = new Core.Region3(surfaces, normal2, mode: Core.Region3.ValidationMode.None);
			foreach (var s in region.Surfaces)
			{
				if (s.Boundary.UnitNormal != region.UnitNormal)
					return null;
				foreach (var surf in s.Openings)
				{
					if (surf.UnitNormal != -region.UnitNormal)
						return null;
				}
			}
			return region;
		}

		public static Core.Region3? CreateRegionFromPlanarFaceEdgeLoops2(BIM.PlanarFace face, string materialId)
		{
			// This normal is not unitised, so the exact equality tests below rely on ComputeNormal
			// returning a unit vector.
			var normal2 = face.ComputeNormal(BIM.UV.Zero).ToVector3();

			var externalLoops = new List<Core.Polygon3>();
			var internalLoops = new List<Core.Polygon3>();
			foreach (BIM.EdgeArray edgeloop in face.EdgeLoops)
			{
				var polygon = CreatePolygonFromEdgeLoop(edgeloop, face);
				if (polygon == null)
					return null;
				// Loops are sorted only by the direction of their normal; any other direction
				// counts as degenerate and makes the whole conversion null.
				if (polygon.UnitNormal == normal2)
					externalLoops.Add(polygon);
				else if (polygon.UnitNormal == -normal2)
					internalLoops.Add(polygon);
				else
				{
					// Degenerate loop
					return null;
				}
			}
			Core.Region3? region = null;
			// The number of outer loops picks the build strategy: none gives null, one gives a
			// single surface with every inner loop as an opening, and several go through a merge.
			switch (externalLoops.Count)
			{
				case 0:
					return null;
				case 1:
					region = new Core.Region3(new Core.Surface3(externalLoops[0], internalLoops, materialId));
					break;
				default:
					if (externalLoops.Count > 1)
					{
						var part1 = new Core.Region3(externalLoops.Select(polygon => new Core.Surface3(polygon, materialId)), normal2);
						if (internalLoops.Count == 0)
							region = part1;
						else
						{
							// Inner loops are reversed so they face the same way as the outer
							// ones, and then they are Or-merged with them. The merge result's
							// material ids are restored afterwards.
							var part2 = new Core.Region3(internalLoops.Select(polygon => new Core.Surface3(polygon.Reverse(), materialId)));
							region = Core.Region3.Merge(part1, part2, Core.GeometryBooleanOperation.Or);
							if (region != null)
								region = new Core.Region3(region.Surfaces.Select(x => x.WithMaterialId(materialId)));
						}
					}
					break;
			}
			return region;
		}

		/// <summary>
		/// Chains the tessellated edges of one loop into a single node list. Any edge that cannot
		/// be followed along the face, or does not join the previous one, makes the result null.
		/// </summary>
		public static Core.Polygon3? CreatePolygonFromEdgeLoop(BIM.EdgeArray edgeloop, BIM.PlanarFace face)
		{
			var nodes = new List<Core.Vector3>();
			BIM.XYZ? lastPoint = null;
			foreach (BIM.Edge edge in edgeloop)
			{
				// AsCurveFollowingFace orients each edge along the face's loop direction, although
				// the chaining below still accepts either end.
				var curve = edge.AsCurveFollowingFace(face);
				if (curve == null)
					return null;
				var points = curve.Tessellate();
				// The first edge is taken as given. A later edge is appended forward when its
				// start matches the last point, and in reverse when its end does.
				if (lastPoint == null || points[0].IsAlmostEqualTo(lastPoint))
				{
					for (int j = 0; j <= points.Count - 1; j++)
					{
						lastPoint = points[j];
						if (j < points.Count - 1)
							nodes.Add(new Core.Vector3(lastPoint.X, lastPoint.Y, lastPoint.Z));
					}
				}
				else if (points[points.Count - 1].IsAlmostEqualTo(lastPoint))
				{
					// Each edge's final point is left out, because the next edge starts there. For
					// example, edge A→B adds A, and then edge C→B is read backwards, adding B and
					// leaving C for the next edge.
					for (int j = points.Count - 1; j >= 0; j--)
					{
						lastPoint = points[j];
						if (j > 0)
							nodes.Add(new Core.Vector3(lastPoint.X, lastPoint.Y, lastPoint.Z));
					}
				}
				else
				{
					// These curves do not connect in sequence
					return null;
				}
			}
			// IsValid filters out chains too short or degenerate to form a polygon.
			var polygon = new Core.Polygon3(nodes);
			if (polygon.IsValid())
				return polygon;
			return null;
		}

		/// <summary>
		/// Alternative implementation using CurveLoops
		/// </summary>
		public static Core.Region3? CreateRegionFromPlanarFaceEdgeLoops3(BIM.PlanarFace face, string materialId)
		{
			// This normal is compared by exact equality with each loop's unit normal, so positive
			// and negative counts depend on the two matching exactly.
			var normal = face.ComputeNormal(BIM.UV.Zero).ToVector3();
			// Sorting by descending area puts the largest loop first. A Surface3 built from all
			// loops then starts with its outer boundary, and CreateComplicatedRegionFromPolygons
			// sees each containing loop before the loops inside it. The query is deferred, so each
			// enumeration below re-tessellates the loops.
			var loops = face.GetEdgesAsCurveLoops()
							.Select(l => CreatePolygonFromCurveLoop(l))
							.Where(x => x.IsValid())
							.OrderByDescending(p => p.Area);

			int positiveCount = 0;
			int negativeCount = 0;
			// Every loop whose normal is not exactly the face normal is counted as an opening.
			foreach (var loop in loops)
			{
				if (loop.UnitNormal == normal)
					positiveCount += 1;
				else
					negativeCount += 1;
			}

			Core.Region3? region = null;
			// The count of positive loops picks the build strategy: none gives null, one gives a
			// single surface, and several give separate surfaces, grouped with their openings if
			// there are any.
			switch (positiveCount)
			{
				case 0:
					return null;
				case 1:
					// With one positive loop, the sorted sequence passes the largest loop first
					// and every other loop after it.
					region = new Core.Region3(new Core.Surface3(loops));
					break;
				default:
					if (negativeCount == 0)
						region = new Core.Region3(loops.Select(p => new Core.Surface3(p)));
					else
						region = CreateComplicatedRegionFromPolygons(normal, loops);
					break;
			}

			// The material id is applied once here for all three construction routes.
			if (region != null)
				region = new Core.Region3(region.Surfaces.Select(x => x.WithMaterialId(materialId)));
			return region;
			}

		/// <summary>
		/// Groups each negative loop with the first positive loop that contains it and returns one
		/// surface per positive loop. A negative loop that no earlier positive loop contains is
		/// dropped.
		/// </summary>
		private static Core.Region3 CreateComplicatedRegionFromPolygons(Core.Vector3 solidNormal, IEnumerable<Core.Polygon3> polygons)
		{
			// Complicated situations where polygons with opposite facets are not entirely contained within
			// positive ones - or do not overlap with any at all?

			// Temporary measure - these should be the same in a simple situation
			var flattenTransform = polygons.First().Transform2D;
			var flattenPolygons = polygons.Select(p => new Tuple<Core.Polygon3, Core.Polygon3>(p, p.Transform(flattenTransform)));

			var separatedPolygons1 = new List<Core.Surface3>();
			var separatedPolygons2 = new List<Core.Surface3>();
			// Because the input is sorted by area, a positive loop that encloses a negative one
			// has already been added by the time the negative loop arrives.
			foreach (var polygon in flattenPolygons)
			{
				// The two lists grow in step, index for index. The flattened list is used only for
				// the containment tests, and the 3D list becomes the result.
				if (polygon.Item1.UnitNormal == solidNormal)
				{
					separatedPolygons1.Add(new Core.Surface3(polygon.Item1));
					separatedPolygons2.Add(new Core.Surface3(polygon.Item2));
				}
				else
				{
					for (int i = 0; i <= separatedPolygons2.Count - 1; i++)
					{
						// Containment is tested with the negative loop's first node only, counting
						// points on an edge as inside.
						if (separatedPolygons2[i].Contains2D(polygon.Item2.Nodes.First(), onEdgeIsInside: true, evaluateOpenings: true))
						{
							separatedPolygons1[i] = new Core.Surface3(separatedPolygons1[i].Polygons.Concat(new[] { polygon.Item1 }));
							separatedPolygons2[i] = new Core.Surface3(separatedPolygons2[i].Polygons.Concat(new[] { polygon.Item2 }));
							break;
						}
					}
				}
			}

			return new Core.Region3(separatedPolygons1);
		}
		
		/// <summary>
		/// Converts a BIM.CurveLoop to a Core.Polygon3 by tessellating each curve
		/// and assembling points in sequence.
		/// </summary>
		public static Core.Polygon3 CreatePolygonFromCurveLoop(BIM.CurveLoop curveLoop)
		{
			// Each curve's last tessellation point is dropped because the next curve in the loop
			// starts there. For example, curves [A,B] and [B,C,A] give nodes A, B, C.
			return new Core.Polygon3(
				curveLoop.SelectMany(curve => {
					var points = curve.Tessellate().Select(point => point.ToVector3()).ToList();
					// Tessellation includes both endpoints, so remove the last one to avoid duplication
					if (points.Count > 1)
						points.RemoveAt(points.Count - 1);
					return points;
				}).ToList());
		}
		#endregion

		#region Region3 - SharedCoordinates = false,  SurfaceOpenings = false
		/// <summary>
		/// Splits a cylindrical face into flat quads across its U range at the V bounds, with no
		/// openings. Each quad spans at most 15 degrees, assuming U is the angular parameter.
		/// </summary>
		public static List<Core.Surface3> CreateSurfacesFromCylindricalFace(BIM.CylindricalFace face, string materialId)
		{
			// Get the bounding box parameters - these define the surface extents
			var boundingBox = face.GetBoundingBox();
			// The UV bounding box gives the parameter extents, so the quads cover exactly the
			// face's trimmed parameter rectangle.
			var maxU = boundingBox.Max.U;
			var minU = boundingBox.Min.U;
			var maxV = boundingBox.Max.V;
			var minV = boundingBox.Min.V;

			// Create normals and check orientation
			var normalA = face.ComputeNormal(boundingBox.Min).ToVector3();
			// The radial vector from the face origin to a surface point is compared with the
			// computed normal, showing whether the face normal points outwards or inwards.
			var normalB = (face.Evaluate(boundingBox.Min) - face.Origin).ToVector3();
			// A non-negative cosine means the normal points away from the axis, and the quad
			// winding below is chosen to match.
			bool normalOutwards = Core.Vector3.AngleCosine(normalA, normalB) >= 0;

			// Create arrays to store quad edge points
			var pointsU = new List<Core.Vector3>();
			var pointsV = new List<Core.Vector3>();

			// Calculate parameters to ensure less than 15 degrees of arc per quad
			// Convert 15 degrees to radians and calculate required number of divisions
			double maxAngle = 15.0 * (Math.PI / 180.0); // 15 degrees in radians
			double uRange = maxU - minU;
			// For example, a U range of 1.0 radian divided by 0.2618 gives 3.82, so there are 4
			// divisions. A range of zero gives 0 divisions, only one point per list, and no quads.
			int divisions = (int)Math.Ceiling(uRange / maxAngle);
			
			// Create points along the surface from min to max u-parameter values
			for (int i = 0; i <= divisions; i++)
			{
				// The first and last samples use minU and maxU exactly. Intermediate samples step
				// by the whole 15 degrees, so only the final quad can be narrower.
				if (i == 0)
				{
					// First point - minimum u-parameter
					pointsU.Add(face.Evaluate(new BIM.UV(minU, minV)).ToVector3());
					pointsV.Add(face.Evaluate(new BIM.UV(minU, maxV)).ToVector3());
				}
				else if (i == divisions)
				{
					// Last point - maximum u-parameter
					pointsU.Add(face.Evaluate(new BIM.UV(maxU, minV)).ToVector3());
					pointsV.Add(face.Evaluate(new BIM.UV(maxU, maxV)).ToVector3());
				}
				else
				{
					// Intermediate points
					double uParam = minU + (i * maxAngle);
					pointsU.Add(face.Evaluate(new BIM.UV(uParam, minV)).ToVector3());
					pointsV.Add(face.Evaluate(new BIM.UV(uParam, maxV)).ToVector3());
				}
			}
            
			// Create surfaces by connecting consecutive points with vertical lines
			var surfaces = new List<Core.Surface3>();
			// Each quad joins consecutive samples on the minV and maxV edges, giving one quad per
			// division.
			for (int i = 0; i < divisions; i++)
			{
                // Create a surface from four points arranged as:
				// pointsU[i] -- pointsU[i+1]
				//     |               |
				// pointsV[i]   -- pointsV[i+1]
				Core.Surface3 surface;
				// The vertex order is reversed for inward normals, so each quad's winding follows
				// the face normal.
				if (normalOutwards)
					surface = new Core.Surface3(new Core.Polygon3(pointsU[i], pointsU[i+1], pointsV[i+1], pointsV[i]), materialId);
				else
					surface = new Core.Surface3(new Core.Polygon3(pointsU[i], pointsV[i], pointsV[i+1], pointsU[i+1]), materialId);

                surfaces.Add(surface);
			}

			// When enabled, opens a modal viewer and blocks until it is closed.
			if (ShowCylindricalFaceViewer)
			{
				// This renders the triangulated face in blue and the quads in red, for comparison.
				using (var form = new Valrefen.UI.OpenGL.ViewerForm())
				{
					var renderer = new Valrefen.Graphics.OpenGL.Renderer("CreateSurfacesFromCylindricalFace");
					renderer.AddLines(CreateTriangulatedSurfacesFromFace(face, materialId), "triangles", new Core.LineStyle(new Core.Color4(0, 0, 1, 0.85)));
					renderer.AddLines(surfaces, "surfaces", new Core.LineStyle(new Core.Color4(1, 0, 0, 1)));
					form.Viewer1.ViewRenderer.Renderer = renderer;
					form.ShowDialog();
				}
			}
			
            return surfaces;
		}

		/// <summary>
		/// Wraps the face's triangles as a region oriented by the face normal, with validation off
		/// so the triangles are kept as they are.
		/// </summary>
		public static Core.Region3? CreateTriangulatedRegionFromFace(BIM.PlanarFace face, string materialId) =>
			new Core.Region3(CreateTriangulatedSurfacesFromFace(face, materialId).Surfaces,
				unitNormal: face.FaceNormal.ToVector3(),
				mode: Core.Region3.ValidationMode.None);
		/// <summary>
		/// Produces one triangle mesh per face of the solid, each carrying that face's grouped
		/// material id.
		/// </summary>
		public static List<Core.TriangleMesh3> CreateTriangulatedSurfacesFromSolid(string materialGroup, BIM.Solid solid)
		{
			// The low-resolution flag forces level 0; otherwise the level comes from the
			// application settings.
			if (DisableTriangulation)
				return CreateTriangulatedSurfacesFromSolid(materialGroup, solid, 0);
			else
				return CreateTriangulatedSurfacesFromSolid(materialGroup, solid, ApplicationData.Settings.Calculation.AdvancedGeometry.TriangulationLevelOfDetail);
		}
		
		public static List<Core.TriangleMesh3> CreateTriangulatedSurfacesFromSolid(string materialGroup, BIM.Solid solid, double triangulationLevel)
		{
			var triangles = new List<Core.TriangleMesh3>();
			foreach (BIM.Face face in solid.Faces)
			{
				var surface = CreateTriangulatedSurfacesFromFace(face, face.SurfaceMaterialId(materialGroup), triangulationLevel);
				triangles.Add(surface);
			}
			return triangles;
		}
		public static Core.TriangleMesh3 CreateTriangulatedSurfacesFromFace(BIM.Face face, string materialId)
		{
			if (DisableTriangulation)
				return CreateTriangulatedSurfacesFromFace(face, materialId, 0.0);
			else
				return CreateTriangulatedSurfacesFromFace(face, materialId, ApplicationData.Settings.Calculation.AdvancedGeometry.TriangulationLevelOfDetail);
		}

		/// <summary>
		/// Revit's Triangulate(level) takes a detail level from 0 to 1. Any value outside that
		/// range, such as -1, falls back to the default Triangulate().
		/// </summary>
		public static Core.TriangleMesh3 CreateTriangulatedSurfacesFromFace(BIM.Face face, string materialId, double triangulationLevel)
		{
			BIM.Mesh mesh = null;
			// A null mesh gives an empty TriangleMesh3 instead of null.
			if (triangulationLevel < 0.0 || triangulationLevel > 1.0)
				mesh = face.Triangulate();
			else
				mesh = face.Triangulate(triangulationLevel);
			if (mesh == null)
				return new Core.TriangleMesh3();
			return CreateSurfacesFromMesh(mesh, materialId);
		}

		/// <summary>
		/// Builds the grouped material id from the mesh's own material, or from its internal
		/// material element when the mesh has none. An empty group leaves the id null, so the mesh
		/// is kept only when includeSurfacesWithInvalidMaterials is true.
		/// </summary>
		public static Core.TriangleMesh3 CreateSurfacesFromMesh(BIM.Mesh mesh, string materialGroup, bool includeSurfacesWithInvalidMaterials)
		{
			string materialId = null;
			if (!string.IsNullOrEmpty(materialGroup))
			{
				if (mesh.MaterialElementId != BIM.ElementId.InvalidElementId)
					materialId = GroupMaterialId(mesh.MaterialElementId, materialGroup);
				else
				{
					var element = mesh.InternalMaterialElement();
					if (element != null)
						materialId = GroupMaterialId(element.Id, materialGroup);
				}
			}
			bool materialIsDefined = !string.IsNullOrEmpty(materialId);
			if (includeSurfacesWithInvalidMaterials || materialIsDefined)
				return CreateSurfacesFromMesh(mesh, materialId);
			return new Core.TriangleMesh3();
		}

		/// <summary>
		/// The mesh becomes a shared vertex list plus a flat index list, with three indices per
		/// triangle. For example, two triangles give six indices.
		/// </summary>
		public static Core.TriangleMesh3 CreateSurfacesFromMesh(BIM.Mesh mesh, string materialId)
		{
			// The vertex selection is deferred, so the mesh vertices are read when TriangleMesh3
			// enumerates them.
			var vertices = mesh.Vertices.Select(v => v.ToVector3());
			var verticeIndices = new List<int>(mesh.NumTriangles * 3);
			for (int i = 0; i <= mesh.NumTriangles - 1; i++)
			{
				var triangle = mesh.get_Triangle(i);
				verticeIndices.Add(System.Convert.ToInt32(triangle.get_Index(0)));
				verticeIndices.Add(System.Convert.ToInt32(triangle.get_Index(1)));
				verticeIndices.Add(System.Convert.ToInt32(triangle.get_Index(2)));
			}
			return new Core.TriangleMesh3(vertices, verticeIndices, materialId);
		}

        /// <summary>
        /// Unlike the Mesh overload, the material comes only from the id passed in, because a
        /// polymesh does not carry one.
        /// </summary>
        public static Core.TriangleMesh3 CreateSurfacesFromPolyMesh(BIM.PolymeshTopology mesh, string materialGroup, BIM.ElementId materialElementId, bool includeSurfacewWithInvalidMaterials)
        {
            string? materialId = null;
            if (!string.IsNullOrEmpty(materialGroup))
            {
                if (materialElementId != BIM.ElementId.InvalidElementId)
                    materialId = GroupMaterialId(materialElementId, materialGroup);
            }
            bool materialIsDefined = !string.IsNullOrEmpty(materialId);
            if (includeSurfacewWithInvalidMaterials || materialIsDefined)
                return CreateSurfacesFromPolyMesh(mesh, materialId);
            return new Core.TriangleMesh3();
        }

        private static Core.TriangleMesh3 CreateSurfacesFromPolyMesh(BIM.PolymeshTopology mesh, string materialId)
        {
            var nodes = mesh.GetPoints().Select(v => v.ToVector3());
            // Each facet contributes its vertex indices in order, so the flattened sequence holds
            // three indices per facet.
            var verticeIndices = mesh.GetFacets().SelectMany(f => f.GetVertices());
            return new Core.TriangleMesh3(nodes, verticeIndices, materialId);
        }

		/// <summary>
		/// Creates a polygon from each edge loop of a planar face
		/// </summary>
		public static List<Core.Polygon3> CreatePolygonsFromFaceLoops(BIM.PlanarFace face)
		{
			// Applies the same edge chaining as CreatePolygonFromEdgeLoop to every loop of the
			// face. An invalid polygon is skipped, but a loop whose curves do not join makes the
			// whole result null.
			var polygons = new List<Core.Polygon3>();
			foreach (BIM.EdgeArray edgeloop in face.EdgeLoops)
			{
				var nodes = new List<Core.Vector3>();
				BIM.XYZ lastPoint = null;
				foreach (BIM.Edge edge in edgeloop)
				{
					var curve = edge.AsCurveFollowingFace(face);
					var points = curve.Tessellate();
					// Forward or reversed reading depends on which end of the tessellated curve
					// meets the last point, and each curve's final point is left for the next
					// curve to supply.
					if (lastPoint == null || points[0].IsAlmostEqualTo(lastPoint))
					{
						for(int j = 0, loopTo = points.Count - 1;j <= loopTo; j++)
						{
							lastPoint = points[j];
							if (j < points.Count - 1)
								nodes.Add(new Core.Vector3(lastPoint.X, lastPoint.Y, lastPoint.Z));
						}
					}
					else if (points[points.Count - 1].IsAlmostEqualTo(lastPoint))
					{
						for(int j = points.Count - 1;j >= 0; j-=1)
						{
							lastPoint = points[j];
							if (j > 0)
								nodes.Add(new Core.Vector3(lastPoint.X, lastPoint.Y, lastPoint.Z));
						}
					}
					else
					{
						// These curves do not connect in sequence
						return null;
					}
				}
				// The loops are returned in Revit's loop order and are not sorted by their
				// normals.
				var polygon = new Core.Polygon3(nodes);
				if (polygon.IsValid())
					polygons.Add(polygon);
			}
			return polygons;
		}
		#endregion

		#region Surface3 - Single surface

		/// <summary>
		/// Builds one polygon per list of room or space boundary segments and keeps the valid ones.
		/// The largest becomes the boundary of the returned surface. Empty or all-invalid input
		/// gives null.
		/// </summary>
		public static Core.Surface3? CreateSurfaceFromBoundarySegments(IList<IList<BIM.BoundarySegment>> lists)
		{
			var polygons = new List<Core.Polygon3>();

			foreach (var segments in lists)
			{
				var nodes = new List<Core.Vector3>();
				BIM.XYZ lastPoint = null;
				foreach (var segment in segments)
				{
					var curve = segment.GetCurve();
					var points = curve.Tessellate();
					
					// The forward or reverse reading here matches the edge-loop chaining. Unlike
					// that chaining, a gap does not cause failure.
					if (lastPoint == null || points.First().IsAlmostEqualTo(lastPoint))
						lastPoint = AddPointsToPolygon(nodes, points, reverse: false);
					else if (points.Last().IsAlmostEqualTo(lastPoint))
						lastPoint = AddPointsToPolygon(nodes, points, reverse: true);
					else
					{
						// These curves do not connect in sequence
						nodes.Add(lastPoint.ToVector3());	// Provisionally connect ends with a straight line
						// At a gap, the previous curve's final point, left out by
						// AddPointsToPolygon, is added to close that curve. The next curve is then
						// read from whichever of its ends is nearer. For example, with the start
						// 0.1 away and the end 5 away, it is read forward.
						if (points.First().DistanceTo(lastPoint) <= points.Last().DistanceTo(lastPoint))
							lastPoint = AddPointsToPolygon(nodes, points, reverse: false);
						else
                            lastPoint = AddPointsToPolygon(nodes, points, reverse: true);
					}
				}
				var polygon = new Core.Polygon3(nodes);
				if (polygon.IsValid())
				{
					polygons.Add(polygon);
				}
			}
			if (polygons.IsNullOrEmptyValrefen())
				return null;
			// The largest polygon becomes the boundary and the others are placed inside it, so
			// this list order does not matter.
			return Core.Surface3.CreateSurfaceFromPolygonsSetLargestPolygonToBoundary(polygons);
		}

		/// <summary>
		/// Appends every point except the last one visited and returns that point. The next curve's
		/// matching end supplies it, so a joint point is never added twice.
		/// </summary>
		private static BIM.XYZ AddPointsToPolygon(List<Core.Vector3> nodes, IList<BIM.XYZ> points, bool reverse)
		{
			BIM.XYZ lastPoint = null;
			if (reverse)
			{
				for (var j = points.Count - 1; j >= 0; j -= 1)
				{
					lastPoint = points[j];
					if (j > 0)
						// Last point already added, dont duplicate
						nodes.Add(lastPoint.ToVector3());
				}
			}
			else
			{
				for (var j = 0; j <= points.Count - 1; j++)
				{
					lastPoint = points[j];
					if (j < points.Count - 1)
						// Last point already added, dont duplicate
						nodes.Add(lastPoint.ToVector3());
				}
			}
			return lastPoint;
		}
		#endregion
		
		#region Easy and Safe calls for GeometryParser.SolidParser
		/// <summary>
		/// Shortcut for extracting solids using the GeometryParser SolidParser class.
		/// </summary>
		public static List<BIM.Solid> GetSolidsFromElement(BIM.Element element, BIM.Transform transform = null)
		{
			// A null element, a null parser result and an exception all give an empty list, so
			// callers never receive null.
			if (element == null)
			{
				"GeometryParser.GetSolidsFromElement: element is null, returning empty list".Log();
				return new List<Autodesk.Revit.DB.Solid>();
			}
			
			try
			{
				// A new SolidParser is made per call, so each call gets its own collection list.
				var parser = new GeometryParser.SolidParser();
				var result = parser.ParseElement(element, transform);
				if (result == null)
				{
					$"GeometryParser.GetSolidsFromElement: parser returned null for element {element.Id}, returning empty list".Log();
					return new List<Autodesk.Revit.DB.Solid>();
				}
				return result;
			}
			catch (Exception ex)
			{
				ex.Log($"GeometryParser.GetSolidsFromElement: Exception parsing solids for element {element?.Id}");
				"GeometryParser.GetSolidsFromElement: Returning empty list due to exception".Log();
				return new List<Autodesk.Revit.DB.Solid>();
			}
		}

		/// <summary>
		/// Shortcut for extracting Surfaces using the GeometryParser SurfaceGeometryParser class.
		/// </summary>
		public static Core.SurfaceGeometry3 CreateSurfacesFromElement(BIM.Element element, BIM.Transform transform = null, bool includeSolids = true, bool includeMeshes = false, bool includeSurfacesWithInvalidMaterials = true, bool lowResolution = false)
		{
			// Unlike the list shortcuts, failures here return null rather than empty geometry.
			if (element == null)
			{
				"GeometryParser.CreateSurfacesFromElement: element is null, returning null".Log();
				return null;
			}
			
			try
			{
				// Sets the static triangulation flag for the whole parse, and both exit paths
				// reset it.
				if (lowResolution)
					DisableTriangulation = true;
				var parser = new GeometryParser.SurfaceGeometryParser()
				{
					IncludeSolids = includeSolids,
					IncludeMeshes = includeMeshes,
					IncludeSurfacesWithInvalidMaterials = includeSurfacesWithInvalidMaterials
				};
				var result = parser.ParseElement(element, transform);
				// Reset before the null check so the flag is cleared even when the parser returns
				// null.
				if (lowResolution)
					DisableTriangulation = false;
				if (result == null)
				{
					$"GeometryParser.CreateSurfacesFromElement: parser returned null for element {element.Id}, returning null".Log();
				}
				return result;
			}
			catch (Exception ex)
			{
				// The exception path resets the flag as well, so a failed parse does not leave
				// later calls at low resolution.
				if (lowResolution)
					DisableTriangulation = false;
				ex.Log($"GeometryParser.CreateSurfacesFromElement: Exception creating surfaces for element {element?.Id}");
				"GeometryParser.CreateSurfacesFromElement: Returning null due to exception".Log();
				return null;
			}
		}

		/// <summary>
		/// Shortcut for extracting Curves using the GeometryParser CurveParser class.
		/// </summary>
		public static List<BIM.Curve> GetCurvesFromElement(BIM.Element element, BIM.Transform transform = null)
		{
			if (element == null)
			{
				"GeometryParser.GetCurvesFromElement: element is null, returning empty list".Log();
				return new List<BIM.Curve>();
			}
			
			try
			{
				var parser = new GeometryParser.CurveParser();
				var result = parser.ParseElement(element, transform);
				if (result == null)
				{
					$"GeometryParser.GetCurvesFromElement: parser returned null for element {element.Id}, returning empty list".Log();
					return new List<BIM.Curve>();
				}
				return result;
			}
			catch (Exception ex)
			{
				ex.Log($"GeometryParser.GetCurvesFromElement: Exception parsing curves for element {element?.Id}");
				"GeometryParser.GetCurvesFromElement: Returning empty list due to exception".Log();
				return new List<BIM.Curve>();
			}
		}
		
		/// <summary>
		/// Collects every solid reported by a GeometryParser, including solids inside nested
		/// instances.
		/// </summary>
		private class SolidParser
		{
			/// <summary>
			/// Replaced with a new list on each ParseElement call, so repeated calls do not share
			/// results.
			/// </summary>
			private List<BIM.Solid> Solids;

			public List<BIM.Solid> ParseElement(BIM.Element element)
			{
				return ParseElement(element, null);
			}

			/// <summary>
			/// Options are built fresh from the settings each time, with references computed, and a
			/// new parser is wired up before the list is reset and parsing starts.
			/// </summary>
			public List<BIM.Solid> ParseElement(BIM.Element element, BIM.Transform transform)
			{
				var geometryOptions = new Autodesk.Revit.DB.Options();
				geometryOptions.DetailLevel = (BIM.ViewDetailLevel)ApplicationData.Settings.Calculation.AdvancedGeometry.GeometryDetailLevel;
				geometryOptions.ComputeReferences = true;

				Parser = new GeometryParser(geometryOptions);
				Solids = new List<BIM.Solid>();
				Parser.ParseElement(element, ref transform, false);
				return Solids;
			}

			#region Parser
			private GeometryParser _Parser;

			/// <summary>
			/// The setter moves the event subscription from the old parser to the new one, so the
			/// discarded parser keeps no link to this collector. The Synchronized accessors lock on
			/// this instance.
			/// </summary>
			private GeometryParser Parser
			{
				[MethodImpl(MethodImplOptions.Synchronized)]
				get
				{
					return _Parser;
				}

				[MethodImpl(MethodImplOptions.Synchronized)]
				set
				{
					if (_Parser != null)
						_Parser.ParseSolid -= Parser_ParseSolid;
					_Parser = value;
					if (_Parser != null)
						_Parser.ParseSolid += Parser_ParseSolid;
				}
			}
			#endregion

			/// <summary>
			/// Solids are stored as Revit returns them, without conversion or material filtering.
			/// </summary>
			private void Parser_ParseSolid(BIM.Solid solid)
			{
				Solids.Add(solid);
			}
		}
		#endregion

		#region Easy and Safe calls for GeometryParser.SurfaceGeometryParser
		/// <summary>
		/// Converts every solid and, on request, every mesh met during a parse into Core surface
		/// geometry that is gathered into one SurfaceGeometry3.
		/// </summary>
		private class SurfaceGeometryParser
		{
			private List<Core.ISurfaceGeometry> Geometry;
			/// <summary>
			/// On by default, whereas meshes are off until IncludeMeshes is set.
			/// </summary>
			public bool IncludeSolids { get; set; } = true;
			public bool IncludeMeshes { get; set; }
			public bool IncludeSurfacesWithInvalidMaterials { get; set; }

			public Core.SurfaceGeometry3 ParseElement(BIM.Element element)
			{
				return ParseElement(element, null);
			}

			public Core.SurfaceGeometry3 ParseElement(BIM.Element element, BIM.Transform transform)
			{
				var geometryOptions = new Autodesk.Revit.DB.Options();
				geometryOptions.DetailLevel = (BIM.ViewDetailLevel)ApplicationData.Settings.Calculation.AdvancedGeometry.GeometryDetailLevel;
				geometryOptions.ComputeReferences = true;

				// A new GeometryParser per call, which the Parser setter subscribes to ParseSolid
				// and ParseMesh.
				Parser = new GeometryParser(geometryOptions);
				Geometry = new List<Core.ISurfaceGeometry>();
				Parser.ParseElement(element, ref transform, false);
				return new Core.SurfaceGeometry3(Geometry);
			}

			#region Parser
			private GeometryParser _Parser;

			private GeometryParser Parser
			{
				[MethodImpl(MethodImplOptions.Synchronized)]
				get
				{
					return _Parser;
				}

				[MethodImpl(MethodImplOptions.Synchronized)]
				set
				{
					if (_Parser != null)
					{
						_Parser.ParseSolid -= Parser_ParseSolid;
						_Parser.ParseMesh -= Parser_ParseMesh;
					}
					_Parser = value;
					if (_Parser != null)
					{
						_Parser.ParseSolid += Parser_ParseSolid;
						_Parser.ParseMesh += Parser_ParseMesh;
					}
				}
			}
			#endregion

			private void Parser_ParseSolid(BIM.Solid solid)
			{
				// The document title acts as the material group. Parser.Element is non-null here
				// because ParseElement clears it only after all of the element's events have
				// fired.
				if (IncludeSolids)
					Geometry.Add(GeometryParser.CreateSurfacesFromSolid(solid, Parser.Element.Document.Title, IncludeSurfacesWithInvalidMaterials));
			}

			/// <summary>
			/// Meshes are converted with the same document-title material group and the same
			/// invalid-material rule as solids.
			/// </summary>
			private void Parser_ParseMesh(BIM.Mesh mesh)
			{
				if (IncludeMeshes)
					Geometry.Add(GeometryParser.CreateSurfacesFromMesh(mesh, Parser.Element.Document.Title, IncludeSurfacesWithInvalidMaterials));
			}
		}
		#endregion

		#region Easy and Safe calls for GeometryParser.CurveParser
		/// <summary>
		/// Collects every curve reported during a parse, including curves inside nested instances,
		/// as Revit returns them.
		/// </summary>
		private class CurveParser
		{
			private List<BIM.Curve> Curves;

			public List<BIM.Curve> ParseElement(BIM.Element element)
			{
				return ParseElement(element, null);
			}

			/// <summary>
			/// Each call builds new options and a new parser and resets the list before parsing.
			/// </summary>
			public List<BIM.Curve> ParseElement(BIM.Element element, BIM.Transform transform)
			{
				var geometryOptions = new Autodesk.Revit.DB.Options();
				geometryOptions.DetailLevel = (BIM.ViewDetailLevel)ApplicationData.Settings.Calculation.AdvancedGeometry.GeometryDetailLevel;
				geometryOptions.ComputeReferences = true;

				Parser = new GeometryParser(geometryOptions);
				Curves = new List<BIM.Curve>();
				Parser.ParseElement(element, ref transform, false);
				return Curves;
			}

			#region Parser
			private GeometryParser _Parser;

			private GeometryParser Parser
			{
				[MethodImpl(MethodImplOptions.Synchronized)]
				get
				{
					return _Parser;
				}

				[MethodImpl(MethodImplOptions.Synchronized)]
				set
				{
					if (_Parser != null)
						_Parser.ParseCurve -= Parser_ParseCurve;
					_Parser = value;
					if (_Parser != null)
						_Parser.ParseCurve += Parser_ParseCurve;
				}
			}
			#endregion

			/// <summary>
			/// Curves are stored without conversion.
			/// </summary>
			private void Parser_ParseCurve(BIM.Curve Curve)
			{
				Curves.Add(Curve);
			}
		}
		#endregion

		#region Intersections
		
		/// <summary>
		/// Check if the solid contains the polygon points (closed interior test)
		/// </summary>
		public static bool SolidContainsPolygon(BIM.Document doc, BIM.Solid solid, Core.Polygon3 polygon)
		{
			// Check if the given points are in the buildings interior
			var curves = polygon.CreateCurves(doc);
			// A polygon that yields no curves is reported as not contained.
			if (curves.IsNullOrEmptyValrefen())
				return false;
			BIM.SolidCurveIntersectionOptions options = new();
			// CurveSegmentsOutside returns the parts of a curve outside the solid, so any segment
			// found means the polygon leaves the solid.
			options.ResultType = BIM.SolidCurveIntersectionMode.CurveSegmentsOutside;
			foreach (BIM.Curve curve in curves)
			{
				var intersections = solid.IntersectWithCurveSafe(curve, options);
				// A null intersection result is treated like no segments, so that edge counts as
				// inside.
				if (intersections != null && intersections.SegmentCount > 0)
					return false;
			}
			return true;
		}
		
		/// <summary>
		/// Check if the solid intersects with any edge of the polygon (boundary intersection detection)
		/// </summary>
		public static bool SolidIntersectsPolygon(BIM.Document doc, BIM.Solid solid, Core.Polygon3 polygon)
		{
			// A null solid gives false before any curves are created.
			if (solid == null)
				return false;

			// Create Revit curves from polygon edges
			var curves = polygon.CreateCurves(doc);
			if (curves.IsNullOrEmptyValrefen())
				return false;

			// Test if any edge intersects the solid using segment intersection mode
			BIM.SolidCurveIntersectionOptions options = new();
			// CurveSegmentsInside returns the parts within the solid, so one inside segment on any
			// edge is enough for a true result.
			options.ResultType = BIM.SolidCurveIntersectionMode.CurveSegmentsInside;
			foreach (BIM.Curve curve in curves)
			{
				var intersections = solid.IntersectWithCurveSafe(curve, options);
				if (intersections != null && intersections.SegmentCount > 0)
					return true;
			}
			
			return false;
		}
		
		/// <summary>
		/// Check if the solid contains all polygons in the geometry (closed interior test for multiple polygons)
		/// </summary>
		public static bool SolidContainsSurfaces(BIM.Document doc, BIM.Solid solid, Core.ISurfaceGeometry geometry)
		{
			// Every polygon of every surface, including the openings, must be contained. Geometry
			// with no surfaces returns true.
			foreach (Core.Surface3 surface in geometry.Surfaces)
			{
				foreach (var polygon in surface.Polygons)
				{
					if (!SolidContainsPolygon(doc, solid, polygon))
						return false;
				}
			}
			return true;
		}
		
		/// <summary>
		/// Check if the solid intersects any polygon in the geometry (boundary intersection detection for multiple polygons)
		/// </summary>
		public static bool SolidIntersectsSurfaces(BIM.Document doc, BIM.Solid solid, Core.ISurfaceGeometry geometry)
		{
			// Any single polygon that crosses the solid gives true. Geometry with no surfaces
			// returns false.
			foreach (Core.Surface3 surface in geometry.Surfaces)
			{
				foreach (var polygon in surface.Polygons)
				{
					if (SolidIntersectsPolygon(doc, solid, polygon))
						return true;
				}
			}
			return false;
		}
		#endregion
		
		#region Helpers
		/// <summary>
		/// Separates the material group from the element id value in material id strings.
		/// </summary>
		public const string MaterialGroupDelimiter = "|";

		/// <summary>
		/// Combines the face's material element id with the group. An InvalidElementId still
		/// produces a string, with its id value after the delimiter.
		/// </summary>
		public static string? SurfaceMaterialId(BIM.Face face, string materialGroup)
		{
			return GroupMaterialId(face.MaterialElementId, materialGroup);
		}

		public static string? GroupMaterialId(BIM.ElementId materialElementId, string materialGroup)
		{
			if (materialElementId == null)
				return null;
			// The format places the group, then the delimiter, then the id. For example, group
			// "Doc" with id 123 gives "Doc|123".
			return string.Format("{0}{2}{1}", materialGroup, materialElementId.Value.ToString(), MaterialGroupDelimiter);
		}

		public static string GetMaterialGroupId(string materialId)
		{
			// Returns the text before the first delimiter, so "Doc|123" gives "Doc". A string
			// without the delimiter makes IndexOf return -1, and Substring throws.
			return materialId.Substring(0, materialId.IndexOf(MaterialGroupDelimiter));
		}

		public static Autodesk.Revit.DB.ElementId GetMaterialId(string materialId)
		{
			// Parses the text after the first delimiter as a 64-bit id, so "Doc|123" gives
			// ElementId 123. Without a delimiter the index becomes 0, and the whole string is
			// parsed.
			return new BIM.ElementId(System.Convert.ToInt64(materialId.Substring(materialId.IndexOf(MaterialGroupDelimiter) + 1)));
		}

		public static void ParseMaterialId(string id, ref string groupId, ref Autodesk.Revit.DB.ElementId materialId)
		{
			// Splits at the first delimiter and returns both parts through the ref parameters. A
			// group name containing the delimiter would therefore be cut short.
			int i = id.IndexOf(MaterialGroupDelimiter);
			groupId = id.Substring(0, i);
			materialId = new BIM.ElementId(System.Convert.ToInt64(id.Substring(i + 1)));
		}
		#endregion
	}
}
