/*
 * Turns planar 3D regions, surfaces and polygons, or loose point sets, into a TriangleMesh3 using
 * one of two backends chosen by the static Mode property. For planar input, each backend projects
 * the geometry and any Steiner points into 2D with the input's Transform2D, triangulates there,
 * and maps the mesh back with the inverse transform. Per-vertex value, texture coordinate and
 * colour travel with the points: the Poly2Tri path stores them on its own vertex subclasses, and
 * the Triangle.NET path packs Z and the attributes into one double array per vertex. Backend
 * failures come back as null rather than as exceptions. Only the region entry point retries with
 * the other backend when the first one returns null. Mode is shared static state, so changing it
 * affects every later call.
 */
using Poly2Tri;
using System.Linq;
using System.Collections.Generic;
using System.Drawing;
using Valrefen.Core;
using MoreLinq;
using System;
using TriangleNet.Meshing;
using TriangleNet.Geometry;
using System.ComponentModel;
using TriangleNet.Smoothing;

namespace Valrefen.Core
{
	/// <summary>
	/// Public entry point; each group of overloads funnels into one full overload that dispatches
	/// on Mode.
	/// </summary>
	public static class Triangulator
	{
		/// <summary>
		/// Gets or sets the triangulation mode.
		/// </summary>
		public static TriangulationMode Mode { get; set; } = TriangulationMode.TriangleNet;

