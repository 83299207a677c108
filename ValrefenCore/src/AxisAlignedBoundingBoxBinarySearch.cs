/*
 * Explores a 3D region by recursively halving boxes, splitting a box into both halves whenever one
 * of its sample points passes a test or the box is larger than allowed. Each node evaluates
 * GetResult at every point from Box.Nodes() and counts the results that ResultIsValid accepts. If
 * any result passes, or MustSubdivide is true, the node creates both child halves. A child's
 * constructor calls Process at once, so one Process call on the root builds the whole tree
 * depth-first, right half before left. The two delegates pass unchanged from the root to every
 * node.
 */
using System.Collections.Frozen;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;

namespace Valrefen.Core;

[ImmutableObject(true)]
public class AxisAlignedBoundingBoxBinarySearch
{
    private readonly Func<Vector3, AreaEstimator.Result> GetResult;
    private readonly Func<AreaEstimator.Result, bool> ResultIsValid;

    /// <summary>
    /// Root node: unlike child nodes it does not call Process, so the caller must call Process on
    /// it to build the tree; Fixed keeps the Vector3 default here.
    /// </summary>
    public AxisAlignedBoundingBoxBinarySearch(AxisAlignedBoundingBox3 boundingBox, Vector3 minimumBoxSize,
        Vector3 maximumBoxSize, Func<Vector3, AreaEstimator.Result> getResult, Func<AreaEstimator.Result, bool> resultIsValid)
    {
        Box = boundingBox;
        MinimumBoxSize = minimumBoxSize;
        MaximumBoxSize = maximumBoxSize;
        GetResult = getResult;
        ResultIsValid = resultIsValid;
    }

    /// <summary>
    /// All fields are set before Process runs, because Process reads Box, MinimumBoxSize,
    /// MaximumBoxSize and both delegates. Fixed starts as NaN on every axis, and nothing in this
    /// class changes it afterwards.
    /// </summary>
    private AxisAlignedBoundingBoxBinarySearch(AxisAlignedBoundingBoxBinarySearch parent, AxisAlignedBoundingBox3 box)
    {
        Parent = parent;
        Box = box;
        MinimumBoxSize = parent.MinimumBoxSize;
        MaximumBoxSize = parent.MaximumBoxSize;
        Fixed = new(double.NaN, double.NaN, double.NaN);
        GetResult = parent.GetResult;
        ResultIsValid = parent.ResultIsValid;
        Process();
    }

    public AxisAlignedBoundingBoxBinarySearch? Parent { get; }
    public AxisAlignedBoundingBoxBinarySearch? Left { get; private set; }
    public AxisAlignedBoundingBoxBinarySearch? Right { get; private set; }
    public AxisAlignedBoundingBox3 Box { get; }
    public Vector3 MinimumBoxSize { get; }
    public Vector3 MaximumBoxSize { get; }
    public Vector3 Fixed { get; }
    public bool HasParent => Parent is not null;
    public bool HasChildren => HasLeft || HasRight;
    public bool HasLeft => Left is not null;
    public bool HasRight => Right is not null;
    public int AncestorsCount => HasParent ? Parent!.AncestorsCount + 1 : 0;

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

    public int DescendantsDepth => Math.Max(HasLeft ? Left!.DescendantsDepth + 1 : 0, HasRight ? Right!.DescendantsDepth + 1 : 0);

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
    /// Picks the widest axis whose extent is at least twice MinimumBoxSize on that axis. For
    /// extents (2, 2, 2) and minimum (1, 1, 1), all three tie and pass, and the stable ordering
    /// picks X.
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
    /// Lets an oversized box split even when none of its samples is valid; extents (12, 4, 4) with
    /// maximum (10, 10, 10) check X and give true.
    /// </summary>
    private bool CalculateMustSubdivide()
    {
        var component = Box.Extents.MaximumComponent();
        return Box.Extents[component] > MaximumBoxSize[component]; ;
    }

    /// <summary>
    /// Does nothing once the box can no longer be split, which is what ends the recursion. Every
    /// sample point is evaluated even after the first valid one, so GetResult runs once per point
    /// of Box.Nodes() on each call. A repeat call on a node that already has both children only
    /// repeats the sampling.
    /// </summary>
    public void Process()
    {
        if (HasChildren || CanSubdivide)
        {
            int count = 0;
            foreach (var node in Box.Nodes())
            {
                var result = GetResult(node);
                if (ResultIsValid(result))
                {
                    count++;
                }
            }
            // A single valid sample is enough; with none, the box is split only when MustSubdivide
            // is true.
            if (count > 0 || MustSubdivide)
            {
                // The right child is built, and its whole subtree processed, before the left child
                // is even created.
                if (!HasRight)
                {
                    var right = CreateBoundingBoxRight();
                    // The ! relies on CanSubdivide having found a split axis, which is the only
                    // case where the Create methods return a box.
                    Right = new AxisAlignedBoundingBoxBinarySearch(this, right!);
                }
                if (!HasLeft)
                {
                    var left = CreateBoundingBoxLeft();
                    Left = new AxisAlignedBoundingBoxBinarySearch(this, left!);
                }
            }
        }
    }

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
    /// Mirrors CreateBoundingBoxLeft with the same rounded midpoint, so the two halves share one
    /// face.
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
