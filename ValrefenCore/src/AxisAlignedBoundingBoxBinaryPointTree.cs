/*
 * Stores 3D points in a binary tree of axis-aligned boxes, where each node splits its box in two
 * along one axis and creates a child only when a point first lands in that half. Add walks down
 * from the node it is called on. At each node it picks a side by comparing the point with the box
 * center on the split axis, and moves into the matching child if that child's box accepts the
 * point. Otherwise it keeps the point in this node's Points. The split axis, and whether any split
 * is possible, are computed lazily from Box and MinimumBoxSize and cached, and Left, Right and
 * Points change only through Add.
 */
using System.Collections.Frozen;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;

namespace Valrefen.Core;

[ImmutableObject(true)]
public class AxisAlignedBoundingBoxBinaryPointTree
{
    /// <summary>
    /// Root node: Parent stays null, so AncestorsCount is 0, and children appear later only as Add
    /// places points.
    /// </summary>
    public AxisAlignedBoundingBoxBinaryPointTree(AxisAlignedBoundingBox3 box, Vector3 minimumBoxSize, Vector3 maximumBoxSize)
    {
        Box = box;
        MinimumBoxSize = minimumBoxSize;
        MaximumBoxSize = maximumBoxSize;
        Points = [];
    }

    /// <summary>
    /// Child node created by Add with one half of the parent's box; it copies the parent's
    /// MinimumBoxSize so every level applies the same splitting limit.
    /// </summary>
    private AxisAlignedBoundingBoxBinaryPointTree(AxisAlignedBoundingBoxBinaryPointTree parent, AxisAlignedBoundingBox3 box)
    {
        Parent = parent;
        MinimumBoxSize = parent.MinimumBoxSize;
        Box = box;
        Points = [];
    }

    public AxisAlignedBoundingBoxBinaryPointTree? Parent { get; }
    public AxisAlignedBoundingBoxBinaryPointTree? Left { get; private set; }
    public AxisAlignedBoundingBoxBinaryPointTree? Right { get; private set; }
    public AxisAlignedBoundingBox3 Box { get; }
    public Vector3 MinimumBoxSize { get; }
    public Vector3 MaximumBoxSize { get; }
    public ImmutableArray<Vector3> Points { get; private set; }
    public bool HasParent => Parent is not null;
    public bool HasChildren => HasLeft || HasRight;
    public bool HasLeft => Left is not null;
    public bool HasRight => Right is not null;
    /// <summary>
    /// Counts edges up to the root by recursion, so the root gives 0 and its direct children give
    /// 1.
    /// </summary>
    public int AncestorsCount => HasParent ? Parent!.AncestorsCount + 1 : 0;

    /// <summary>
    /// Number of nodes below this one at any depth: each existing child adds itself plus its own
    /// descendants, so a node whose only child is a leaf gives 1.
    /// </summary>
    public int DescendantsCount
    {
        get
        {
            int count = 0;
            if (HasLeft) count += Left!.DescendantsCount + 1;
            if (HasRight) count += Right!.DescendantsCount + 1;
            return count;
        }
    }

    /// <summary>
    /// Length in edges of the longest path down to a leaf: a leaf gives 0, and a node whose only
    /// child is a leaf gives 1.
    /// </summary>
    public int DescendantsDepth => Math.Max(HasLeft ? Left!.DescendantsDepth + 1 : 0, HasRight ? Right!.DescendantsDepth + 1 : 0);

    /// <summary>
    /// Null means not yet computed; the result depends only on Box and MinimumBoxSize, which never
    /// change, so it is computed once.
    /// </summary>
    private bool? _CanSubdivide;

    private bool CanSubdivide
    {
        get
        {
            if (_CanSubdivide is null)
            {
                _CanSubdivide = CalculateCanSubdivide();
            }
            return _CanSubdivide ?? false;
        }
    }

    private bool CalculateCanSubdivide()
    {
        return !(SubdivideComponent == Vector3.Component.None);
    }

    private Vector3.Component? _SubdivideComponent;

    private Vector3.Component SubdivideComponent
    {
        get
        {
            if (_SubdivideComponent is null)
            {
                _SubdivideComponent = CalculateSubdivideComponent();
            }
            return _SubdivideComponent ?? Vector3.Component.None;
        }
    }

    /// <summary>
    /// Tries axes from widest to narrowest and returns the first whose extent is at least twice
    /// MinimumBoxSize on that axis, so halving it leaves at least the minimum on each side before
    /// rounding. For extents (4, 10, 6) and minimum (1, 6, 2), Y fails because 10 &lt; 12, Z passes
    /// because 6 &gt;= 4, so Z is chosen although Y is wider. OrderByDescending is stable, so equal
    /// extents keep the X, Y, Z order.
    /// </summary>
    private Vector3.Component CalculateSubdivideComponent()
    {
        var extentsXyz = (Box.Extents.X, Vector3.Component.X);
        var extentsY = (Box.Extents.Y, Vector3.Component.Y);
        var extentxZ = (Box.Extents.Z, Vector3.Component.Z);
        var extentComponents = new[] { extentsXyz, extentsY, extentxZ };
        var orderExtents = extentComponents.OrderByDescending(q => q.Item1);
        foreach (var ext in orderExtents.ToArray())
        {
            if (Box.Extents[ext.Item2] >= MinimumBoxSize[ext.Item2] * 2)
            {
                return ext.Item2;
            }
        }
        return Vector3.Component.None;
    }

    private bool? _MustSubdivide;

    private bool MustSubdivide
    {
        get
        {
            if (_MustSubdivide is null)
            {
                _MustSubdivide = CalculateMustSubdivide();
            }
            return _MustSubdivide ?? false;
        }
    }