		/// <summary>
		/// Wraps Poly2Tri; its public methods project to 2D, delegate to the nested instance
		/// triangulator, and map a non-null result back to 3D.
		/// </summary>
		private static class Poly2TriWrapper
		{
			/// <summary>
			/// Inside Poly2TriWrapper this nested class hides the outer Triangulator, so `new
			/// Triangulator()` below creates this one.
			/// </summary>
			private class Triangulator
			{
				public TriangleMesh3 Triangulate(IEnumerable<Surface3> surfaces, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors)
				{
					// A channel is enabled when any polygon of any surface carries that attribute,
					// so one textured opening is enough to give the whole mesh texture
					// coordinates; Steiner attributes are not consulted here.
					bool has_values = surfaces.SelectMany(x => x.Polygons).Any(p => p.Values != null);
					bool has_texture_coordinates = surfaces.SelectMany(x => x.Polygons).Any(p => p.TextureCoordinates != null);
					bool has_colors = surfaces.SelectMany(x => x.Polygons).Any(p => p.Colors != null);

					// Channels are fixed when the builder is created, and every triangle below
					// adds exactly three nodes in Poly2Tri's point order.
					var builder = new TriangleMesh3.Builder(true, has_values, has_texture_coordinates, has_colors);

					// Each surface is triangulated with the full Steiner set. All stops at the
					// first surface that fails, and the whole call then returns null even though
					// earlier surfaces already added triangles to the builder.
					if (!surfaces.All(s => Triangulate(CreatePoly2TriPolygonFromSurface3(s, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors), builder)))
						return null;

					return builder.Finish();
				}
				public TriangleMesh3 Triangulate(Surface3 surface, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors)
				{
					bool has_values = surface.Polygons.Any(p => p.Values != null);
					bool has_texture_coordinates = surface.Polygons.Any(p => p.TextureCoordinates != null);
					bool has_colors = surface.Polygons.Any(p => p.Colors != null);

					var builder = new TriangleMesh3.Builder(true, has_values, has_texture_coordinates, has_colors);

					if (!Triangulate(CreatePoly2TriPolygonFromSurface3(surface, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors), builder))
						return null;

					return builder.Finish();
				}
				public TriangleMesh3 Triangulate(Polygon3 polygon, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors)
				{
					// For a single polygon, the builder channels depend on whether Steiner
					// attributes were supplied or the polygon carries its own attributes.
					bool has_values = steinerValues != null || polygon.Values != null;
					bool has_texture_coordinates = steinerTextureCoordinates != null || polygon.TextureCoordinates != null;
					bool has_colors = steinerColors != null || polygon.Colors != null;

					var builder = new TriangleMesh3.Builder(true, has_values, has_texture_coordinates, has_colors);

					if (!Triangulate(CreatePoly2TriPolygonFromPolygon3(polygon, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors), builder))
						return null;

					return builder.Finish();
				}
				/// <summary>
				/// For a bare point set, a channel exists exactly when its sequence is non-null,
				/// regardless of length.
				/// </summary>
				public TriangleMesh3 Triangulate(IEnumerable<Vector3> points, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors)
				{
					bool has_values = values != null;
					bool has_texture_coordinates = textureCoordinates != null;
					bool has_colors = colors != null;

					var builder = new TriangleMesh3.Builder(true, has_values, has_texture_coordinates, has_colors);

					if (!Triangulate(CreatePoly2TriPointSetFromPoints(points, values, textureCoordinates, colors), builder))
						return null;

					return builder.Finish();
				}
				/// <summary>
				/// Runs Poly2Tri in place and copies each triangle's three corners into the
				/// builder. The IVertex casts depend on the points being the PolygonVertex or
				/// TriangulationVertex objects created in this class. Any exception, including a
				/// failed cast, is caught and reported as false.
				/// </summary>
				private static bool Triangulate(Poly2Tri.Polygon polygon, TriangleMesh3.Builder builder)
				{
					try
					{
						P2T.Triangulate(polygon);

						// Positions come back with Z = 0 because only X and Y were handed to
						// Poly2Tri.
						foreach (var triangle in polygon.Triangles)
						{
							var p0 = (IVertex)triangle.Points[0];
							builder.AddTriangleNode(p0.Position, p0.Value, p0.TextureCoordinate, p0.Color);

							var p1 = (IVertex)triangle.Points[1];
							builder.AddTriangleNode(p1.Position, p1.Value, p1.TextureCoordinate, p1.Color);

							var p2 = (IVertex)triangle.Points[2];
							builder.AddTriangleNode(p2.Position, p2.Value, p2.TextureCoordinate, p2.Color);
						}

						return true;
					}
					catch
					{
						return false;
					}
				}
				/// <summary>
				/// Same as the polygon overload, but the corners are cast to TriangulationVertex
				/// and their positions are rebuilt from X and Y at Z = 0.
				/// </summary>
				private static bool Triangulate(PointSet points, TriangleMesh3.Builder builder)
				{
					try
					{
						P2T.Triangulate(points);

						foreach (var triangle in points.Triangles)
						{
							var p0 = (TriangulationVertex)triangle.Points[0];
							builder.AddTriangleNode(new Vector3(p0.X, p0.Y, 0), p0.Value, p0.TextureCoordinate, p0.Color);

							var p1 = (TriangulationVertex)triangle.Points[1];
							builder.AddTriangleNode(new Vector3(p1.X, p1.Y, 0), p1.Value, p1.TextureCoordinate, p1.Color);

							var p2 = (TriangulationVertex)triangle.Points[2];
							builder.AddTriangleNode(new Vector3(p2.X, p2.Y, 0), p2.Value, p2.TextureCoordinate, p2.Color);
						}

						return true;
					}
					catch
					{
						return false;
					}
				}
				/// <summary>
				/// The boundary and each opening are converted without Steiner points, and the
				/// openings become holes. The Steiner points are added once, afterwards, to the
				/// outer polygon.
				/// </summary>
				private static Poly2Tri.Polygon CreatePoly2TriPolygonFromSurface3(Surface3 surface, IEnumerable<Vector3> steinerPoints, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors)
				{
					var polygon = CreatePoly2TriPolygonFromPolygon3(surface.Boundary, null, null, null, null);

					foreach (var opening in surface.Openings)
						polygon.AddHole(CreatePoly2TriPolygonFromPolygon3(opening, null, null, null, null));

					AddSteinerPoints(polygon, steinerPoints, values, textureCoordinates, colors);

					return polygon;
				}
				/// <summary>
				/// Builds one PolygonVertex per node, pairing the node with the entry at the same
				/// index of each attribute array. An attribute array that is default or empty gives
				/// every node the default for that attribute.
				/// </summary>
				private static Poly2Tri.Polygon CreatePoly2TriPolygonFromPolygon3(Polygon3 polygon, IEnumerable<Vector3> steinerPoints, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors)
				{
					var points = new List<PolygonVertex>();

					for (int i = 0; i < polygon.Nodes.Length; i++)
					{
						double value = polygon.Values.IsDefaultOrEmpty ? default : polygon.Values[i];
						Color4 color = polygon.Colors.IsDefaultOrEmpty ? default : polygon.Colors[i];
						Vector2 texture_coordinate = polygon.TextureCoordinates.IsDefaultOrEmpty ? default : polygon.TextureCoordinates[i];

						points.Add(new PolygonVertex(polygon.Nodes[i], value, texture_coordinate, color));
					}

					var result = new Poly2Tri.Polygon(points);
					// With null steinerPoints, as used by CreatePoly2TriPolygonFromSurface3, this
					// adds nothing.
					AddSteinerPoints(result, steinerPoints, values, textureCoordinates, colors);
					return result;
				}
				/// <summary>
				/// Null steinerPoints means no Steiner points at all. Attribute sequences are read
				/// by position and may be null or shorter than the points.
				/// </summary>
				private static void AddSteinerPoints(Poly2Tri.Polygon polygon, IEnumerable<Vector3> steinerPoints, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors)
				{
					if (steinerPoints == null)
						return;

					// Example: 3 points with 2 values gives the third point value 0 through
					// GetValueOrDefault. A missing texture coordinate or colour stays at whatever
					// ElementAtOrDefault returns.
					for (int i = 0; i < steinerPoints.Count(); i++)
					{
						Vector3 point = steinerPoints.ElementAtOrDefault(i);
						double? value = values?.ElementAtOrDefault(i);
						Vector2 texture_coordinates = textureCoordinates?.ElementAtOrDefault(i);
						Color4 colour = colors?.ElementAtOrDefault(i);
						// TriangulationVertex keeps only X and Y of the point, so the Steiner
						// points must already be in the 2D frame.
						polygon.AddSteinerPoint(new TriangulationVertex(point, value.GetValueOrDefault(), texture_coordinates, colour));
					}
				}
				/// <summary>
				/// Attribute sequences are materialised once so the per-point lookups index into
				/// lists. A missing value becomes 0.
				/// </summary>
				private static PointSet CreatePoly2TriPointSetFromPoints(IEnumerable<Vector3> points, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors)
				{
					var valueList = values?.ToList();
					var textureCoordinateList = textureCoordinates?.ToList();
					var colorList = colors?.ToList();
					return new PointSet(points.Select<Vector3, TriangulationPoint>((q, i) => new TriangulationVertex(q, valueList?.ElementAtOrDefault(i) ?? 0, textureCoordinateList?.ElementAtOrDefault(i), colorList?.ElementAtOrDefault(i))).ToList());
				}
				/// <summary>
				/// Lifts a Poly2Tri triangle into a flat Polygon3 lying at Z = 0.
				/// </summary>
				private Polygon3 CreatePolygon3FromPoly2TriTriangle(DelaunayTriangle triangle)
				{
					Vector3 V0 = new Vector3(triangle.Points[0].X, triangle.Points[0].Y, 0);
					Vector3 V1 = new Vector3(triangle.Points[1].X, triangle.Points[1].Y, 0);
					Vector3 V2 = new Vector3(triangle.Points[2].X, triangle.Points[2].Y, 0);

					return new Polygon3(V0, V1, V2);
				}
				/// <summary>
				/// Lifts a 2D point onto Z = 0.
				/// </summary>
				private Vector3 Vector(Point2D point) => new Vector3(point.X, point.Y, 0);
			}

