using System;
using Valrefen.Core;

namespace Valrefen.Helios
{
    /// <summary>
    /// Used to calculate appropriate mesh level (subdivision level) for triangles
    /// </summary>
    /// <remarks>
    /// Adapted from a EEE4 calculator, which is no longer applied (EmbreeMeshGenerator)
    /// </remarks>
    public class MeshLevelCalculator
    {
        /// <summary>
        /// Maximum mesh subdivision level allowed
        /// </summary>
        public int MaximumMeshLevel { get; set; } = 8;

        /// <summary>
        /// Minimum area below which triangles will not be subdivided (m²)
        /// </summary>
        public double MinimumMeshingArea { get; set; } = 1.0d;

        /// <summary>
        /// Maximum (longest side)² / area, above which triangles will not be subdivided
        /// </summary>
        public double MaximumMeshingRatio { get; set; } = 400.0d;

        /// <summary>
        /// Minimum patch mesh level
        /// </summary>
        public int MinimumMeshLevel { get; set; } = 0;

        /// <summary>
        /// Patch mesh level = ceiling( patchLevelFactor * log(DotProduct(triangle.Extents, triangle.Extents), 2) + patchLevelOffset )
        /// </summary>
        public double PatchLevelFactor { get; set; } = 0.25d;

        /// <summary>
        /// Patch mesh level = ceiling( patchLevelFactor * log(DotProduct(triangle.Extents, triangle.Extents), 2) + patchLevelOffset )
        /// </summary>
        public double PatchLevelOffset { get; set; } = 0.0d;

        /// <summary>
        /// DotProduct tolerance for element meshing, below which element level = 0, otherwise 1
        /// </summary>
        public double ElementLevelTolerance { get; set; } = 4.0d;

        /// <summary>
        /// Calculate mesh level (subdivision level) for a triangle
        /// </summary>
        /// <param name="polygon"></param>
        /// <returns></returns>
        public MeshLevel Calculate(Polygon3 polygon)
        {
            return Calculate(polygon, MeshLevelModifier.Zero, MeshLevelModifier.Zero);
        }

        /// <summary>
        /// Calculate mesh level (subdivision level) for a triangle, with patch mesh level and element mesh level for independent level modification
        /// </summary>
        /// <param name="polygon"></param>
        /// <param name="patchLevelModifier"></param>
        /// <param name="elementLevelModifier"></param>
        /// <returns></returns>
        public MeshLevel Calculate(Polygon3 polygon, MeshLevelModifier patchLevelModifier, MeshLevelModifier elementLevelModifier)
        {
            // Triangles smaller than MinimumMeshingArea, or too slender, get the default
            // MeshLevel, which has both levels at 0.
            if (polygon.Area >= MinimumMeshingArea)
            {
                double extentsSquared = Vector3.DotProduct(polygon.BoundingBox.Extents, polygon.BoundingBox.Extents);
                // The slenderness test divides the squared bounding-box extents by the area. With
                // the default limit of 400, a box extents vector of length 20 on an area of 1 is
                // just accepted.
                if (extentsSquared / polygon.Area <= MaximumMeshingRatio)
                {
                    // Modifiers are added before clamping, so a modifier cannot push the level
                    // outside the min/max range.
                    int patchLevel = CalculatePatchLevel(extentsSquared) + (int)patchLevelModifier;
                    patchLevel = patchLevel.Bound(MinimumMeshLevel, MaximumMeshLevel);

                    int elementLevel = CalculateElementLevel(extentsSquared) + (int)elementLevelModifier;
                    // The element level is bounded by whatever is left after the patch level, so
                    // the two together never exceed MaximumMeshLevel, given that MinimumMeshLevel
                    // is at most the remaining room.
                    elementLevel = elementLevel.Bound(MinimumMeshLevel, MaximumMeshLevel - patchLevel);

                    return new MeshLevel(patchLevel, elementLevel);
                }
            }

            return new MeshLevel();
        }

        private int CalculatePatchLevel(double extentsSquared)
        {
            // With the defaults (factor 0.25, offset 0), squared extents of 16 give ceil(0.25*4) =
            // 1, and 256 gives 2. Small extents give negative logs, which are clamped to 0.
            return Math.Max((int)Math.Round(Math.Ceiling(Math.Log(extentsSquared, 2.0d) * PatchLevelFactor + PatchLevelOffset)), 0);
        }

        private int CalculateElementLevel(double extentsSquared)
        {
            // The element level is a step: 1 once squared extents reach the tolerance (4 by
            // default, an extents length of 2), otherwise 0.
            if (extentsSquared >= ElementLevelTolerance)
            {
                return 1;
            }

            return 0;
        }
    }

    /// <summary>
    /// Mesh level structure
    /// </summary>
    /// <remarks>
    /// Adapted from a EEE4 calculator, which is no longer applied (EmbreeMeshGenerator)
    /// </remarks>
    public struct MeshLevel
    {
        /// <summary>
        /// Patch meshing subdivision level
        /// </summary>
        public readonly int PatchLevel;

        /// <summary>
        /// Element meshing subdivision level
        /// </summary>
        public readonly int ElementLevel;

        /// <summary>
        /// MeshLevel structure constructor
        /// </summary>
        /// <param name="patchLevel"></param>
        /// <param name="elementLevel"></param>
        public MeshLevel(int patchLevel, int elementLevel)
        {
            this.PatchLevel = patchLevel;
            this.ElementLevel = elementLevel;
        }
    }
}
