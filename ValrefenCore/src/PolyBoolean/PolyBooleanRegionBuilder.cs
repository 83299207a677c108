/*
 * Builds the result region from library callbacks. CreateNewRegion, AddNewPolygon, AddNewContour
 * and AddVertex each append to the most recently created container, so the calls must come in that
 * nesting order. Integer grid vertices are turned back into PolyBooleanVertex values using the
 * factory's bounds. Every vertex added through AddVertex widens the region's Min and Max.
 * Triangles are added to the current region's triangle list.
 */
using System.Collections.Generic;
using ComplexA5.PolyBoolean.c30;

namespace Valrefen.Core.PolyBoolean
{
    internal class PolyBooleanRegionBuilder : IRegionBuilder
    {
        private readonly PolyBooleanFactory Factory;
        public PolyBooleanRegion Region;
        private PolyBooleanPolygon Polygon;
        private PolyBooleanContour Contour;

        /// <summary>
        /// Without a factory, the interface AddVertex cannot convert grid coordinates, so only
        /// AddVertex(PolyBooleanVertex) is usable.
        /// </summary>
        public PolyBooleanRegionBuilder()
        {
        }

        public PolyBooleanRegionBuilder(PolyBooleanFactory factory1)
        {
            Factory = factory1;
        }

        public object CreateNewRegion()
        {
            Region = new PolyBooleanRegion();
            return Region;
        }

        public object AddNewPolygon()
        {
            // The Polygons list is created on the first polygon, so a region that receives none
            // keeps a null list.
            if (Region.Polygons == null)
                Region.Polygons =
                    new List<PolyBooleanPolygon>();
            Polygon = new PolyBooleanPolygon();
            Region.Polygons.Add(Polygon);
            return Polygon;
        }

        public object AddNewContour()
        {
            Contour = new PolyBooleanContour();
            Polygon.Add(Contour);
            return Contour;
        }

        public object AddVertex(PolyBooleanVertex v)
        {
            Contour.Add(v);
            // The extent grows one vertex at a time, so Min and Max reflect the vertices passed
            // through this method.
            if (v.X < Region.Min.X)
                Region.Min.X = v.X;
            if (v.X > Region.Max.X)
                Region.Max.X = v.X;
            if (v.Y < Region.Min.Y)
                Region.Min.Y = v.Y;
            if (v.Y > Region.Max.Y)
                Region.Max.Y = v.Y;
            return Contour[Contour.Count - 1];
        }

        object IRegionBuilder.AddVertex(object o, int x, int y)
        {
            return PB_IRegionBuilder_AddVertex(x, y);
        }

        private object PB_IRegionBuilder_AddVertex(int x, int y)
        {
            // The same bounds as the input iterator are used, so grid coordinates map back onto
            // the original coordinate extent.
            var vertex = new PolyBooleanVertex(Factory.BoundsMin, Factory.BoundsMax, x, y);
            return AddVertex(vertex);
        }

        void IRegionBuilder.AddTriangle(object polygon, object v1, object v2, object v3)
        {
            PB_IRegionBuilder_AddTriangle(v1, v2, v3);
        }

        private void PB_IRegionBuilder_AddTriangle(object v1, object v2, object v3)
        {
            // The Triangles list is created lazily and stays null when the library reports no
            // triangles.
            if (Region.Triangles == null)
                Region.Triangles = new List<PolyBooleanTriangle>();
            var triangle = new PolyBooleanTriangle((PolyBooleanVertex)v1, (PolyBooleanVertex)v2, (PolyBooleanVertex)v3);
            Region.Triangles.Add(triangle);
        }
    }
}
