/*
 * Sorts surfaces into a binary tree of axis-aligned boxes, so each surface sits at the deepest
 * node along its path whose box fully contains the surface's own box. The public constructor
 * builds the root box from all entities and inserts every surface of every entity. Add is private,
 * so the tree is filled only there. Each node splits along its widest axis at the exact midpoint,
 * and a child is created only when a surface first fits inside that half. Surfaces that straddle a
 * split plane stay in the node above it.
 */
using System.Collections.Frozen;
using System.Collections.Immutable;
using System.ComponentModel;

namespace Valrefen.Core;

[ImmutableObject(true)]
public class AxisAlignedBoundingBoxBinaryTree
{
    /// <summary>
    /// An InvalidOperationException from Add escapes this constructor if any surface's box is not
    /// inside the box built from the entities; minimumNodeExtent is one scalar applied to all three
    /// axes.
    /// </summary>
    public AxisAlignedBoundingBoxBinaryTree(IList<ISurfaceGeometry> entities, double minimumNodeExtent)
    {
        MinimumBoundingBoxSize = minimumNodeExtent;
        BoundingBox = new AxisAlignedBoundingBox3(entities);
        Surfaces = [];
        entities.SelectMany(x => x.Surfaces).ForEachValrefen(Add);
    }

    /// <summary>
    /// Child created by Add with one half of the parent's box; it inherits the parent's minimum
    /// size and starts with no surfaces.
    /// </summary>
    private AxisAlignedBoundingBoxBinaryTree(AxisAlignedBoundingBoxBinaryTree parent, AxisAlignedBoundingBox3 box)
    {
        Parent = parent;
        MinimumBoundingBoxSize = parent.MinimumBoundingBoxSize;
        BoundingBox = box;
        Surfaces = [];
    }

    public AxisAlignedBoundingBoxBinaryTree? Parent { get; }
    public AxisAlignedBoundingBoxBinaryTree? Left { get; private set; }
    public AxisAlignedBoundingBoxBinaryTree? Right { get; private set; }
    public AxisAlignedBoundingBox3 BoundingBox { get; }
    public double MinimumBoundingBoxSize { get; }
    public ImmutableArray<Surface3> Surfaces { get; private set; }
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

    /// <summary>
    /// True when any single axis is at least twice MinimumBoundingBoxSize; with a minimum of 1 and
    /// extents (0.5, 3, 0.5), Y passes because 3 &gt;= 2. This check does not choose the split
    /// axis, which is always the widest one.
    /// </summary>
    private bool CalculateCanSubdivide()
    {
        var minimumSize = MinimumBoundingBoxSize * 2;
        if (BoundingBox.Extents.X >= minimumSize)
        {
            return true;
        }
        else if (BoundingBox.Extents.Y >= minimumSize)
        {
            return true;
        }
        else if (BoundingBox.Extents.Z >= minimumSize)
        {
            return true;
        }
        else
        {
            return false;
        }
    }

