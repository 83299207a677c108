/*
 * Holds two geometries together with ten read-only flags that name spatial relationships between
 * them. Each value is fixed in the constructor, and the class itself computes nothing.
 */
namespace Valrefen.Core
{
    public class GeometrySpatialRelationship<TypeA, TypeB>
    {
        /// <summary>
        /// Stores every flag exactly as given and does not check that the flags agree, so a caller
        /// could pass, for example, both disjoint and intersects as true.
        /// </summary>
        public GeometrySpatialRelationship(TypeA geometryA, TypeB geometryB, bool equivalent, bool disjoint, bool intersects, bool touches, bool crosses, bool within, bool contains, bool overlaps, bool covers, bool coveredBy)
        {
            GeometryA = geometryA;
            GeometryB = geometryB;
            Equivalent = equivalent;
            Disjoint = disjoint;
            Intersects = intersects;
            Touches = touches;
            Crosses = crosses;
            Within = within;
            Contains = contains;
            Overlaps = overlaps;
            Covers = covers;
            CoveredBy = coveredBy;
        }
        public TypeA GeometryA { get; }
        public TypeB GeometryB { get; }
        public bool Equivalent { get; }
        public bool Disjoint { get; }
        public bool Intersects { get; }
        public bool Touches { get; }
        public bool Crosses { get; }
        public bool Within { get; }
        public bool Contains { get; }
        public bool Overlaps { get; }
        public bool Covers { get; }
        public bool CoveredBy { get; }
    }
}
