/*
 * Traces contour lines at requested values across triangle meshes and places label points along
 * them. Each mesh's value range is computed once, on first use, so meshes that cannot contain a
 * value are skipped. The remaining meshes are cut triangle by triangle, optionally filtered by
 * clipping regions, and the pieces are joined. CreateLabelPositions takes the dictionary returned
 * by CreateIsolines(IEnumerable<double>) and spaces labels by each line's length relative to the
 * longest line.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace Valrefen.Core {
	public class IsolineCreator {
		private Dictionary<TriangleMesh3, Tuple<double, double>> _ValueExtents;

		public IsolineCreator(SurfaceGeometry3 geometry) : this(geometry.Items.OfType<TriangleMesh3>()) {
		}

		public IsolineCreator(IEnumerable<TriangleMesh3> geometry) {
			this.Geometry = geometry.ToList();
		}

		public List<TriangleMesh3> Geometry { get; }
		/// <summary>
		/// Built lazily from Geometry. A mesh with no values gets 0 as both minimum and maximum
		/// through DefaultIfEmpty.
		/// </summary>
		private Dictionary<TriangleMesh3, Tuple<double, double>> ValueExtents => this._ValueExtents ?? (this._ValueExtents = this.Geometry.ToDictionary(g => g, g => new Tuple<double, double>(g.Values.DefaultIfEmpty().Min(), g.Values.DefaultIfEmpty().Max())));

		public ImmutableDictionary<double, ImmutableArray<LineString3>> CreateIsolines(IEnumerable<double> values) {
			return values.ToImmutableDictionary(v => v, this.CreateIsolines);
		}

		public ImmutableArray<LineString3> CreateIsolines(double value) {
			return this.CreateIsolines(value, null);
		}

		public ImmutableArray<LineString3> CreateIsolines(double value, IReadOnlyList<Region3> clippingRegions) {
			return this.Geometry.SelectMany(m => this.CreateIsolines(m, value, clippingRegions)).ToImmutableArray();
		}

		private ImmutableArray<LineString3> CreateIsolines(TriangleMesh3 mesh, double value,
			IReadOnlyList<Region3> clippingRegions) {
			if (mesh == null) {
				return ImmutableArray<LineString3>.Empty;
			}
			var (min, max) = this.ValueExtents[mesh];
			if (value < min || value > max) {
				return ImmutableArray<LineString3>.Empty;
			}
			// Triangles that produce no piece return null and are dropped. The surviving pieces
			// are joined by MendLineStrings.
			var lineStrings = mesh.UnvalidatedPolygons.Select(t => ContourUtilities.CreateIsoline(t, value))
				.WhereNotNullValrefen();
			if (!clippingRegions.IsNullOrEmptyValrefen()) {
				// A piece survives only if all its nodes lie inside one and the same region,
				// tested in 2D, so a piece straddling two regions is dropped.
				lineStrings = lineStrings.Where(p =>
					clippingRegions.Any(r => p.Nodes.All(n => r.Contains2D(n, true, true))));
			}
			return LineString3.MendLineStrings(lineStrings.ToList()).ToImmutableArray();
		}

		public static ImmutableDictionary<double, ImmutableArray<Vector3>> CreateLabelPositions(
			ImmutableDictionary<double, ImmutableArray<LineString3>> isolines, double labelDensity) {
			// With no lines at all, the maximum defaults to 0 and an empty dictionary is returned.
			var maxLineLength = isolines.Values
				.SelectMany(i => i.Select(l => l.Length)).DefaultIfEmpty().Max();
			return maxLineLength == 0
				? ImmutableDictionary<double, ImmutableArray<Vector3>>.Empty
				: isolines.ToImmutableDictionary(i => i.Key,
					i => CreateLabelPositions(i.Value, labelDensity, maxLineLength));
		}

		private static ImmutableArray<Vector3> CreateLabelPositions(IEnumerable<LineString3> lines, double labelDensity, double maxLineLength) {
			return lines.SelectMany(l => CreateLabelPositions(l, labelDensity, maxLineLength)).ToImmutableArray();
		}

		private static IEnumerable<Vector3> CreateLabelPositions(LineString3 line, double labelDensity, double maxLineLength) {
			// basis is both the first parameter and the step. Example with longest 200 and density
			// 2: a line of 400 gives 0.25 and labels at 0.25, 0.5 and 0.75. A line of 200 gives
			// 0.5 and one label at 0.5. A line of 50 gives 2, which falls back to a single label
			// at 0.5.
			var basis = maxLineLength / (labelDensity * line.Length);
			var parameter = basis < 1 ? basis : 0.5;
			while (parameter < 1) {
				var p = line.EvaluateParameter(parameter);
				if (p != null) {
					yield return p;
				}
				parameter += basis;
			}
		}
	}
}