    /// <summary>
    /// BoundingBoxIsLeft picks a side, and the surface moves into that child only if the child's
    /// Contains accepts the whole surface box; otherwise it stays here. A node spanning 0 to 10 on
    /// X splits at 5, so a surface spanning X 4 to 6 has center 5, is sent left, fails the left
    /// box's test and is stored in this node.
    /// </summary>
    private void Add(Surface3 surface)
    {
        bool added = false;
        if (HasChildren || CanSubdivide)
        {
            if (BoundingBoxIsLeft(surface.BoundingBox, BoundingBox))
            {
                if (HasLeft)
                {
                    // Add to the left node
                    if (Left!.BoundingBox.Contains(surface.BoundingBox))
                    {
                        Left.Add(surface);
                        added = true;
                    }
                }
                else
                {
                    // Create the left node and add to it
                    var boundingBox = CreateBoundingBoxLeft(BoundingBox);
                    if (boundingBox!.Contains(surface.BoundingBox))
                    {
                        Left = new AxisAlignedBoundingBoxBinaryTree(this, boundingBox);
                        Left.Add(surface);
                        added = true;
                    }
                }
            }
            else
            {
                if (HasRight)
                {
                    // Add to the right node
                    if (Right!.BoundingBox.Contains(surface.BoundingBox))
                    {
                        Right.Add(surface);
                        added = true;
                    }
                }
                else
                {
                    // Create the right node and add to it
                    var boundingBox = CreateBoundingBoxRight(BoundingBox);
                    if (boundingBox!.Contains(surface.BoundingBox))
                    {
                        Right = new AxisAlignedBoundingBoxBinaryTree(this, boundingBox);
                        Right.Add(surface);
                        added = true;
                    }
                }
            }
        }
        if(!added)
        {
            if (BoundingBox.Contains(surface.BoundingBox))
            {
                // ImmutableArray.Add yields a new array that replaces the property value; the same
                // surface added twice is stored twice.
                Surfaces = Surfaces.Add(surface);
            }
            else
            {
                throw new InvalidOperationException("The surface must be entirely contained by the bounding box of this node.");
            }
        }
    }

    /// <summary>
    /// Uses the widest axis of b, the node's box, which is the same axis the Create methods split
    /// on. Because that split is the unrounded midpoint, b's center lies exactly on the split
    /// plane, and a surface centered on it goes left.
    /// </summary>
    private static bool BoundingBoxIsLeft(AxisAlignedBoundingBox3 a, AxisAlignedBoundingBox3 b)
    {
        var component = b.Extents.MaximumComponent();
        return a.Center[component] <= b.Center[component];
    }

    /// <summary>
    /// Halves the box at the plain midpoint of its widest axis, keeping Minimum and lowering
    /// Maximum on that axis: (0,0,0) to (10,4,2) gives (0,0,0) to (5,4,2). Null comes only when
    /// MaximumComponent returns none of X, Y or Z.
    /// </summary>
    private static AxisAlignedBoundingBox3? CreateBoundingBoxLeft(AxisAlignedBoundingBox3 box)
    {
        switch (box.Extents.MaximumComponent())
        {
            case Vector3.Component.X:
                return new AxisAlignedBoundingBox3(box.Minimum, new Vector3((box.Minimum.X + box.Maximum.X) * 0.5,
                   box.Maximum.Y, box.Maximum.Z));
            case Vector3.Component.Y:
                return new AxisAlignedBoundingBox3(box.Minimum, new Vector3(box.Maximum.X,
                    (box.Minimum.Y + box.Maximum.Y) * 0.5, box.Maximum.Z));
            case Vector3.Component.Z:
                return new AxisAlignedBoundingBox3(box.Minimum, new Vector3(box.Maximum.X,
                    box.Maximum.Y, (box.Minimum.Z + box.Maximum.Z) * 0.5));
        }
        return null;
    }

    /// <summary>
    /// Keeps Maximum and raises Minimum to the same midpoint, so for (0,0,0) to (10,4,2) the right
    /// half is (5,0,0) to (10,4,2).
    /// </summary>
    private static AxisAlignedBoundingBox3? CreateBoundingBoxRight(AxisAlignedBoundingBox3 box)
    {

        switch (box.Extents.MaximumComponent())
        {
            case Vector3.Component.X:
                return new AxisAlignedBoundingBox3(new Vector3((box.Minimum.X + box.Maximum.X) * 0.5,
                   box.Minimum.Y, box.Minimum.Z), box.Maximum);
            case Vector3.Component.Y:
                return new AxisAlignedBoundingBox3(new Vector3(box.Minimum.X,
                    (box.Minimum.Y + box.Maximum.Y) * 0.5, box.Minimum.Z), box.Maximum);
            case Vector3.Component.Z:
                return new AxisAlignedBoundingBox3(new Vector3(box.Minimum.X,
                    box.Minimum.Y, (box.Minimum.Z + box.Maximum.Z) * 0.5), box.Maximum);
        }
        return null;
    }
}