			/// <summary>
			/// A Poly2Tri polygon point that carries attributes, so they are still attached to the
			/// corners of the output triangles.
			/// </summary>
			private class PolygonVertex : PolygonPoint, IVertex
			{
				public PolygonVertex(Vector3 node, double value, Vector2 textureCoordinate, Color4 color) : base(node.X, node.Y)
				{
					Value = value;
					TextureCoordinate = textureCoordinate;
					Color = color;
				}

				/// <summary>
				/// Reads back at Z = 0, and the setter discards Z, because only 2D coordinates live
				/// in the base point.
				/// </summary>
				public Vector3 Position { get => new Vector3(X, Y, 0); set { X = value.X; Y = value.Y; } }
				public double Value { get; set; }
				public Vector2 TextureCoordinate { get; set; }
				public Color4 Color { get; set; }
			}

			/// <summary>
			/// Same attribute carrier as PolygonVertex, but derived from the plain triangulation
			/// point used for Steiner points and point sets.
			/// </summary>
			private class TriangulationVertex : TriangulationPoint, IVertex
			{
				public TriangulationVertex(Vector3 node, double value, Vector2 textureCoordinate, Color4 color) : base(node.X, node.Y)
				{
					Value = value;
					TextureCoordinate = textureCoordinate;
					Color = color;
				}

				public Vector3 Position { get => new Vector3(X, Y, 0); set { X = value.X; Y = value.Y; } }
				public double Value { get; set; }
				public Vector2 TextureCoordinate { get; set; }
				public Color4 Color { get; set; }
			}

			/// <summary>
			/// Common view of both vertex types, used when emitting triangle corners.
			/// </summary>
			private interface IVertex
			{
				Vector3 Position { get; set; }
				double Value { get; set; }
				Vector2 TextureCoordinate { get; set; }
				Color4 Color { get; set; }
			}

			/// <summary>
			/// An empty region returns null before the first surface is read. The first surface's
			/// Transform2D projects the Steiner points and its inverse maps the mesh back, while
			/// each surface contributes its own Surface2D.
			/// </summary>
			public static TriangleMesh3 Triangulate(Region3 region, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors)
			{
				if (region.Surfaces.Length == 0)
				{
					return null;
				}

				var transform = region.Surfaces.First().Transform2D;

				// ToList projects the Steiner points once, rather than re-running the transform on
				// every later enumeration.
				var steinerPointsIn2D = steinerPoints?.Select(x => x.Transform(transform)).ToList();

				// The null-conditional call skips the back-transform when triangulation failed, so
				// null reaches the caller.
				return new Triangulator().Triangulate(region.Surfaces.Select(x => x.Surface2D), steinerPointsIn2D, steinerValues, steinerTextureCoordinates, steinerColors)?.Transform(transform.Inverse);
			}

			public static TriangleMesh3 Triangulate(Surface3 surface, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors)
			{
				var steinerPointsIn2D = steinerPoints?.Select(x => x.Transform(surface.Transform2D)).ToList();

				// Steiner points use the surface's own transform, so they land in the same 2D
				// frame as Surface2D.
				return new Triangulator().Triangulate(surface.Surface2D, steinerPointsIn2D, steinerValues, steinerTextureCoordinates, steinerColors)?.Transform(surface.Transform2D.Inverse);
			}

			public static TriangleMesh3 Triangulate(Polygon3 polygon, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors)
			{
				var steinerPointsIn2D = steinerPoints?.Select(x => x.Transform(polygon.Transform2D)).ToList();

				return new Triangulator().Triangulate(polygon.Polygon2D, steinerPointsIn2D, steinerValues, steinerTextureCoordinates, steinerColors)?.Transform(polygon.Transform2D.Inverse);
			}

