/*
 * Traces the boundary between grid points whose results are valid and invalid, on a grid laid over
 * a bounding box, calling a caller-supplied function at most once per grid point. Each grid point
 * is a ContourFinder node. All nodes of one search share a SharedData that holds the key-to-node
 * dictionary, a work deque, the step budget and the callbacks. ProcessSteps first probes lines
 * across the box to find a valid node next to an invalid one. It then repeatedly takes nodes from
 * the deque, walks around each one through invalid points and queues every newly found valid
 * point; each result computed counts as one step of the budget.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace Valrefen.Core.AreaEstimator
{
	[System.Diagnostics.DebuggerDisplay("{Index} {KeyString} {Result}")]
	public class ContourFinder<T> where T : class
	{
		/// <summary>
		/// Creates the root node and its SharedData with zero steps taken; the root is registered
		/// in Nodes but is not evaluated until the first ProcessSteps call.
		/// </summary>
		public ContourFinder(Vector3 key, AxisAlignedBoundingBox3 boundingBox, Vector3 normal, Vector3 resolution, Vector3 origin, System.Func<Vector3, T> getResult, System.Func<T, bool> resultIsValid, System.Func<T, bool> resultIsDegenerate, System.Func<T, T, double> interpolateResults, System.Collections.Generic.Comparer<T> resultComparer)
		{
			Key = key;
			Data = new SharedData(0, 1, boundingBox, normal, resolution, origin, getResult, resultIsValid, resultIsDegenerate, interpolateResults, resultComparer);

			// Index is the node count after registration, so nodes are numbered from 1 in creation
			// order until ProcessSteps renumbers them.
			Data.Nodes.Add(Key, this);
			Index = Data.Nodes.Count;
		}

		/// <summary>
		/// Registering in Nodes is what lets CreateNode and the neighbor lookups find this node
		/// again by key.
		/// </summary>
		ContourFinder(Vector3 key, T result, SharedData data)
		{
			Key = key;
			Result = result;
			Data = data;

			Data.Nodes.Add(Key, this);
			Index = Data.Nodes.Count;
		}

		/// <summary>
		/// The 26 offsets with each component in {1, 0, -1}, excluding the zero vector.
		/// </summary>
		private static readonly System.Collections.Immutable.ImmutableArray<Vector3> NeighborOffsets = CreateNeighborOffsets();

		private string _KeyString;

		public Vector3 Key { get; }
		public T Result { get; set; }
		public SharedData Data { get; }
		public int Index { get; private set; }

		/// <summary>
		/// Built on first use and cached for the debugger display.
		/// </summary>
		private string KeyString => _KeyString ?? (_KeyString = "(" + string.Join(", ", Key.Values().Select(k => k.ToNumericString())) + ")");

		private static System.Collections.Immutable.ImmutableArray<Vector3> CreateNeighborOffsets() => Enumerable.Range(-1, 3).Select(index => -index).ToList().SelectMany(x => Enumerable.Range(-1, 3).Select(index => -index).ToList().SelectMany(y => Enumerable.Range(-1, 3).Select(index => -index).Select(z => new Vector3(x, y, z)))).Where(v => v != Vector3.Origin).ToImmutableArray();

		/// <summary>
		/// Runs until count more results have been computed, or without limit when count is zero or
		/// negative. Returns true when that budget is reached, and false when the deque empties
		/// first or one call processes a million nodes; a later call resumes from the deque.
		/// </summary>
		public bool ProcessSteps(int count)
		{
			try
			{
				Data.StepCountMaximum = count > 0 ? Data.StepCount + count : System.Int32.MaxValue;

				// The first call evaluates the root, chooses a starting node and seeds the deque
				// with it.
				if (Data.StepCount == 0)
				{
					GetResult();

					var searchNodes = InitialSearch(Data.BoundingBox);

					// Drops every valid node found so far, including the one Search returned, so
					// only invalid results stay cached and later visits to those keys create new
					// nodes and evaluate again; ToList lets the removal run without changing the
					// dictionary during enumeration.
					Data.Nodes.Values.Where(n => n.IsValid()).ToList().ForEach(n => Data.Nodes.Remove(n.Key));

					searchNodes.ForEachValrefen(n =>
					{
						Data.Stack.AddLast(n);
						Data.Nodes.Add(n.Key, n);
					});

					// Renumbers every remaining node by its position in Nodes.
					Data.Nodes.ForEachValrefen((n, i) =>
					{
						n.Value.Index = i;
					});
				}

				// The root and the line searches may already have spent the budget.
				if (Data.StepCount >= Data.StepCountMaximum) return true;

				return ProcessStack();
			}
			finally
			{
			}
		}

		/// <summary>
		/// Nodes are taken from the front, while ProcessNeighborNeighbor and PostProcess push to
		/// either end. The million-node cap ends a call even when budget remains.
		/// </summary>
		private bool ProcessStack()
		{
			var count = 0;

			while (Data.Stack.Count > 0)
			{
				var node = Data.Stack.First.Value;

				Data.Stack.RemoveFirst();

				node.Process();
				node.PostProcess();

				if (Data.StepCount >= Data.StepCountMaximum) return true;

				if (++count >= 1000000) return false;
			}

			return Data.StepCount >= Data.StepCountMaximum;
		}

		/// <summary>
		/// Search is applied lazily in order, so it stops at the first line that yields a node and
		/// at most one node is returned. The order is the box diagonal from Maximum to Minimum,
		/// three lines across the p1–p4 rectangle in each of two directions, then eight fanned
		/// lines.
		/// </summary>
		private System.Collections.Generic.IReadOnlyList<ContourFinder<T>> InitialSearch(AxisAlignedBoundingBox3 box)
		{
			var line = new LineSegment3(box.Maximum, box.Minimum);
			// p2 and p4 take the opposite corner's value only on the axis of the diagonal
			// direction's minimum component, so p1..p4 form a rectangle containing the diagonal.
			var minimumComponent = line.Direction.MinimumComponent();
			var p1 = box.Minimum;
			var p2 = box.Minimum.With(minimumComponent, box.Maximum[minimumComponent]);
			var p3 = box.Maximum;
			var p4 = box.Maximum.With(minimumComponent, box.Minimum[minimumComponent]);
			var cb = new LineSegment3(p3, p2);
			var cd = new LineSegment3(p3, p4);
			var ba = new LineSegment3(p2, p1);
			var da = new LineSegment3(p4, p1);
			var count = 5;
			// For count 5 the offsets 0, -1, 1, -2, 2 divided by 4 give 0.5, 0.25, 0.75, 0, 1;
			// Take(count - 2) then keeps the three interior values, centre first.
			var parameters = Enumerable.Range(0, count).Select(i => System.Math.Ceiling(i / 2.0) * (i.IsOdd() ? -1 : 1)).ToList().Select(i => 0.5 + i / (count - 1)).ToList();

			var lines2 = parameters.Select(t => new LineSegment3(ba.EvaluateParameter(t), cd.EvaluateParameter(t))).Take(count - 2).ToList();
			var lines1 = parameters.Select(t => new LineSegment3(da.EvaluateParameter(t), cb.EvaluateParameter(t))).Take(count - 2).ToList();

			var angle1 = Vector3.Angle(cb.Direction, line.Direction).ToDegrees();
			var normal = Vector3.CrossProduct(cb.Direction, cd.Direction);
			var range = 90.0;
			var resolution = 15.0;

			// A 90 degree range in 15 degree steps gives 7 angles.
			count = Convert.ToInt32(range / resolution) + 1;

			// Angles 45, 30, 60, 15, 75, 0, 90, preceded by the angle between cb and the diagonal;
			// each angle rotates cb about its start point, Maximum, around the normal of the
			// rectangle.
			var lines3 = Enumerable.Range(0, count).Select(i => System.Math.Ceiling(i / 2.0) * (i.IsOdd() ? -1 : 1)).Select(i => range / 2 + i * resolution).Prepend(angle1).Select(angle => Transform3.CreateRotation(cb.P1, normal, angle.ToRadians())).Select(t => cb.Transform(t)).ToList();

			var lines4 = lines3.Select(l =>
			{
				// Cuts each rotated line at the smallest finite component of the diagonal's
				// direction divided by the line's end minus Maximum, or at 0 when no component is
				// finite.
				var t = (line.Direction / (l.P2 - box.Maximum)).Values().Where(v => v.IsFiniteNumber()).DefaultIfEmpty().Min();

				return new LineSegment3(l.P1, l.EvaluateParameter(t));
			}).ToList();

			return lines2.Concat(lines1).Concat(lines4).Prepend(line).ToList().Select(Search).WhereNotNullValrefen().Take(1).ToList();
		}

		/// <summary>
		/// Narrows the segment to an adjacent pair of grid points: node1 holds the latest valid
		/// point, node0 the start or latest invalid point. Clamping each new point to 10%–90% of
		/// the current interval makes the interval shrink every pass; after 101 passes without an
		/// adjacent pair the result is null.
		/// </summary>
		private ContourFinder<T> Search(LineSegment3 line)
		{
			var t0 = 0.0;
			var t1 = 1.0;

			var node0 = CreateNode(RoundKey(line.EvaluateParameter(t0)));
			var node1 = CreateNode(RoundKey(line.EvaluateParameter(t1)));

			for (var i = 0; i <= 100; i++)
			{
				// An interpolation of 0.3 on [0, 1] gives t = 0.7 and tn = 0.7; 0.95 would give
				// 0.05, raised to 0.1.
				var t = 1 - Data.InterpolateResults(node0.Result, node1.Result);

				t = NumericExtensions.Bound(t, 0.1, 0.9);

				var tn = t0 + (t1 - t0) * t;

				var node2 = CreateNode(RoundKey(line.EvaluateParameter(tn)));

				if (node2.IsValid())
				{
					t1 = tn;
					node1 = node2;
				}
				else
				{
					t0 = tn;
					node0 = node2;
				}

				// Adjacent means within one grid step on every axis, the same point included.
				if ((node1.GetNeighborOffset(node0.Key).AbsoluteValue().X <= 1) && (node1.GetNeighborOffset(node0.Key).AbsoluteValue().Y <= 1) && (node1.GetNeighborOffset(node0.Key).AbsoluteValue().Z <= 1))
				{
					// A valid node is returned only when its partner is invalid but not
					// degenerate, or node0 when both are valid and node0 is not degenerate; every
					// other adjacent pair yields null.
					if (node0.IsValid() && (!node1.IsValid() && !node1.IsDegenerate())) return node0;
					if (node1.IsValid() && (!node0.IsValid() && !node0.IsDegenerate())) return node1;
					if (node0.IsValid() && node1.IsValid() && !node0.IsDegenerate()) return node0;

					return null;
				}
			}

			return null;
		}

		/// <summary>
		/// Invalid nodes do nothing; a valid node starts a walk from each existing invalid
		/// neighbor, and the final ToList forces the lazy Select to run those walks.
		/// </summary>
		private bool Process()
		{
			if (!IsValid()) return true;

			NeighborOffsets.Where(o => IsExistingNeighbor(o, false)).ToList().Select(o => ProcessNeighbor(this, o)).ToList();

			return true;
		}

		/// <summary>
		/// count is 8 for two plane dimensions. With exactly that many existing neighbors among the
		/// 26 offsets and a single valid one from SingleOrDefaultIfMultiple, that neighbor goes to
		/// the front when its own count differs.
		/// </summary>
		private bool PostProcess()
		{
			var count = Convert.ToInt32(System.Math.Pow(3, Data.Dimensions.Length)) - 1;

			var neighbors = ExistingNeighbors().ToList();

			if (neighbors.Count == count)
			{
				var neighbor = neighbors.Where(n => n.IsValid()).ToList().SingleOrDefaultIfMultiple();

				if (neighbor != null)
				{
					var neighbors2 = neighbor.ExistingNeighbors().ToList();

					if (neighbors2.Count != count)
					{
						Data.Stack.AddFirst(neighbor);

						return true;
					}
				}
			}

			return false;
		}

		/// <summary>
		/// Registered nodes at the 26 offsets; positions without a node are skipped.
		/// </summary>
		private System.Collections.Generic.IEnumerable<ContourFinder<T>> Neighbors()
		{
			return NeighborOffsets.Select(Neighbor).WhereNotNullValrefen();
		}

		private ContourFinder<T> Neighbor(Vector3 offset)
		{
			var neighborKey = GetNeighborKey(offset);

			return Data.Nodes.GetValueOrDefaultValrefen(neighborKey);
		}

		/// <summary>
		/// False when no node exists at the offset; otherwise compares its validity with valid.
		/// </summary>
		private bool IsExistingNeighbor(Vector3 offset, bool valid)
		{
			var neighborKey = GetNeighborKey(offset);

			var neighbor = Data.Nodes.GetValueOrDefaultValrefen(neighborKey);

			return neighbor != null && neighbor.IsValid() == valid;
		}

		private System.Collections.Generic.IEnumerable<ContourFinder<T>> ExistingNeighbors()
		{
			return NeighborOffsets.Select(GetNeighborKey).Select(k => Data.Nodes.GetValueOrDefaultValrefen(k)).WhereNotNullValrefen();
		}

		/// <summary>
		/// The set holds the offsets on the current path, seeded with Origin so the walk never
		/// steps back onto the centre node.
		/// </summary>
		private static bool ProcessNeighbor(ContourFinder<T> origin, Vector3 offset)
		{
			origin.GetNeighborKey(offset);

			var offsets = new System.Collections.Generic.HashSet<Vector3> { Vector3.Origin, offset };

			return ProcessNeighbor(origin, offset, offsets);
		}

		/// <summary>
		/// Changes only the plane dimensions: a zero component tries +1 and -1, a nonzero one tries
		/// 0. In the plane, (1, 0) tries (0, 0), then (1, 1) and (1, -1).
		/// </summary>
		private static bool ProcessNeighbor(ContourFinder<T> origin, Vector3 offset, System.Collections.Generic.HashSet<Vector3> offsets)
		{
			offsets.Add(offset);

			foreach (var d in origin.Data.Dimensions)
			{
				if (Convert.ToInt32(offset[d]) == 0)
				{
					ProcessNeighborNeighbor(origin, offset.With(d, 1), offsets);
					ProcessNeighborNeighbor(origin, offset.With(d, -1), offsets);
				}
				else
				{
					ProcessNeighborNeighbor(origin, offset.With(d, 0), offsets);
				}
			}

			// Removing the offset on return lets other branches pass through it again.
			offsets.Remove(offset);

			return true;
		}

		/// <summary>
		/// Stops at offsets already on the path, keys outside the box and nodes that already exist.
		/// A new valid node is queued, a new degenerate node ends the branch, and a new invalid
		/// node continues the walk from its offset.
		/// </summary>
		private static bool ProcessNeighborNeighbor(ContourFinder<T> origin, Vector3 offset, System.Collections.Generic.HashSet<Vector3> offsets)
		{
			if (offsets.Contains(offset))
			{
				return false;
			}

			var neighborKey = origin.GetNeighborKey(offset);

			if (!origin.Data.BoundingBox.ContainsInclusiveFuzzy(neighborKey))
			{
				return false;
			}

			var neighbor = origin.Data.Nodes.GetValueOrDefaultValrefen(neighborKey);

			if (neighbor == null)
			{
				neighbor = origin.CreateNode(neighborKey);

				if (neighbor.IsValid())
				{
					// A key ratio of 4 / 2 between the last and first plane dimensions goes to the
					// front, 2 / 4 to the back.
					if (neighbor.Key[neighbor.Data.Dimensions.Last()] / neighbor.Key[neighbor.Data.Dimensions.First()] >= 1)
					{
						origin.Data.Stack.AddFirst(neighbor);
					}
					else
					{
						origin.Data.Stack.AddLast(neighbor);
					}

					return true;
				}
				else if (neighbor.IsDegenerate())
				{
					return false;
				}
				else
				{
					return ProcessNeighbor(origin, offset, offsets);
				}
			}

			return false;
		}

		/// <summary>
		/// Evaluates at most once per node, and each evaluation uses one step of the budget.
		/// </summary>
		private void GetResult()
		{
			if (Result == null)
			{
				Result = Data.GetResult(Key);

				Data.StepCount++;
			}
		}

		public bool IsBetter(ContourFinder<T> node) => Data.ResultComparer.Compare(Result, node.Result) > 0;

		public bool IsValid() => Data.ResultIsValid(Result);

		public bool IsDegenerate() => Data.ResultIsDegenerate(Result);

		private Vector3 GetNeighborKey(Vector3 offset) => Key + offset * Data.Resolution;

		/// <summary>
		/// Inverse of GetNeighborKey, rounded to whole grid steps.
		/// </summary>
		private Vector3 GetNeighborOffset(Vector3 key) => ((key - Key) / Data.Resolution).Round(0);

		/// <summary>
		/// Offset is what rounding to Resolution leaves on Origin, added back so keys fall on a
		/// lattice through Origin.
		/// </summary>
		private Vector3 RoundKey(Vector3 key) => key.Round(Data.Resolution) + Data.Offset;

		/// <summary>
		/// Reuses the node at key without evaluating it again, or creates and registers one and
		/// computes its result.
		/// </summary>
		private ContourFinder<T> CreateNode(Vector3 key)
		{
			var n = Data.Nodes.GetValueOrDefaultValrefen(key) ?? new ContourFinder<T>(key, null, Data);

			n.GetResult();

			return n;
		}

		/// <summary>
		/// State shared by every node of one search, read and changed through Data.
		/// </summary>
		public class SharedData
		{
			public SharedData(int stepCount, int stepCountMaximum, AxisAlignedBoundingBox3 boundingBox, Vector3 normal, Vector3 resolution, Vector3 origin, System.Func<Vector3, T> getResult, System.Func<T, bool> resultIsValid, System.Func<T, bool> resultIsDegenerate, System.Func<T, T, double> interpolateResults, System.Collections.Generic.Comparer<T> resultComparer)
			{
				StepCount = stepCount;
				StepCountMaximum = stepCountMaximum;
				BoundingBox = boundingBox;
				Normal = normal;
				Resolution = resolution;
				Origin = origin;
				Offset = origin - origin.Round(Resolution);
				// Keeps the two axes other than Normal's maximum component, as sorted ints; the
				// neighbor walks vary only these.
				var dimensions = new HashSet<Vector3.Component> { Vector3.Component.X, Vector3.Component.Y, Vector3.Component.Z };
				dimensions.Remove(Normal.MaximumComponent());
				Dimensions = dimensions.Select(c => Convert.ToInt32(c)).OrderBy(i => i).ToImmutableArray();
				GetResult = getResult;
				ResultIsValid = resultIsValid;
				ResultIsDegenerate = resultIsDegenerate;
				InterpolateResults = interpolateResults;
				ResultComparer = resultComparer;
			}

			public System.Collections.Generic.Dictionary<Vector3, ContourFinder<T>> Nodes { get; } = new System.Collections.Generic.Dictionary<Vector3, ContourFinder<T>>();
			/// <summary>
			/// Used as a deque: nodes leave from the front and join at either end.
			/// </summary>
			public System.Collections.Generic.LinkedList<ContourFinder<T>> Stack { get; } = new System.Collections.Generic.LinkedList<ContourFinder<T>>();
			public int StepCount { get; set; }
			public int StepCountMaximum { get; set; }
			public readonly AxisAlignedBoundingBox3 BoundingBox;
			public readonly Vector3 Normal;
			public Vector3 Resolution;
			public Vector3 Origin;
			public Vector3 Offset;
			public readonly System.Collections.Immutable.ImmutableArray<int> Dimensions;
			public readonly System.Func<Vector3, T> GetResult;
			public readonly System.Func<T, bool> ResultIsValid;
			public readonly System.Func<T, bool> ResultIsDegenerate;
			public readonly System.Func<T, T, double> InterpolateResults;
			public readonly System.Collections.Generic.Comparer<T> ResultComparer;
		}
	}
}
