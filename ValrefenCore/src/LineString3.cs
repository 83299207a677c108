/*
 * Models an immutable 3D polyline, open or closed, with an optional id and material id, and offers
 * evaluation along its length, nearest-point queries, buffering and transforms. Segments, length
 * and bounding box are computed lazily from the nodes and kept in private cache fields. The With*
 * methods clone the object and reset whichever caches the changed field affects. The static
 * helpers build elliptical arcs and join open line strings that share end nodes into longer
 * chains, while closed ones pass through unchanged.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using NetTopologySuite;

namespace Valrefen.Core;

/// <summary>
/// Instances are not changed after construction; each With* method returns a modified clone.
/// </summary>
[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class LineString3 : IEquatable<LineString3>, IAxisAlignedBoundingBox3
{
    /// <summary>
    /// Only the four DataMember fields are serialized; after deserialization the cache fields hold
    /// their default values, which the lazy getters read as not yet computed.
    /// </summary>
    [DataMember(Name = "Id")]
    string? _Id;

    [DataMember(Name = "Nodes")]
    ImmutableArray<Vector3> _Nodes;

    [DataMember(Name = "Closed")]
    bool _Closed;

    [DataMember(Name = "MaterialId")]
    string? _MaterialId;

    /// <summary>
    /// Caches derived from the nodes and Closed: a null box or length, or a default or empty
    /// segment array, means the value is recomputed on next access.
    /// </summary>
    AxisAlignedBoundingBox3? _BoundingBox;
    ImmutableArray<LineSegment3> _Segments;
    double? _Length;

    #region Constructors

    /// <summary>
    /// An empty open line with no id and no material id.
    /// </summary>
    public LineString3()
        : this(Enumerable.Empty<Vector3>())
    {
    }

    public LineString3(params Vector3[] nodes)
        : this(null, nodes, null, false)
    {
    }

    public LineString3(IEnumerable<Vector3> nodes)
        : this(null, nodes, null, false)
    {
    }

    public LineString3(IEnumerable<Vector3> nodes, bool closed)
        : this(null, nodes, null, closed)
    {
    }

    public LineString3(IEnumerable<Vector3> nodes, string materialId)
        : this(null, nodes, materialId, false)
    {
    }

    public LineString3(IEnumerable<Vector3> nodes, string materialId, bool closed)
        : this(null, nodes, materialId, closed)
    {
    }

    public LineString3(string? id, IEnumerable<Vector3> nodes)
        : this(id, nodes, null, false)
    {
    }

    public LineString3(string? id, IEnumerable<Vector3> nodes, bool closed)
        : this(id, nodes, null, closed)
    {
    }

    public LineString3(string? id, IEnumerable<Vector3> nodes, string? materialId)
        : this(id, nodes, materialId, false)
    {
    }

    public LineString3(string? id, IEnumerable<Vector3> nodes, string? materialId, bool closed)
    {
        _Id = id;
        // Nodes are stored as an ImmutableArray, so every later read of Nodes sees the same
        // sequence.
        _Nodes = nodes.ToImmutableArray();
        _MaterialId = materialId;
        _Closed = closed;
    }

    /// <summary>
    /// MemberwiseClone carries the caches over to the copy, so each caller must reset the caches
    /// its change invalidates; the hash cache is always cleared because Id, Closed and MaterialId
    /// feed it.
    /// </summary>
    LineString3 ShallowCopyWith(Action<LineString3> action)
    {
        var copy = (LineString3)MemberwiseClone();
        copy._hashCodeCache = null;
        action(copy);
        return copy;
    }

    #endregion

    #region Properties

    public string? Id => _Id;

    /// <summary>
    /// Only the id changes, so the cached geometry stays valid on the copy.
    /// </summary>
    public LineString3 WithId(string value) => ShallowCopyWith(copy => { copy._Id = value; });

    public ImmutableArray<Vector3> Nodes => _Nodes;

    /// <summary>
    /// New nodes invalidate every geometric cache, so all three are reset on the copy.
    /// </summary>
    public LineString3 WithNodes(IEnumerable<Vector3> value) => ShallowCopyWith(copy =>
    {
        copy._Nodes = value.ToImmutableArray();
        copy._BoundingBox = null;
        copy._Segments = ImmutableArray<LineSegment3>.Empty;
        copy._Length = null;
    });

    public bool Closed => _Closed;

    /// <summary>
    /// Closed decides whether a closing segment exists, so the copy's cached segment list and length
    /// are reset.
    /// </summary>
    public LineString3 WithClosed(bool value) => ShallowCopyWith(copy =>
    {
        copy._Closed = value;
        copy._Segments = ImmutableArray<LineSegment3>.Empty;
        copy._Length = null;
    });

    public string MaterialId => _MaterialId;

    /// <summary>
    /// The material id is not part of the geometry, so the caches are kept.
    /// </summary>
    public LineString3 WithMaterialId(string value) => ShallowCopyWith(copy => { copy._MaterialId = value; });

    /// <summary>
    /// Built from the nodes alone, so WithClosed keeps it.
    /// </summary>
    public AxisAlignedBoundingBox3 BoundingBox => _BoundingBox ??= new AxisAlignedBoundingBox3(Nodes);

    /// <summary>
    /// An empty result is recomputed on each access, because an empty array is also the
    /// not-yet-computed marker.
    /// </summary>
    public ImmutableArray<LineSegment3> Segments => !_Segments.IsDefaultOrEmpty ? _Segments : _Segments = CalculateSegments();

    ImmutableArray<LineSegment3> CalculateSegments()
    {
        // With 4 nodes an open line has 3 segments and a closed one has 4; for the last closed
        // segment CircularItem is asked for index 4, one past the end, to supply the end node.
        var count = Closed ? Nodes.Length : Math.Max(Nodes.Length - 1, 0);
        return Enumerable.Range(0, count)
            .Select(i => new LineSegment3(Nodes[i], Nodes.CircularItem(i + 1)))
            .ToImmutableArray();
    }

    /// <summary>
    /// Sum of segment lengths, including the closing segment when Closed is true.
    /// </summary>
    public double Length => _Length ??= Segments.Sum(s => s.Length);

    #endregion

    #region Methods

    /// <summary>
    /// Dispatches on the mode; None and any undefined value throw.
    /// </summary>
    public Vector3? Evaluate(LineEvaluationMode mode, double parameter) => mode switch
    {
        LineEvaluationMode.Parameter => EvaluateParameter(parameter),
        LineEvaluationMode.Distance => EvaluateDistance(parameter),
        LineEvaluationMode.None or _ => throw new ArgumentOutOfRangeException(nameof(mode), mode, null),
    };

    /// <summary>
    /// Scales a fraction of the total length into a distance, so 0.5 on a line of length 7
    /// evaluates at distance 3.5.
    /// </summary>
    public Vector3? EvaluateParameter(double parameter) 
        => EvaluateDistance(parameter * Length);

    /// <summary>
    /// Walks the segments and subtracts each length until the distance falls inside one: with
    /// segment lengths 3 and 4 and distance 5, the first is skipped, 2 remains and the point lies 2
    /// along the second segment.
    /// </summary>
    public Vector3? EvaluateDistance(double distance)
    {
        // Distances outside 0 to Length give null rather than extrapolating.
        if (distance < 0)
        {
            return null;
        }

        if (distance > Length)
        {
            return null;
        }

        foreach (var segment in Segments)
        {
            var segmentLength = segment.Length;
            if (distance <= segmentLength)
            {
                return segment.EvaluateDistance(distance);
            }

            distance -= segmentLength;
        }

        // Reached when rounding in the subtraction leaves a remainder just past the last segment;
        // with no segments at all the result is null.
        return Segments.LastOrDefault()?.EvaluateDistance(distance);
    }

    /// <summary>
    /// Same as the overload without segment, but also reports which segment the point lies on.
    /// </summary>
    public Vector3? Evaluate(LineEvaluationMode mode, double parameter, out LineSegment3? segment) => mode switch
    {
        LineEvaluationMode.Parameter => EvaluateParameter(parameter, out segment),
        LineEvaluationMode.Distance => EvaluateDistance(parameter, out segment),
        LineEvaluationMode.None or _ => throw new ArgumentOutOfRangeException(nameof(mode), mode, null),
    };

    public Vector3? EvaluateParameter(double parameter, out LineSegment3? segment)
        => EvaluateDistance(parameter * Length, out segment);

    public Vector3? EvaluateDistance(double distance, out LineSegment3? segment)
    {
        // Stays null when the distance is out of range; otherwise it holds the last segment
        // visited.
        segment = null;
        if (distance < 0)
        {
            return null;
        }

        if (distance > Length)
        {
            return null;
        }

        foreach (var s in Segments)
        {
            segment = s;
            var segmentLength = segment.Length;
            if (distance <= segmentLength)
            {
                return segment.EvaluateDistance(distance);
            }

            distance -= segmentLength;
        }

        return Segments.LastOrDefault()?.EvaluateDistance(distance);
    }

    public LineString3 BufferHorizontal(double distance) => NetTopologySuite.BufferLineStringHorizontal(this, distance, true);

    /// <summary>
    /// X is the horizontal buffer distance and Y the vertical shift.
    /// </summary>
    public LineString3 BufferHorizontalTranslateVertical(Vector2 offset)
        => BufferHorizontalTranslateVertical(offset.X, offset.Y);

    /// <summary>
    /// Shifts the line along Z first, then buffers the shifted line.
    /// </summary>
    public LineString3 BufferHorizontalTranslateVertical(double horizontalDistance, double verticalDistance)
        => Transform(Transform3.CreateTranslation(new Vector3(0, 0, verticalDistance)))
            .BufferHorizontal(horizontalDistance);

    public LineSegment3 NearestPoints(Vector3 point) => LineString3.NearestPoints(this, point);

    /// <summary>
    /// Finds, for each segment, the shortest connector from the point and keeps the shortest;
    /// LengthSquared orders the connectors the same way as Length.
    /// </summary>
    public static LineSegment3 NearestPoints(LineString3 line, Vector3 point)
        => line.Segments
            .Select(segment => LineSegment3.PointLineDistanceSegment(point, segment, LineSegment3.LineMode.Segment))
            .MinBy(segment => segment.LengthSquared);

    public LineSegment3 NearestPoints(LineString3 line) => NearestPoints(this, line);

    /// <summary>
    /// Tests every segment of one line against every segment of the other, so the work grows with
    /// the product of their segment counts.
    /// </summary>
    public static LineSegment3 NearestPoints(LineString3 lineA, LineString3 lineB)
        => lineA.Segments
            .SelectMany(a => lineB.Segments.Select(b => LineSegment3.LineLineDistanceSegment(a, b, LineSegment3.LineMode.Segment)))
            .MinBy(segment => segment.LengthSquared);

    /// <summary>
    /// Goes through WithNodes, so caches are reset while id, material id and Closed are kept.
    /// </summary>
    public LineString3 Reverse() => WithNodes(Nodes.Reverse());

    /// <summary>
    /// Goes through WithNodes, so the box, segments and length are recomputed for the moved nodes.
    /// </summary>
    public LineString3 Transform(Transform3 transformation) => WithNodes(Nodes.Transform(transformation));

    /// <summary>
    /// O shows the Closed flag.
    /// </summary>
    public override string ToString() => $"N = {Nodes.Length}, O = {Closed}, L = {Length.ToNumericString()}, id = {Id}";

    #endregion

    #region Static Methods

    /// <summary>
    /// Angles are in radians and points lie on center + majorAxis·cos + minorAxis·sin, an ellipse
    /// unless the axes match. The leftover sweep is split, half at the start and the rest at the
    /// end: start 0, end 1.0, step 0.3 gives sweep 1.0, 3 whole steps and a leftover of 0.1, so the
    /// angles are 0, 0.05, 0.35, 0.65, 0.95, 1.0.
    /// </summary>
    public static LineString3 CreateCircularArc(Vector3 center, Vector3 majorAxis, Vector3 minorAxis, double startAngle, double endAngle, double incrementAngle)
    {
        var angles = new List<double>();
        var sweepAngle = endAngle - startAngle;
        var angularSegments = Math.Floor(sweepAngle / incrementAngle);
        var firstIncrementAngle = sweepAngle - (angularSegments * incrementAngle);
        var angle = startAngle;
        angles.Add(angle);
        // Runs at most two more times than the whole-step count; the first angle at or beyond
        // endAngle is replaced by endAngle and ends the list.
        for (var i = 0; i <= angularSegments + 1; i++)
        {
            if (i == 0 && !firstIncrementAngle.AlmostEquals(0))
            {
                angle += firstIncrementAngle / 2.0;
            }
            else
            {
                angle += incrementAngle;
            }

            if (angle < endAngle)
            {
                angles.Add(angle);
            }
            else
            {
                angles.Add(endAngle);
                break;
            }
        }

        return new LineString3(angles.Select(a => center + (majorAxis * Math.Cos(a)) + (minorAxis * Math.Sin(a))));
    }

    /// <summary>
    /// An empty list is returned as is; more than 4000 lines are first merged by NetTopologySuite,
    /// and the result always goes through the internal joining pass.
    /// </summary>
    public static IEnumerable<LineString3> MendLineStrings(IList<LineString3> lines)
    {
        if (lines.Count == 0)
        {
            return lines;
        }

        return MendLineStringsInternal(lines.Count > 4000 ? MendLineStringsNetTopologySuite(lines) : lines);
    }

    /// <summary>
    /// Any exception from the merge is swallowed, and the unmerged lines are passed on instead.
    /// </summary>
    static IList<LineString3> MendLineStringsNetTopologySuite(IList<LineString3> lines)
    {
        try
        {
            return NetTopologySuite.MergeLineStrings(lines);
        }
        catch
        {
            return lines;
        }
    }

    /// <summary>
    /// Yields lazily, so the joining happens while the caller enumerates. Each open, unhandled line
    /// starts a chain, which grows at its end until no free line touches it and then at its front.
    /// Joined lines become new LineString3 objects without id or material id, and they stay open
    /// even when their ends meet. Nodes.First and Last require each line to have at least one node.
    /// </summary>
    static IEnumerable<LineString3> MendLineStringsInternal(IList<LineString3> lines)
    {
        // Indices are 1-based and signed: +k means line k starts at the node and -k means it ends
        // there, leaving 0, the FirstOrDefault default, to mean no match.
        var indices1 = lines.Select((l, i) => Tuple.Create(l.Nodes.First(), i + 1));
        var indices2 = lines.Select((l, i) => Tuple.Create(l.Nodes.Last(), -(i + 1)));

        // Groups both kinds of index by node, using Vector3 equality, so all lines touching a node
        // are found in one lookup.
        var nodes = indices1.Concat(indices2).ToLookup(q => q.Item1, q => q.Item2);

        // Sized Count + 1 so the 1-based index can address it directly; slot 0 is unused.
        var handled = Enumerable.Repeat(false, lines.Count + 1).ToList();
        var handledCount = 0;

        while (handledCount < lines.Count)
        {
            for (var i = 0; i < lines.Count; i++)
            {
                if (!handled[i + 1])
                {
                    var line = lines[i];
                    handled[i + 1] = true;
                    handledCount++;

                    // Closed lines are passed through and never joined; their end nodes are still
                    // in the lookup, so the joins below skip closed lines.
                    if (line.Closed)
                    {
                        yield return line;
                    }
                    else
                    {
                        // Built up as chained lazy sequences and only materialised by the
                        // LineString3 constructor when yielded.
                        var nodesOut = (IEnumerable<Vector3>)lines[i].Nodes;

                        var thisFrontNode = line.Nodes.First();
                        var thisEndNode = line.Nodes.Last();

                        while (true)
                        {
                            // A positive key means the line starts at the chain's end, so it is
                            // appended in order; a negative key means it ends there, so it is
                            // appended reversed.
                            var key = nodes[thisEndNode].FirstOrDefault(q => !handled[Math.Abs(q)] && !lines[Math.Abs(q) - 1].Closed);
                            if (key > 0)
                            {
                                handled[key] = true;
                                handledCount++;
                                key--;
                                // Skip(1) drops the node already shared with the chain's end.
                                nodesOut = nodesOut.Concat(lines[key].Nodes.Skip(1));
                                thisEndNode = lines[key].Nodes.Last();
                            }
                            else if (key < 0)
                            {
                                key = -key;
                                handled[key] = true;
                                handledCount++;
                                key--;
                                nodesOut = nodesOut.Concat(lines[key].Nodes.Reverse().Skip(1));
                                thisEndNode = lines[key].Nodes.First();
                            }
                            else
                            {
                                // Runs only once the end has no free neighbour, and prepends at
                                // the front: a line starting here is reversed, and a line ending
                                // here is used as it is.
                                key = nodes[thisFrontNode].FirstOrDefault(q => !handled[Math.Abs(q)] && !lines[Math.Abs(q) - 1].Closed);
                                if (key > 0)
                                {
                                    handled[key] = true;
                                    handledCount++;
                                    key--;
                                    // The reversed line ends with the shared node, so SkipLast(1)
                                    // drops it; its last node becomes the new chain front.
                                    nodesOut = lines[key].Nodes.Reverse().SkipLast(1).Concat(nodesOut);
                                    thisFrontNode = lines[key].Nodes.Last();
                                }
                                else if (key < 0)
                                {
                                    key = -key;
                                    handled[key] = true;
                                    handledCount++;
                                    key--;
                                    nodesOut = lines[key].Nodes.SkipLast(1).Concat(nodesOut);
                                    thisFrontNode = lines[key].Nodes.First();
                                }
                                else
                                {
                                    break;
                                }
                            }
                        }

                        // Reached once neither end has an unhandled open neighbour.
                        yield return new LineString3(nodesOut);
                    }
                }
            }
        }
    }

    /// <summary>
    /// Greedy joining with list searches instead of a lookup: each pass takes the first unhandled
    /// open line and attaches any line whose end matches either end of the chain, reversing it
    /// where needed.
    /// </summary>
    static List<LineString3> MendLineStringsInternalBasic(IList<LineString3> lines)
    {
        var o = new List<LineString3>();
        var lineIndicesHandled = new HashSet<int>();
        while (lineIndicesHandled.Count < lines.Count)
        {
            List<Vector3>? list = null;
            for (var i = 0; i < lines.Count; i++)
            {
                if (!lineIndicesHandled.Contains(i))
                {
                    var line = lines[i];
                    if (line.Closed)
                    {
                        //Closed loops are passed through unchanged
                        o.Add(line);
                        lineIndicesHandled.Add(i);
                    }
                    else if (list == null)
                    {
                        //The first unhandled open line starts a new chain
                        list = line.Nodes.ToList();
                        lineIndicesHandled.Add(i);
                    }
                    else if (list.Last() == line.Nodes.First())
                    {
                        //order valid, line's first matches list's end, list += line.Skip(1), line MATCHED
                        list.AddValrefen(line.Nodes.Skip(1));
                        lineIndicesHandled.Add(i);
                        // After a match the scan restarts, since lines skipped earlier may now
                        // touch the grown chain.
                        i = 0;
                        continue;
                    }
                    else if (line.Nodes.Last() == list.First())
                    {
                        //order invalid, line's last matches list's front, line[N-1]+list = line
                        list.InsertRange(0, line.Nodes.Take(line.Nodes.Length - 1));
                        lineIndicesHandled.Add(i);
                        i = 0;
                        continue;
                    }
                    else if (list.Last() == line.Nodes.Last())
                    {
                        //first must be reversed
                        list.AddValrefen(line.Nodes.Reverse().Skip(1));
                        lineIndicesHandled.Add(i);
                        i = 0;
                        continue;
                    }
                    else if (line.Nodes.First() == list.First())
                    {
                        //order invalid, line's first matches list's front, line reversed without its first + list = line
                        list.InsertRange(0, line.Nodes.Reverse().Take(line.Nodes.Length - 1));
                        lineIndicesHandled.Add(i);
                        i = 0;
                        continue;
                    }
                }
            }

            if (list is not null)
            {
                // A chain that returns to its start, for example nodes A,B,C,A, becomes a closed
                // line A,B,C, because closing is expressed by the flag, not by a repeated node.
                if (list.First() == list.Last())
                {
                    list.RemoveAt(list.Count - 1);
                    o.Add(new LineString3(list, true));
                }
                else
                {
                    o.Add(new LineString3(list, false));
                }
            }
        }

        return o;
    }

    #endregion

    #region IEquatable<LineString3>
    public override bool Equals(object other)
    {
        // Both operands are typed object here, so this is reference equality.
        if (this == other)
        {
            return true;
        }

        if (other is null)
        {
            return false;
        }

        // Instances of a derived type never compare equal to a base LineString3.
        if (GetType() != other.GetType())
        {
            return false;
        }

        return Equals((LineString3)other);
    }

    /// <summary>
    /// Compares id, nodes, Closed and material id with MemberwiseSingleObjectComparer; the cache
    /// fields are ignored.
    /// </summary>
    public bool Equals(LineString3 other)
    {
        if (other is null)
        {
            return false;
        }

        var comparer = new MemberwiseSingleObjectComparer();

        if (!comparer.Equals(_Id, other._Id))
        {
            return false;
        }

        if (!comparer.Equals(_Nodes, other._Nodes))
        {
            return false;
        }

        if (!comparer.Equals(_Closed, other._Closed))
        {
            return false;
        }

        if (!comparer.Equals(_MaterialId, other._MaterialId))
        {
            return false;
        }

        return true;
    }

    /// <summary>
    /// Cleared on every copy by ShallowCopyWith; it is not a data member, so it starts null after
    /// deserialization.
    /// </summary>
    int? _hashCodeCache;

    /// <summary>
    /// Nodes are left out of the hash; equal objects still hash alike because they share the three
    /// fields used.
    /// </summary>
    public override int GetHashCode() => _hashCodeCache ??= HashCodeCreator.Create(_Id?.GetHashCode() ?? 0, _Closed.GetHashCode(), _MaterialId?.GetHashCode() ?? 0);

    #endregion
}