			/// <summary>
			/// Points are used as given with no projection. The mesh lies at Z = 0 and the input Z
			/// values are dropped.
			/// </summary>
			public static TriangleMesh3 Triangulate(IEnumerable<Vector3> points, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors)
			{
				var triangulator = new Triangulator();
				return triangulator.Triangulate(points, values, textureCoordinates, colors);
			}
		}

		/// <summary>
		/// Wraps Triangle.NET. Inputs become an IPolygon of contours and free vertices, which are
		/// meshed under the quality settings, optionally refined and smoothed, and then converted
		/// back. Z and the attributes ride along in each vertex's attribute array.
		/// </summary>
		private static class TriangleNetWrapper
		{
			public static TriangleMesh3 Triangulate(Region3 region, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors, TriangulationSettings settings)
			{
				if (region.Surfaces.Length == 0)
				{
					return null;
				}

				var region2d = region.Region2D;

				// Region2D and these Steiner points share region.Transform2D, so both are in the
				// same plane coordinates.
				var steinerPointsIn2D = steinerPoints?.Transform(region.Transform2D);

				var result = Triangulate(CreateInputGeometryFromValrefenRegion(region2d, steinerPointsIn2D, steinerValues, steinerTextureCoordinates, steinerColors), settings);

				// If the whole region fails as one geometry, each surface is triangulated on its
				// own and the pieces are merged, so one bad surface does not lose the rest. Those
				// per-surface results are already transformed back to 3D, so the merged mesh is
				// returned without the region transform.
				if (result == null)
				{
					// Original 3D Steiner points are passed because each surface projects them
					// with its own transform, so every surface receives the full set.
					// WhereNotNullValrefen drops surfaces that failed.
					var meshes = region.Surfaces.Select(surface => Triangulate(surface, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors, settings)).WhereNotNullValrefen();

					// If every surface fails, null is returned, and the public region method then
					// tries Poly2Tri.
					if (meshes.Any())
						return new TriangleMesh3(meshes);
					else
						return null;
				}

				// Only the single-geometry result is still in 2D and needs the inverse region
				// transform.
				return result.Transform(region.Transform2D.Inverse);
			}

			public static TriangleMesh3 Triangulate(Surface3 surface, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors, TriangulationSettings settings)
			{
				// Null Steiner points stay null and add no vertices.
				var steinerPointsIn2D = steinerPoints?.Transform(surface.Transform2D);

				var result = Triangulate(CreateInputGeometryInputFromValrefenSurface(surface.Surface2D, steinerPointsIn2D, steinerValues, steinerTextureCoordinates, steinerColors), settings);

				return result?.Transform(surface.Transform2D.Inverse);
			}

			public static TriangleMesh3 Triangulate(Polygon3 polygon, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors, TriangulationSettings settings)
			{
				var steinerPointsIn2D = steinerPoints?.Transform(polygon.Transform2D);

				var result = Triangulate(CreateInputGeometryFromValrefenPolygon(polygon.Polygon2D, steinerPointsIn2D, steinerValues, steinerTextureCoordinates, steinerColors), settings);

				return result?.Transform(polygon.Transform2D.Inverse);
			}

			public static TriangleMesh3 Triangulate(IEnumerable<Vector3> points, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors, TriangulationSettings settings)
			{
				return Triangulate(CreateInputGeometryInputFromValrefenPoints(points, values, textureCoordinates, colors), settings);
			}

			/// <summary>
			/// Capacity is the node count plus the Steiner count. Surfaces are added one after
			/// another, so contour markers restart at 0 for each surface.
			/// </summary>
			private static TriangleNet.Geometry.Polygon CreateInputGeometryFromValrefenRegion(Region3 region, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors)
			{
				var result = new TriangleNet.Geometry.Polygon(region.NodeCount() + (steinerPoints?.Count() ?? 0));

				foreach (var surface in region.Surfaces)
				{
					AddValrefenSurfaceToInputGeometry(result, surface);
				}

				AddSteinerPointsToInputGeometry(result, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors);

				return result;
			}

			/// <summary>
			/// [Internal] Converts the specified <see cref="Surface3"/> to a <see cref="TriangleNet.Geometry.Polygon"/>.
			/// </summary>
			/// <param name="surface">The surface.</param>
			/// <returns>The converted polygon.</returns>
			private static TriangleNet.Geometry.Polygon CreateInputGeometryInputFromValrefenSurface(Surface3 surface, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors)
			{
				var result = new TriangleNet.Geometry.Polygon(surface.NodeCount() + (steinerPoints?.Count() ?? 0));

				AddValrefenSurfaceToInputGeometry(result, surface);

				AddSteinerPointsToInputGeometry(result, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors);

				return result;
			}

