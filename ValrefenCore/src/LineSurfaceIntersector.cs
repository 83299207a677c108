/*
 * Builds an axis-aligned bounding-box binary tree over the given geometries once, then answers
 * line queries against it. A query walks the tree depth-first with an explicit stack. It prunes
 * nodes whose box the line misses and checks each surface's own box before the exact surface
 * intersection. The options object supplies the tree's minimum node extent and the two flags
 * forwarded to each surface intersection. Hits are yielded lazily.
 */
using System.ComponentModel;
using JetBrains.Annotations;

namespace Valrefen.Core;

[PublicAPI]
[ImmutableObject(true)]
public class LineSurfaceIntersector
{
    #region Constructors

    public LineSurfaceIntersector(IList<ISurfaceGeometry> entities) : this(entities, null)
    {
    }

    public LineSurfaceIntersector(IList<ISurfaceGeometry> entities, LineSurfaceIntersectorOptions options)
    {
        // A null options argument falls back to the defaults: extent 4, edge hits counted,
        // openings evaluated.
        this.Options = options ?? new LineSurfaceIntersectorOptions();
        this.Tree = new AxisAlignedBoundingBoxBinaryTree(entities, this.Options.TreeNodeMinimumExtent);
        // True only when at least one entity exposes a surface; the query method does not consult
        // this flag.
        this.CanIntersect = entities.SelectMany(e => e.Surfaces).Any();
    }

    #endregion //Constructors

    public LineSurfaceIntersectorOptions Options { get; }

    public AxisAlignedBoundingBoxBinaryTree Tree { get; }

    public bool CanIntersect { get; }

    /// <summary>
    /// This is an iterator, so nothing is traversed until enumeration. Results come in tree-walk
    /// order, not sorted along the line.
    /// </summary>
    public IEnumerable<LinePlaneIntersectionResult<Surface3>> SurfacesIntersectingLine(
        LineSegment3 line, LineSegment3.LineMode mode)
    {
        var stack = new Stack<AxisAlignedBoundingBoxBinaryTree>();
        stack.Push(this.Tree);

        while (stack.Count > 0)
        {
            var node = stack.Pop();
            // When the line misses a node's box, neither its surfaces nor its children are
            // visited, because the children are only pushed inside this branch.
            if (node.BoundingBox.Intersects(line, mode))
            {
                for (int i = 0; i < node.Surfaces.Length; i++)
                {
                    var surface = node.Surfaces[i];
                    if (surface.BoundingBox.Intersects(line, mode))
                    {
                        // The third argument is always false here; the other two come from the
                        // options.
                        var intersection = surface.Intersect(line, mode, false,
                            this.Options.OnSurfaceEdgeIntersects,
                            this.Options.EvaluateSurfaceOpenings);
                        if (intersection.LineIntersectsGeometry)
                            yield return intersection;
                    }
                }

                // Right is pushed before left, so the left child is popped and searched first.
                if (node.HasRight)
                {
                    stack.Push(node.Right);
                }
                if (node.HasLeft)
                {
                    stack.Push(node.Left);
                }
            }
        }
    }
}

[PublicAPI]
public class LineSurfaceIntersectorOptions(
    double treeNodeMinimumExtent,
    bool lineBoundingBoxTestEnabled,
    bool lineSurfaceBoundingBoxTestEnabled,
    bool onSurfaceEdgeIntersects,
    bool evaluateSurfaceOpenings)
{
    /// <summary>
    /// The defaults are minimum extent 4, the line bounding-box test off, and the surface
    /// bounding-box test, edge intersection and opening evaluation on.
    /// </summary>
    public LineSurfaceIntersectorOptions() : this(4,
        false,
        true,
        true,
        true)
    {
    }

    public double TreeNodeMinimumExtent { get; } = treeNodeMinimumExtent;

    public bool LineBoundingBoxTestEnabled { get; } = lineBoundingBoxTestEnabled;

    public bool LineSurfaceBoundingBoxTestEnabled { get; } = lineSurfaceBoundingBoxTestEnabled;

    public bool OnSurfaceEdgeIntersects { get; } = onSurfaceEdgeIntersects;

    public bool EvaluateSurfaceOpenings { get; } = evaluateSurfaceOpenings;
}
