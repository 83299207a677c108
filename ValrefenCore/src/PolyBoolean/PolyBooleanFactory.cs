/*
 * Wraps the library Factory so that it can combine two PolyBooleanRegion inputs. The constructor
 * first grows one bounding box over both regions and then validates each region against that box.
 * Only after that does it hand the library an iterator that walks each region polygon by polygon,
 * contour by contour and vertex by vertex. The iterator turns every vertex into integer grid
 * coordinates using the shared BoundsMin and BoundsMax. CalculateResult makes a builder tied to
 * the same bounds, so the output grid coordinates map back over the same extent as the input.
 */
using System;
using ComplexA5.PolyBoolean.c30;

namespace Valrefen.Core.PolyBoolean
{
    internal class PolyBooleanFactory
    {
        private readonly Factory RealFactory;

        public PolyBooleanVertex BoundsMin { get; }

        public PolyBooleanVertex BoundsMax { get; }

        public PolyBooleanFactory(PolyBooleanRegion a, PolyBooleanRegion b)
        {
            // The bounds start inverted, with Min far above Max, so the first real extent replaces
            // both. If both regions are empty, the bounds stay inverted.
            BoundsMin = new PolyBooleanVertex(536870911.0, 536870911.0);
            BoundsMax = new PolyBooleanVertex(-536870912.0, -536870912.0);
            AdjustBoundsByRegion(a);
            AdjustBoundsByRegion(b);
            // Check runs only after both regions have widened the bounds, so each region is
            // validated against the final combined extent. A failure throws a plain Exception
            // naming the region.
            if (!a.Check(BoundsMin, BoundsMax)) throw new Exception("RegionA is invalid!");
            if (!b.Check(BoundsMin, BoundsMax)) throw new Exception("RegionB is invalid!");

            // The iterator keeps a reference to this factory and reads BoundsMin and BoundsMax on
            // every vertex, so it is created only once the bounds are final.
            var iterator = new RegionIterator(this);
            RealFactory = new Factory(iterator, a, b);
        }

        /// <summary>
        /// Checks both corners of the region's extent against both bounds. A region with no
        /// vertices keeps its Min above its Max and leaves the bounds as they are.
        /// </summary>
        private void AdjustBoundsByRegion(PolyBooleanRegion region)
        {
            if (region.Min.X > region.Max.X) return;
            // Example: with the bounds still inverted, a region from (2,5) to (8,9) first sets
            // BoundsMin and BoundsMax to (2,5). Max.X then raises BoundsMax.X to 8 and Max.Y
            // raises BoundsMax.Y to 9.
            if (region.Min.X < BoundsMin.X)
                BoundsMin.X = region.Min.X;
            if (region.Min.X > BoundsMax.X)
                BoundsMax.X = region.Min.X;
            if (region.Min.Y < BoundsMin.Y)
                BoundsMin.Y = region.Min.Y;
            if (region.Min.Y > BoundsMax.Y)
                BoundsMax.Y = region.Min.Y;
            if (region.Max.X < BoundsMin.X)
                BoundsMin.X = region.Max.X;
            if (region.Max.X > BoundsMax.X)
                BoundsMax.X = region.Max.X;
            if (region.Max.Y < BoundsMin.Y)
                BoundsMin.Y = region.Max.Y;
            if (region.Max.Y > BoundsMax.Y)
                BoundsMax.Y = region.Max.Y;
        }

        /// <summary>
        /// A new builder is made on each call, so every result is a fresh region. The triangulation
        /// flag is passed straight to the library.
        /// </summary>
        public object CalculateResult(Operation operation, bool triangulateResultRegion)
        {
            var builder = new PolyBooleanRegionBuilder(this);
            return RealFactory.CalculateResult(operation, builder, triangulateResultRegion);
        }

        /// <summary>
        /// Keeps cursor state for the library. The calls must come as Initialize, then NextPolygon
        /// before NextContour, then NextContour before NextVertex, because Polygon and Contour are
        /// set only by those calls.
        /// </summary>
        private class RegionIterator : IRegionIterator
        {
            private readonly PolyBooleanFactory Factory;
            private PolyBooleanRegion Region;
            private PolyBooleanPolygon Polygon;
            private PolyBooleanContour Contour;
            private int PolygonIndex;
            private int ContourIndex;
            private int VertexIndex;

            public RegionIterator(PolyBooleanFactory factory1)
            {
                Factory = factory1;
            }

            void IRegionIterator.Initialize(object region1)
            {
                PB_IRegionIterator_Initialize(region1);
            }

            private void PB_IRegionIterator_Initialize(object region1)
            {
                Region = (PolyBooleanRegion)region1;
                PolygonIndex = 0;
                ContourIndex = 0;
                VertexIndex = 0;
            }

            bool IRegionIterator.NextPolygon()
            {
                return PB_IRegionIterator_NextPolygon();
            }

            private bool PB_IRegionIterator_NextPolygon()
            {
                // The inner indices are reset even when no polygon is left, so a stale contour
                // position never carries over.
                ContourIndex = 0;
                VertexIndex = 0;
                if (PolygonIndex >= Region.Polygons.Count)
                    return false;
                Polygon = Region.Polygons[PolygonIndex];
                ++PolygonIndex;
                return true;
            }

            bool IRegionIterator.NextContour()
            {
                return PB_IRegionIterator_NextContour();
            }

            private bool PB_IRegionIterator_NextContour()
            {
                VertexIndex = 0;
                if (ContourIndex >= Polygon.Count)
                    return false;
                Contour = Polygon[ContourIndex];
                ++ContourIndex;
                return true;
            }

            bool IRegionIterator.NextVertex(out object o, out int x, out int y)
            {
                return PB_IRegionIterator_NextVertex(out o, out x, out y);
            }

            private bool PB_IRegionIterator_NextVertex(out object o, out int x, out int y)
            {
                // When the contour is exhausted, the out values are null and zero and false ends
                // the vertex loop.
                if (VertexIndex >= Contour.Count)
                {
                    o = null;
                    x = y = 0;
                    return false;
                }
                var vertex = Contour[VertexIndex];
                ++VertexIndex;
                // The original vertex object is handed out alongside its grid coordinates.
                o = vertex;
                vertex.ScaleToGrid(Factory.BoundsMin, Factory.BoundsMax, out x, out y);
                return true;
            }
        }
    }
}