			/// <summary>
			/// [Internal] Converts the specified <see cref="Polygon3"/> to a <see cref="TriangleNet.Geometry.Polygon"/>.
			/// </summary>
			/// <param name="polygon">The polygon.</param>
			/// <returns>The converted polygon.</returns>
			private static TriangleNet.Geometry.Polygon CreateInputGeometryFromValrefenPolygon(Polygon3 polygon, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors)
			{
				// The polygon is added as one non-hole contour with marker 0, followed by the
				// Steiner points as free vertices.
				var result = new TriangleNet.Geometry.Polygon(polygon.Nodes.Length + (steinerPoints?.Count() ?? 0));

				AddValrefenPolygonToInputGeometry(result, polygon, 0, false);

				AddSteinerPointsToInputGeometry(result, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors);

				return result;
			}

			/// <summary>
			/// [Internal] Converts the specified <see cref="Vector3"/> array to a <see cref="TriangleNet.Geometry.Polygon"/>.
			/// </summary>
			/// <param name="points">The points.</param>
			/// <param name="steinerValues">The values.</param>
			/// <param name="textureCoordinates">The texture coordinates.</param>
			/// <param name="colors">The colors.</param>
			/// <returns>The converted polygon.</returns>
			private static TriangleNet.Geometry.Polygon CreateInputGeometryInputFromValrefenPoints(IEnumerable<Vector3> points, IEnumerable<double> steinerValues, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors)
			{
				// With no contours, the input points all become free vertices, each carrying its
				// own Z and attributes.
				var result = new TriangleNet.Geometry.Polygon(points.Count());

				AddSteinerPointsToInputGeometry(result, points, steinerValues, textureCoordinates, colors);

				return result;
			}

			private static void AddValrefenSurfaceToInputGeometry(IPolygon geometry, Surface3 surface)
			{
				// Polygon 0 is the outer contour (marker 0, not a hole); polygons 1, 2, … become
				// holes whose marker equals their index.
				for (int i = 0; i < surface.Polygons.Length; i++)
				{
					AddValrefenPolygonToInputGeometry(geometry, surface.Polygons[i], i, i > 0);
				}
			}

			private static void AddValrefenPolygonToInputGeometry(IPolygon geometry, Polygon3 polygon, int marker, bool hole)
			{
				// Contour vertices carry the polygon's Z and attributes through the same packing
				// as Steiner points.
				var contour = new TriangleNet.Geometry.Contour(CreateTriangleNetVertices(polygon.Nodes, polygon.Values, polygon.TextureCoordinates, polygon.Colors), marker);

				// A hole contour needs a point inside it so Triangle.NET can remove the triangles
				// covering it; an outer contour is added without one.
				if (hole)
					geometry.Add(contour, GetInteriorPoint(polygon, true));
				else
					geometry.Add(contour, false);
			}

			/// <summary>
			/// Returns the midpoint of edge 0 nudged by 1e-9 along a unit normal. For a hole it is
			/// (dy, −dx), to the right of the edge direction; otherwise (−dy, dx), to the left. The
			/// point lies inside the polygon only when its interior is on that side.
			/// </summary>
			private static TriangleNet.Geometry.Point GetInteriorPoint(Polygon3 polygon, bool hole)
			{
				double dist = Math.Pow(10.0, -9.0);

				LineSegment3 edge = polygon.Edge(0);
				Vector3 normal;
				if (hole)
					normal = new Vector3(edge.Direction.Y, -edge.Direction.X, 0).Unit();

				else
					normal = new Vector3(-edge.Direction.Y, edge.Direction.X, 0).Unit();

				// Example: edge 0 from (0,0) to (2,0) of a hole gives a normal of (0,−1) and the
				// point (1, −1e-9).
				Vector3 point = edge.MidPoint + normal * dist;

				return new TriangleNet.Geometry.Point(point.X, point.Y);
			}

			/// <summary>
			/// Reuses sequences that are already IReadOnlyList and copies the others into lists, so
			/// later indexing is cheap; null inputs remain null.
			/// </summary>
			private static void AddSteinerPointsToInputGeometry(IPolygon geometry, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors)
			{
				var steinerPoints2 = steinerPoints as IReadOnlyList<Vector3> ?? steinerPoints?.ToList();
				var values2 = steinerValues as IReadOnlyList<double> ?? steinerValues?.ToList();
				var steinerTextureCoordinates2 = steinerTextureCoordinates as IReadOnlyList<Vector2> ?? steinerTextureCoordinates?.ToList();
				var steinerColors2 = steinerColors as IReadOnlyList<Color4> ?? steinerColors?.ToList();

				AddSteinerPointsToInputGeometryList(geometry, steinerPoints2, values2, steinerTextureCoordinates2, steinerColors2);
			}

			private static void AddSteinerPointsToInputGeometryList(IPolygon geometry, IReadOnlyList<Vector3> steinerPoints, IReadOnlyList<double> values, IReadOnlyList<Vector2> steinerTextureCoordinates, IReadOnlyList<Color4> steinerColors)
			{
				// The iterator runs here, once; a null point list yields no vertices.
				foreach (Vertex vertex in CreateTriangleNetVertices(steinerPoints, values, steinerTextureCoordinates, steinerColors))
					geometry.Add(vertex);
			}