    /// <summary>
    /// True when the widest axis, as picked by MaximumComponent, is longer than MaximumBoxSize on
    /// that same axis; extents (8, 3, 2) with maximum (5, 5, 5) check X and give true.
    /// </summary>
    private bool CalculateMustSubdivide()
    {
        var component = Box.Extents.MaximumComponent();
        return Box.Extents[component] > MaximumBoxSize[component]; ;
    }

    /// <summary>
    /// Follows a single path down: a node that has children or can split sends the point left or
    /// right by IsLeft. If the child on that side rejects the point, or the new half-box would
    /// reject it, the point stays in this node's Points. A point outside this node's own box raises
    /// InvalidOperationException, which on the root means it lies outside the whole tree.
    /// </summary>
    public void Add(Vector3 point)
    {
        bool added = false;
        if (HasChildren || CanSubdivide)
        {
            // IsLeft compares against the exact box center, while the child boxes split at the
            // rounded midpoint; when the two differ, a point lying between them is rejected by the
            // child on its side and is kept in this node.
            if (IsLeft(point, Box))
            {
                if (HasLeft)
                {
                    // Add to the left node
                    if (Left!.Box.ContainsExclusiveExact(point))
                    {
                        Left.Add(point);
                        added = true;
                    }
                }
                else
                {
                    // Create the left node and add to it
                    var boundingBox = CreateBoundingBoxLeft();
                    // The child is created only when the point fits, so empty halves never become
                    // nodes and the other side stays null until a point reaches it.
                    if (boundingBox!.ContainsExclusiveExact(point))
                    {
                        Left = new AxisAlignedBoundingBoxBinaryPointTree(this, boundingBox);
                        Left.Add(point);
                        added = true;
                    }
                }
            }
            else
            {
                if (HasRight)
                {
                    // Add to the right node
                    if (Right!.Box.ContainsExclusiveExact(point))
                    {
                        Right.Add(point);
                        added = true;
                    }
                }
                else
                {
                    // Create the right node and add to it
                    var boundingBox = CreateBoundingBoxRight();
                    if (boundingBox!.ContainsExclusiveExact(point))
                    {
                        Right = new AxisAlignedBoundingBoxBinaryPointTree(this, boundingBox);
                        Right.Add(point);
                        added = true;
                    }
                }
            }
        }
        if (!added)
        {
            if (Box.ContainsExclusiveExact(point))
            {
                // ImmutableArray.Add returns a new array, so the property is reassigned rather
                // than changed in place; a point added twice is stored twice.
                Points = Points.Add(point);
            }
            else
            {
                throw new InvalidOperationException("The point must be entirely contained by the bounding box of this node.");
            }
        }
    }

    /// <summary>
    /// Hands the single-point Add to ForEachValrefen as the callback for the sequence.
    /// </summary>
    public void Add(IEnumerable<Vector3> points) => points.ForEachValrefen(Add);

    /// <summary>
    /// The &lt;= comparison sends a point lying exactly on the center to the left side.
    /// </summary>
    private bool IsLeft(Vector3 point, AxisAlignedBoundingBox3 box)
    {
        return point[SubdivideComponent] <= box.Center[SubdivideComponent];
    }

    /// <summary>
    /// The split plane is the midpoint along SubdivideComponent, passed through
    /// ValrefenMath.RoundNearest with that axis of MinimumBoxSize. The right box below uses the same
    /// value, so the two halves share one boundary. Null is returned only when there is no split
    /// axis.
    /// </summary>
    private AxisAlignedBoundingBox3? CreateBoundingBoxLeft()
    {
        switch (SubdivideComponent)
        {
            case Vector3.Component.X:
                var x = ValrefenMath.RoundNearest((Box.Minimum.X + Box.Maximum.X) * 0.5, MinimumBoxSize.X);
                return new AxisAlignedBoundingBox3(Box.Minimum, Box.Maximum.WithX(x));
            case Vector3.Component.Y:
                var y = ValrefenMath.RoundNearest((Box.Minimum.Y + Box.Maximum.Y) * 0.5, MinimumBoxSize.Y);
                return new AxisAlignedBoundingBox3(Box.Minimum, Box.Maximum.WithY(y));
            case Vector3.Component.Z:
                var z = ValrefenMath.RoundNearest((Box.Minimum.Z + Box.Maximum.Z) * 0.5, MinimumBoxSize.Z);
                return new AxisAlignedBoundingBox3(Box.Minimum, Box.Maximum.WithZ(z));
        }
        return null;
    }

    /// <summary>
    /// Mirror of CreateBoundingBoxLeft: keeps Maximum and raises Minimum on the split axis to the
    /// same rounded midpoint, so the two halves meet without a gap or overlap.
    /// </summary>
    private AxisAlignedBoundingBox3? CreateBoundingBoxRight()
    {

        switch (SubdivideComponent)
        {
            case Vector3.Component.X:
                var x = ValrefenMath.RoundNearest((Box.Minimum.X + Box.Maximum.X) * 0.5, MinimumBoxSize.X);
                return new AxisAlignedBoundingBox3(Box.Minimum.WithX(x), Box.Maximum);
            case Vector3.Component.Y:
                var y = ValrefenMath.RoundNearest((Box.Minimum.Y + Box.Maximum.Y) * 0.5, MinimumBoxSize.Y);
                return new AxisAlignedBoundingBox3(Box.Minimum.WithY(y), Box.Maximum);
            case Vector3.Component.Z:
                var z = ValrefenMath.RoundNearest((Box.Minimum.Z + Box.Maximum.Z) * 0.5, MinimumBoxSize.Z);
                return new AxisAlignedBoundingBox3(Box.Minimum.WithZ(z), Box.Maximum);
        }
        return null;
    }
}