			/// <summary>
			/// Packs each vertex's attributes as [Z, value?, texture?, colour?] in that fixed
			/// order. VertexAttributes recovers the fields from the array length alone, which
			/// assumes texture coordinates add two entries and colours four. Example: Z plus value
			/// plus colour gives length 6.
			/// </summary>
			private static IEnumerable<Vertex> CreateTriangleNetVertices(IReadOnlyList<Vector3> points, IReadOnlyList<double> values, IReadOnlyList<Vector2> textureCoordinates, IReadOnlyList<Color4> colors)
			{
				if (points == null)
					yield break;

				for (int i = 0; i < points.Count; i++)
				{
					var list = new List<double>();

					list.Add(points[i].Z);

					// An attribute list is tested only for emptiness, so any non-empty list must
					// hold an entry for every point index.
					if (!values.IsNullOrEmptyValrefen())
						list.Add(values[i]);

					if (!textureCoordinates.IsNullOrEmptyValrefen())
						list.AddValrefen(textureCoordinates[i].Values());

					if (!colors.IsNullOrEmptyValrefen())
						list.AddValrefen(colors[i].Values());

					var attr = new VertexAttributes(list.ToArray());

					yield return new Vertex(points[i].X, points[i].Y, 1, attr.Attributes);
				}
			}

			/// <summary>
			/// Triangulates the specified geometry.
			/// </summary>
			/// <param name="geometry">The geometry.</param>
			/// <param name="settings">The settings.</param>
			/// <returns>The triangulation result.</returns>
			private static TriangleMesh3 Triangulate(IPolygon geometry, TriangulationSettings settings)
			{
				// Every failure inside, whether in Triangle.NET or the conversion, becomes null,
				// which the region methods use to try something else. Null settings fall back to a
				// default TriangulationSettings.
				try
				{
					if (settings == null)
						settings = new TriangulationSettings();

					var constraints = new ConstraintOptions();

					var options = new QualityOptions
					{
						MinimumAngle = settings.MinimumAngle,
						MaximumAngle = settings.MaximumAngle,
						MaximumArea = settings.MaximumArea
					};

					// Runs the initial constrained triangulation under the angle and area limits.
					IMesh mesh = geometry.Triangulate(constraints, options);

					// The area limit shrinks before each pass. Example: MaximumArea 10, factor 0.5
					// and 2 iterations refine at 5 and then at 2.5. Zero iterations skips
					// refinement.
					for (int i = 1; i <= settings.RefinementIterations; i++)
					{
						options.MaximumArea *= settings.RefinementAreaFactor;
						mesh.Refine(options, false);
					}

					// The smoother is created lazily, so none is allocated when SmoothIterations
					// is 0 or less.
					SimpleSmoother smoother = null;

					for (int i = 1; i <= settings.SmoothIterations; i++)
					{
						smoother ??= new SimpleSmoother();
						smoother.Smooth(mesh);
					}

					return CreateValrefenMeshFromTriangleDotNetMesh(mesh);
				}
				catch
				{
					return null;
				}
			}

			/// <summary>
			/// An empty mesh returns null, which also keeps First() below from running on no
			/// vertices. Node order follows mesh.Vertices enumeration, and triangle indices are
			/// mapped through vertex IDs into that same order.
			/// </summary>
			private static TriangleMesh3 CreateValrefenMeshFromTriangleDotNetMesh(IMesh mesh)
			{
				if (mesh.Vertices.Count == 0)
				{
					return null;
				}

				// Example: vertex IDs 5, 9, 12 in enumeration order map to indices 0, 1, 2, so a
				// triangle (9, 12, 5) becomes (1, 2, 0).
				var lookup = mesh.Vertices.Select((v, i) => new KeyValuePair<int, int>(v.ID, i)).ToDictionary(pair => pair.Key, pair => pair.Value);

				var indices = mesh.Triangles.SelectMany(t => new[] { lookup[t.GetVertexID(0)], lookup[t.GetVertexID(1)], lookup[t.GetVertexID(2)] });

				var nodes = mesh.Vertices.Select(v => new Vector3(v.X, v.Y, 0));
				IEnumerable<double> values = null;
				IEnumerable<Vector2> textureCoordinates = null;
				IEnumerable<Color4> colors = null;

				// The channels are chosen from the first vertex's attribute length alone, and
				// every vertex is then decoded with its own array.
				var attr = new VertexAttributes(mesh.Vertices.First().Attributes);

				if (attr.Attributes.Length != 0)
				{
					var vertex_attributes = mesh.Vertices.Select(v => new VertexAttributes(v.Attributes)).ToList();

					// Restores each node's Z from attribute 0. Without attributes, every node
					// stays at Z = 0.
					nodes = nodes.Zip(vertex_attributes, (n, a) => n.WithZ(a.Z));

					if (attr.Value != null)
						values = vertex_attributes.Select(a => a.Value.GetValueOrDefault());

					if (attr.TextureCoordinate != null)
						textureCoordinates = vertex_attributes.Select(a => a.TextureCoordinate);

					if (attr.Color != null)
						colors = vertex_attributes.Select(a => a.Color);
				}

				// Hands over the nodes, any attribute channels, and the flat index list with three
				// entries per triangle.
				return new TriangleMesh3(null, nodes, values, textureCoordinates, colors, indices, null);
			}

			/// <summary>
			/// Represents a vertex's attributes.
			/// </summary>
			private class VertexAttributes
			{
				/// <summary>
				/// Initializes a new instance of the <see cref="VertexAttributes"/> class.
				/// </summary>
				/// <param name="attributes">The attributes.</param>
				public VertexAttributes(double[] attributes)
				{
					Attributes = attributes;
				}

				/// <summary>
				/// Gets the attributes.
				/// </summary>
				public double[] Attributes { get; }

				/// <summary>
				/// Gets the z coordinate.
				/// </summary>
				public double Z => Attributes.Length >= 1 ? Attributes[0] : default;

				/// <summary>
				/// Gets the value.
				/// </summary>
				public double? Value
				{
					get
					{
						// Value exists only for even lengths 2, 4, 6 and 8 (Z plus value,
						// optionally with texture and/or colour), and it is always at index 1.
						switch (Attributes.Length)
						{
							case 2:
							case 4:
							case 6:
							case 8:
								return Attributes[1];

							default:
								return null;
						}
					}
				}

				/// <summary>
				/// Gets the texture coordinate.
				/// </summary>
				public Vector2 TextureCoordinate
				{
					get
					{
						// Texture coordinates follow Z directly when there is no value (lengths 3
						// and 7), and follow the value when there is one (lengths 4 and 8).
						switch (Attributes.Length)
						{
							case 3:
							case 7:
								return new Vector2(Attributes[1], Attributes[2]);

							case 4:
							case 8:
								return new Vector2(Attributes[2], Attributes[3]);

							default:
								return null;
						};
					}
				}

				/// <summary>
				/// Gets the colour.
				/// </summary>
				public Color4 Color
				{
					get
					{
						// The colour is always the last four entries, so its start index is length
						// − 4. Example: length 7 (Z, u, v, r, g, b, a) reads indices 3 to 6.
						switch (Attributes.Length)
						{
							case 5:
								return new Color4(Attributes[1], Attributes[2], Attributes[3], Attributes[4]);

							case 6:
								return new Color4(Attributes[2], Attributes[3], Attributes[4], Attributes[5]);

							case 7:
								return new Color4(Attributes[3], Attributes[4], Attributes[5], Attributes[6]);

							case 8:
								return new Color4(Attributes[4], Attributes[5], Attributes[6], Attributes[7]);

							default:
								return null;
						}
					}
				}
			}
		}

		/// <summary>
		/// Backends selectable through Mode; TriangleNet is the initial setting.
		/// </summary>
		public enum TriangulationMode
		{
			Poly2Tri,

			TriangleNet
		}

		#region Triangulate Region

		/// <summary>
		/// Triangulates the specified region.
		/// </summary>
		/// <param name="region">The region.</param>
		/// <returns>The triangulated mesh.</returns>
		public static TriangleMesh3 Triangulate(Region3 region, TriangulationSettings settings) => Triangulate(region, null, null, null, null, settings);

		/// <summary>
		/// Triangulates the specified region.
		/// </summary>
		/// <param name="region">The region.</param>
		/// <param name="steinerPoints">The steiner points.</param>
		/// <returns>The triangulated mesh.</returns>
		public static TriangleMesh3 Triangulate(Region3 region, IEnumerable<Vector3> steinerPoints, TriangulationSettings settings) => Triangulate(region, steinerPoints, null, null, null, settings);

		/// <summary>
		/// Triangulates the specified region.
		/// </summary>
		/// <param name="region">The region.</param>
		/// <param name="steinerPoints">The steiner points.</param>
		/// <param name="steinerValues">The steiner values.</param>
		/// <param name="steinerTextureCoordinates">The steiner texture coordinates.</param>
		/// <param name="steinerColors">The steiner colors.</param>
		/// <returns>The triangulated mesh.</returns>
		public static TriangleMesh3 Triangulate(Region3 region, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors, TriangulationSettings settings)
		{
			// For regions only, the chosen backend runs first and the other is tried when it
			// returns null. Settings reach only the Triangle.NET calls.
			switch (Mode)
			{
				case TriangulationMode.Poly2Tri:
					return Poly2TriWrapper.Triangulate(region, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors) ?? TriangleNetWrapper.Triangulate(region, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors, settings);

				case TriangulationMode.TriangleNet:
					return TriangleNetWrapper.Triangulate(region, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors, settings) ?? Poly2TriWrapper.Triangulate(region, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors);

				default:
					// Reached only when Mode holds a value outside the two defined members.
					throw new InvalidEnumArgumentException("Invalid triangulation mode.");
			}
		}

		#endregion

		#region Triangulate Surface

		/// <summary>
		/// Triangulates the specified surface.
		/// </summary>
		/// <param name="surface">The surface.</param>
		/// <returns>The triangulated mesh.</returns>
		public static TriangleMesh3 Triangulate(Surface3 surface, TriangulationSettings settings) => Triangulate(surface, null, null, null, null, settings);

		/// <summary>
		/// Triangulates the specified surface.
		/// </summary>
		/// <param name="surface">The surface.</param>
		/// <param name="steinerPoints">The steiner points.</param>
		/// <returns>The triangulated mesh.</returns>
		public static TriangleMesh3 Triangulate(Surface3 surface, IEnumerable<Vector3> steinerPoints, TriangulationSettings settings) => Triangulate(surface, steinerPoints, null, null, null, settings);

		/// <summary>
		/// Triangulates the specified surface.
		/// </summary>
		/// <param name="surface">The surface.</param>
		/// <param name="steinerPoints">The steiner vertices.</param>
		/// <param name="steinerValues">The steiner values.</param>
		/// <param name="steinerTextureCoordinates">The steiner texture coordinates.</param>
		/// <param name="steinerColors">The steiner colors.</param>
		/// <returns>The triangulated mesh.</returns>
		public static TriangleMesh3 Triangulate(Surface3 surface, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors, TriangulationSettings settings)
		{
			// Unlike regions, there is no fallback here: a failure in the chosen backend returns
			// null, and the Poly2Tri branch ignores settings.
			switch (Mode)
			{
				case TriangulationMode.Poly2Tri:
					return Poly2TriWrapper.Triangulate(surface, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors);

				case TriangulationMode.TriangleNet:
					return TriangleNetWrapper.Triangulate(surface, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors, settings);

				default:
					throw new ArgumentException("Invalid triangulation mode.");
			}
		}

		#endregion

		#region Triangulate Polygon

		/// <summary>
		/// Triangulates the specified polygon.
		/// </summary>
		/// <param name="polygon">The polygon.</param>
		/// <returns>The triangulated mesh.</returns>
		public static TriangleMesh3 Triangulate(Polygon3 polygon, TriangulationSettings settings) => Triangulate(polygon, null, null, null, null, settings);

		/// <summary>
		/// Triangulates the specified polygon.
		/// </summary>
		/// <param name="polygon">The polygon.</param>
		/// <param name="steinerPoints">The steiner points.</param>
		/// <returns>The triangulated mesh.</returns>
		public static TriangleMesh3 Triangulate(Polygon3 polygon, IEnumerable<Vector3> steinerPoints, TriangulationSettings settings) => Triangulate(polygon, steinerPoints, null, null, null, settings);

		/// <summary>
		/// Triangulates the specified polygon.
		/// </summary>
		/// <param name="polygon">The polygon.</param>
		/// <param name="steinerPoints">The steiner vertices.</param>
		/// <param name="steinerValues">The steiner values.</param>
		/// <param name="steinerTextureCoordinates">The steiner texture coordinates.</param>
		/// <param name="steinerColors">The steiner colors.</param>
		/// <returns>The triangulated mesh.</returns>
		public static TriangleMesh3 Triangulate(Polygon3 polygon, IEnumerable<Vector3> steinerPoints, IEnumerable<double> steinerValues, IEnumerable<Vector2> steinerTextureCoordinates, IEnumerable<Color4> steinerColors, TriangulationSettings settings)
		{
			// One backend only; null means that backend failed, and the Poly2Tri branch ignores
			// settings.
			switch (Mode)
			{
				case TriangulationMode.Poly2Tri:
					return Poly2TriWrapper.Triangulate(polygon, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors);

				case TriangulationMode.TriangleNet:
					return TriangleNetWrapper.Triangulate(polygon, steinerPoints, steinerValues, steinerTextureCoordinates, steinerColors, settings);

				default:
					throw new ArgumentException("Invalid triangulation mode.");
			}
		}

		#endregion

		#region Triangulate Points

		/// <summary>
		/// Triangulates the specified points.
		/// </summary>
		/// <param name="points">The points.</param>
		/// <returns>The triangulated mesh.</returns>
		public static TriangleMesh3 Triangulate(IEnumerable<Vector3> points, TriangulationSettings settings) => Triangulate(points, null, null, null, settings);

		/// <summary>
		/// Triangulates the specified points.
		/// </summary>
		/// <param name="points">The points.</param>
		/// <param name="values">The values.</param>
		/// <param name="textureCoordinates">The texture coordinates.</param>
		/// <param name="colors">The colors.</param>
		/// <returns>The triangulated mesh.</returns>
		public static TriangleMesh3 Triangulate(IEnumerable<Vector3> points, IEnumerable<double> values, IEnumerable<Vector2> textureCoordinates, IEnumerable<Color4> colors, TriangulationSettings settings)
		{
			// One backend only. Both paths produce a mesh at Z = 0, and Triangle.NET puts the
			// input Z back from the attributes.
			switch (Mode)
			{
				case TriangulationMode.Poly2Tri:
					return Poly2TriWrapper.Triangulate(points, values, textureCoordinates, colors);

				case TriangulationMode.TriangleNet:
					return TriangleNetWrapper.Triangulate(points, values, textureCoordinates, colors, settings);

				default:
					throw new ArgumentException("Invalid triangulation mode.");
			}
		}

		#endregion
	}
}
