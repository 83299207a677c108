// Stands in for the Revit API (Autodesk.Revit.DB geometry): plain stand-in with real vector, curve, face and solid math.
using System.Collections;

namespace Autodesk.Revit.DB
{
    public class XYZ
    {
        public XYZ() { }
        public XYZ(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public double this[int i] => i == 0 ? X : i == 1 ? Y : Z;
        public static XYZ Zero { get; } = new XYZ(0, 0, 0);
        public static XYZ BasisX { get; } = new XYZ(1, 0, 0);
        public static XYZ BasisY { get; } = new XYZ(0, 1, 0);
        public static XYZ BasisZ { get; } = new XYZ(0, 0, 1);
        public static XYZ operator +(XYZ a, XYZ b) => new XYZ(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        public static XYZ operator -(XYZ a, XYZ b) => new XYZ(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static XYZ operator -(XYZ a) => new XYZ(-a.X, -a.Y, -a.Z);
        public static XYZ operator *(XYZ a, double s) => new XYZ(a.X * s, a.Y * s, a.Z * s);
        public static XYZ operator *(double s, XYZ a) => a * s;
        public static XYZ operator /(XYZ a, double s) => new XYZ(a.X / s, a.Y / s, a.Z / s);
        public XYZ Add(XYZ o) => this + o;
        public XYZ Multiply(double s) => this * s;
        public double GetLength() => Math.Sqrt(X * X + Y * Y + Z * Z);
        public XYZ Normalize() { var l = GetLength(); return l < 1e-12 ? Zero : this / l; }
        public double DotProduct(XYZ o) => X * o.X + Y * o.Y + Z * o.Z;
        public XYZ CrossProduct(XYZ o) => new XYZ(Y * o.Z - Z * o.Y, Z * o.X - X * o.Z, X * o.Y - Y * o.X);
        public double DistanceTo(XYZ o) => (this - o).GetLength();
        public bool IsZeroLength() => GetLength() < 1e-9;
        public bool IsAlmostEqualTo(XYZ o) => IsAlmostEqualTo(o, 1e-9);
        public bool IsAlmostEqualTo(XYZ o, double tolerance) => DistanceTo(o) <= tolerance;
        public override string ToString() => $"({X:0.######}, {Y:0.######}, {Z:0.######})";
    }

    public class UV
    {
        public UV() { }
        public UV(double u, double v) { U = u; V = v; }
        public double U { get; }
        public double V { get; }
        public static UV Zero { get; } = new UV(0, 0);
        public static UV operator +(UV a, UV b) => new UV(a.U + b.U, a.V + b.V);
        public static UV operator -(UV a, UV b) => new UV(a.U - b.U, a.V - b.V);
        public static UV operator *(UV a, double s) => new UV(a.U * s, a.V * s);
        public double DistanceTo(UV o) => Math.Sqrt((U - o.U) * (U - o.U) + (V - o.V) * (V - o.V));
        public override string ToString() => $"({U:0.######}, {V:0.######})";
    }

    public class Transform
    {
        public Transform(Transform source) { Origin = source.Origin; BasisX = source.BasisX; BasisY = source.BasisY; BasisZ = source.BasisZ; }
        Transform() { }
        public XYZ Origin { get; set; } = XYZ.Zero;
        public XYZ BasisX { get; set; } = XYZ.BasisX;
        public XYZ BasisY { get; set; } = XYZ.BasisY;
        public XYZ BasisZ { get; set; } = XYZ.BasisZ;
        public static Transform Identity => new Transform();
        public static Transform CreateTranslation(XYZ v) => new Transform { Origin = v };
        public static Transform CreateRotation(XYZ axis, double angle) => CreateRotationAtPoint(axis, angle, XYZ.Zero);
        public static Transform CreateRotationAtPoint(XYZ axis, double angle, XYZ point)
        {
            XYZ a = axis.Normalize(); double c = Math.Cos(angle), s = Math.Sin(angle);
            XYZ Rot(XYZ v) => v * c + a.CrossProduct(v) * s + a * (a.DotProduct(v) * (1 - c));
            var t = new Transform { BasisX = Rot(XYZ.BasisX), BasisY = Rot(XYZ.BasisY), BasisZ = Rot(XYZ.BasisZ) };
            t.Origin = point - t.OfVector(point);
            return t;
        }
        public bool IsIdentity => Origin.IsZeroLength() && BasisX.IsAlmostEqualTo(XYZ.BasisX) && BasisY.IsAlmostEqualTo(XYZ.BasisY) && BasisZ.IsAlmostEqualTo(XYZ.BasisZ);
        public double Determinant => BasisX.DotProduct(BasisY.CrossProduct(BasisZ));
        public XYZ OfVector(XYZ v) => BasisX * v.X + BasisY * v.Y + BasisZ * v.Z;
        public XYZ OfPoint(XYZ p) => Origin + OfVector(p);
        public Transform Multiply(Transform right) => new Transform { Origin = OfPoint(right.Origin), BasisX = OfVector(right.BasisX), BasisY = OfVector(right.BasisY), BasisZ = OfVector(right.BasisZ) };
        public static Transform operator *(Transform a, Transform b) => a.Multiply(b);
        /// <summary>
        /// A zero determinant makes this divide by zero, giving infinite or NaN bases. Revit throws
        /// for a transform that cannot be inverted.
        /// </summary>
        public Transform Inverse
        {
            get
            {
                double d = Determinant;
                XYZ r0 = BasisY.CrossProduct(BasisZ) / d, r1 = BasisZ.CrossProduct(BasisX) / d, r2 = BasisX.CrossProduct(BasisY) / d;
                var t = new Transform { BasisX = new XYZ(r0.X, r1.X, r2.X), BasisY = new XYZ(r0.Y, r1.Y, r2.Y), BasisZ = new XYZ(r0.Z, r1.Z, r2.Z) };
                t.Origin = -t.OfVector(Origin);
                return t;
            }
        }
    }

    public class BoundingBoxXYZ
    {
        public XYZ Min { get; set; } = XYZ.Zero;
        public XYZ Max { get; set; } = XYZ.Zero;
        public Transform Transform { get; set; } = Transform.Identity;
        public bool Enabled { get; set; } = true;
        internal static BoundingBoxXYZ Of(IEnumerable<XYZ> points)
        {
            var list = points.ToList();
            if (list.Count == 0) return null;
            return new BoundingBoxXYZ
            {
                Min = new XYZ(list.Min(p => p.X), list.Min(p => p.Y), list.Min(p => p.Z)),
                Max = new XYZ(list.Max(p => p.X), list.Max(p => p.Y), list.Max(p => p.Z))
            };
        }
    }

    public class BoundingBoxUV
    {
        public BoundingBoxUV() { }
        public BoundingBoxUV(double minU, double minV, double maxU, double maxV) { Min = new UV(minU, minV); Max = new UV(maxU, maxV); }
        public UV Min { get; set; } = UV.Zero;
        public UV Max { get; set; } = UV.Zero;
    }

    public enum Visibility { Visible, Invisible, Unknown }

    public abstract class GeometryObject
    {
        public Visibility Visibility { get; internal set; } = Visibility.Visible;
        public bool IsElementGeometry { get; internal set; } = true;
        public ElementId GraphicsStyleId { get; internal set; } = ElementId.InvalidElementId;
        internal abstract GeometryObject Transformed(Transform t);
    }

    public class Plane : GeometryObject
    {
        public XYZ Origin { get; private set; }
        public XYZ Normal { get; private set; }
        public XYZ XVec { get; private set; }
        public XYZ YVec { get; private set; }
        public static Plane CreateByNormalAndOrigin(XYZ normal, XYZ origin)
        {
            var n = normal.Normalize();
            var x = (Math.Abs(n.Z) < 0.9 ? XYZ.BasisZ : XYZ.BasisX).CrossProduct(n).Normalize();
            return new Plane { Origin = origin, Normal = n, XVec = x, YVec = n.CrossProduct(x) };
        }
        public static Plane CreateByOriginAndBasis(XYZ origin, XYZ basisX, XYZ basisY) =>
            new Plane { Origin = origin, XVec = basisX.Normalize(), YVec = basisY.Normalize(), Normal = basisX.CrossProduct(basisY).Normalize() };
        public void Project(XYZ point, out UV uv, out double distance)
        {
            var d = point - Origin;
            uv = new UV(d.DotProduct(XVec), d.DotProduct(YVec));
            distance = Math.Abs(d.DotProduct(Normal));
        }
        internal override GeometryObject Transformed(Transform t) => CreateByOriginAndBasis(t.OfPoint(Origin), t.OfVector(XVec), t.OfVector(YVec));
    }

    public abstract class Curve : GeometryObject
    {
        public Reference Reference { get; internal set; }
        public bool IsBound { get; protected set; } = true;
        public abstract double Length { get; }
        public double ApproximateLength => Length;
        public abstract XYZ Evaluate(double parameter, bool normalized);
        public abstract Transform ComputeDerivatives(double parameter, bool normalized);
        /// <summary>
        /// Any index other than 0 or 1 here just evaluates the line or arc at that normalized
        /// parameter, beyond its ends. Revit's GetEndPoint throws for such an index.
        /// </summary>
        public XYZ GetEndPoint(int index) => Evaluate(index, true);
        public virtual IList<XYZ> Tessellate() => new List<XYZ> { GetEndPoint(0), GetEndPoint(1) };
        public Curve CreateTransformed(Transform t) => (Curve)Transformed(t);
        public abstract Curve CreateReversed();
        public IntersectionResult Project(XYZ point)
        {
            var pts = Tessellate();
            IntersectionResult best = null; double run = 0;
            for (int i = 0; i + 1 < pts.Count; i++)
            {
                XYZ a = pts[i], b = pts[i + 1], ab = b - a;
                double len = ab.GetLength(), s = len < 1e-12 ? 0 : Math.Max(0, Math.Min(1, (point - a).DotProduct(ab) / (len * len)));
                var q = a + ab * s;
                if (best == null || q.DistanceTo(point) < best.Distance) best = new IntersectionResult { XYZPoint = q, Distance = q.DistanceTo(point), Parameter = run + s * len };
                run += len;
            }
            return best;
        }
    }

    public class Line : Curve
    {
        XYZ start, end;
        public static Line CreateBound(XYZ endpoint1, XYZ endpoint2)
        {
            // The stub only rejects endpoints within 1e-6 of each other. Revit rejects any bound
            // line shorter than the application's short-curve tolerance, a much larger length.
            if (endpoint1.IsAlmostEqualTo(endpoint2, 1e-6)) throw new Exceptions.ArgumentsInconsistentException("Curve length is too small.");
            return new Line { start = endpoint1, end = endpoint2 };
        }
        public XYZ Origin => start;
        public XYZ Direction => (end - start).Normalize();
        public override double Length => IsBound ? start.DistanceTo(end) : double.PositiveInfinity;
        public override XYZ Evaluate(double parameter, bool normalized) =>
            normalized ? start + (end - start) * parameter : start + Direction * parameter;
        public override Transform ComputeDerivatives(double parameter, bool normalized)
        {
            var t = Transform.CreateTranslation(Evaluate(parameter, normalized));
            t.BasisX = normalized ? end - start : Direction; t.BasisY = XYZ.Zero; t.BasisZ = XYZ.Zero;
            return t;
        }
        public override Curve CreateReversed() => CreateBound(end, start);
        internal override GeometryObject Transformed(Transform t) => new Line { start = t.OfPoint(start), end = t.OfPoint(end), IsBound = IsBound };
    }

    public class Arc : Curve
    {
        public XYZ Center { get; private set; }
        public double Radius { get; private set; }
        public XYZ XDirection { get; private set; }
        public XYZ YDirection { get; private set; }
        public XYZ Normal => XDirection.CrossProduct(YDirection);
        double a0, a1;
        public static Arc Create(XYZ center, double radius, double startAngle, double endAngle, XYZ xAxis, XYZ yAxis) =>
            new Arc { Center = center, Radius = radius, a0 = startAngle, a1 = endAngle, XDirection = xAxis.Normalize(), YDirection = yAxis.Normalize() };
        public static Arc Create(XYZ end0, XYZ end1, XYZ pointOnArc)
        {
            // circle through three points
            XYZ a = end0 - pointOnArc, b = end1 - pointOnArc, n = a.CrossProduct(b);
            // Collinear or coincident points give a zero n here, so the center comes out as NaN.
            // Revit throws for such points instead.
            XYZ c = pointOnArc + (b * a.DotProduct(a) - a * b.DotProduct(b)).CrossProduct(n) / (2 * n.DotProduct(n));
            double r = c.DistanceTo(end0);
            XYZ x = (end0 - c).Normalize(), nn = n.Normalize(), y = nn.CrossProduct(x);
            double Ang(XYZ p) { var d = p - c; var t = Math.Atan2(d.DotProduct(y), d.DotProduct(x)); return t < 0 ? t + 2 * Math.PI : t; }
            double e = Ang(end1), m = Ang(pointOnArc);
            if (m > e) { y = -y; e = 2 * Math.PI - e; }
            return Create(c, r, 0, e, x, y);
        }
        public override double Length => Radius * Math.Abs(a1 - a0);
        double Angle(double p, bool normalized) => normalized ? a0 + (a1 - a0) * p : a0 + p / Radius;
        public override XYZ Evaluate(double parameter, bool normalized)
        {
            var t = Angle(parameter, normalized);
            return Center + XDirection * (Radius * Math.Cos(t)) + YDirection * (Radius * Math.Sin(t));
        }
        public override Transform ComputeDerivatives(double parameter, bool normalized)
        {
            var t = Angle(parameter, normalized);
            var r = Transform.CreateTranslation(Evaluate(parameter, normalized));
            r.BasisX = (XDirection * -Math.Sin(t) + YDirection * Math.Cos(t)) * (normalized ? Radius * (a1 - a0) : 1);
            r.BasisY = (XDirection * -Math.Cos(t) - YDirection * Math.Sin(t)) * (normalized ? Radius * (a1 - a0) * (a1 - a0) : 1 / Radius);
            r.BasisZ = XYZ.Zero;
            return r;
        }
        public override IList<XYZ> Tessellate()
        {
            int n = Math.Max(2, (int)Math.Ceiling(Math.Abs(a1 - a0) / (Math.PI / 24)));
            return Enumerable.Range(0, n + 1).Select(i => Evaluate((double)i / n, true)).ToList();
        }
        public override Curve CreateReversed() => Create(Center, Radius, -a1, -a0, XDirection, -YDirection);
        /// <summary>
        /// Radius is copied unchanged, so a scaling transform changes the arc's center and axes but
        /// not its size. Revit's CreateTransformed scales the radius along with the rest.
        /// </summary>
        internal override GeometryObject Transformed(Transform t) => Create(t.OfPoint(Center), Radius, a0, a1, t.OfVector(XDirection), t.OfVector(YDirection));
    }

    public class CurveLoop : IEnumerable<Curve>
    {
        readonly List<Curve> curves = new List<Curve>();
        public static CurveLoop Create(IList<Curve> curves) { var l = new CurveLoop(); l.curves.AddRange(curves); return l; }
        public void Append(Curve curve) => curves.Add(curve);
        public static CurveLoop CreateViaTransform(CurveLoop loop, Transform t) => Create(loop.Select(c => c.CreateTransformed(t)).ToList());
        internal List<XYZ> Points() => curves.SelectMany(c => c.Tessellate().Take(c.Tessellate().Count - 1)).ToList();
        public Plane GetPlane() { var p = Points(); return Plane.CreateByNormalAndOrigin(Geom.Normal(p), p[0]); }
        public IEnumerator<Curve> GetEnumerator() => curves.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class IntersectionResult
    {
        public XYZ XYZPoint { get; internal set; }
        public UV UVPoint { get; internal set; }
        public double Distance { get; internal set; }
        public double Parameter { get; internal set; }
    }

    public class Edge : GeometryObject
    {
        readonly Curve curve;
        internal Edge(Curve c) { curve = c; }
        public Reference Reference { get; internal set; }
        public double ApproximateLength => curve.Length;
        public Curve AsCurve() => curve;
        /// <summary>
        /// The face argument is ignored and the edge's own curve is returned as it is. Revit
        /// orients the returned curve to match the given face's edge loop.
        /// </summary>
        public Curve AsCurveFollowingFace(Face face) => curve;
        public XYZ Evaluate(double param) => curve.Evaluate(param, true);
        public IList<XYZ> Tessellate() => curve.Tessellate();
        internal override GeometryObject Transformed(Transform t) => new Edge(curve.CreateTransformed(t));
    }

    public class EdgeArray : IEnumerable<Edge>
    {
        internal readonly List<Edge> Items = new List<Edge>();
        public int Size => Items.Count;
        public bool IsEmpty => Items.Count == 0;
        public Edge get_Item(int index) => Items[index];
        public IEnumerator<Edge> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class EdgeArrayArray : IEnumerable<EdgeArray>
    {
        internal readonly List<EdgeArray> Items = new List<EdgeArray>();
        public int Size => Items.Count;
        public bool IsEmpty => Items.Count == 0;
        public EdgeArray get_Item(int index) => Items[index];
        public IEnumerator<EdgeArray> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class FaceArray : IEnumerable<Face>
    {
        internal readonly List<Face> Items = new List<Face>();
        public int Size => Items.Count;
        public bool IsEmpty => Items.Count == 0;
        public Face get_Item(int index) => Items[index];
        public IEnumerator<Face> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    // Faces here are planar polygons (outer loop first, then holes), or cylinders tessellated into facets.
    public abstract class Face : GeometryObject
    {
        internal List<List<XYZ>> Loops = new List<List<XYZ>>();
        public ElementId MaterialElementId { get; internal set; } = ElementId.InvalidElementId;
        public Reference Reference { get; internal set; }
        public bool IsTwoSided { get; internal set; }
        public bool HasRegions => false;
        public virtual double Area => Triangulate().Area;
        public EdgeArrayArray EdgeLoops
        {
            get
            {
                var r = new EdgeArrayArray();
                foreach (var loop in Loops)
                {
                    var a = new EdgeArray();
                    for (int i = 0; i < loop.Count; i++)
                        a.Items.Add(new Edge(Line.CreateBound(loop[i], loop[(i + 1) % loop.Count])) { Reference = Reference });
                    r.Items.Add(a);
                }
                return r;
            }
        }
        public IList<CurveLoop> GetEdgesAsCurveLoops() => EdgeLoops.Select(a => CurveLoop.Create(a.Select(e => e.AsCurve()).ToList())).ToList();
        /// <summary>
        /// Every face answers not cyclic with period 0, cylinders included. Revit reports a
        /// cylindrical face as cyclic in U with a period of two pi.
        /// </summary>
        public bool get_IsCyclic(int direction) => false;
        public double get_Period(int direction) => 0;
        public abstract XYZ Evaluate(UV params_);
        public abstract XYZ ComputeNormal(UV point);
        public abstract UV ProjectToUV(XYZ point);
        public BoundingBoxUV GetBoundingBox()
        {
            var uv = Loops.SelectMany(l => l).Select(ProjectToUV).ToList();
            return new BoundingBoxUV(uv.Min(p => p.U), uv.Min(p => p.V), uv.Max(p => p.U), uv.Max(p => p.V));
        }
        public Mesh Triangulate() => Triangulate(0.5);
        /// <summary>
        /// The level of detail is ignored, so the mesh is the same for any value. Revit uses it to
        /// refine the triangulation of curved faces.
        /// </summary>
        public virtual Mesh Triangulate(double levelOfDetail) => Geom.TriangulatePolygon(Loops, ComputeNormal(UV.Zero), MaterialElementId);
        public bool IsInside(UV point) => Triangulate().Contains(Evaluate(point));
        public IntersectionResult Project(XYZ point)
        {
            var uv = ProjectToUV(point); var q = Evaluate(uv);
            return IsInside(uv) ? new IntersectionResult { XYZPoint = q, UVPoint = uv, Distance = q.DistanceTo(point) } : null;
        }
        internal T CopyTo<T>(T f, Transform t) where T : Face
        {
            f.Loops = Loops.Select(l => l.Select(t.OfPoint).ToList()).ToList();
            f.MaterialElementId = MaterialElementId; f.Reference = Reference; f.IsTwoSided = IsTwoSided;
            return f;
        }
    }

    public class PlanarFace : Face
    {
        public XYZ FaceNormal { get; internal set; }
        public XYZ Origin { get; internal set; }
        public XYZ XVector { get; internal set; }
        public XYZ YVector { get; internal set; }
        internal static PlanarFace Create(List<List<XYZ>> loops, ElementId material)
        {
            var n = Geom.Normal(loops[0]);
            var x = (loops[0][1] - loops[0][0]).Normalize();
            return new PlanarFace { Loops = loops, MaterialElementId = material, FaceNormal = n, Origin = loops[0][0], XVector = x, YVector = n.CrossProduct(x) };
        }
        public override XYZ Evaluate(UV p) => Origin + XVector * p.U + YVector * p.V;
        public override XYZ ComputeNormal(UV point) => FaceNormal;
        public override UV ProjectToUV(XYZ point) { var d = point - Origin; return new UV(d.DotProduct(XVector), d.DotProduct(YVector)); }
        internal override GeometryObject Transformed(Transform t)
        {
            var f = CopyTo(new PlanarFace(), t);
            f.FaceNormal = t.OfVector(FaceNormal).Normalize(); f.Origin = t.OfPoint(Origin); f.XVector = t.OfVector(XVector); f.YVector = t.OfVector(YVector);
            return f;
        }
    }

    // A cylinder patch: U is the angle around Axis from XDir, V the height along Axis.
    public class CylindricalFace : Face
    {
        public XYZ Axis { get; internal set; }
        public XYZ Origin { get; internal set; }
        internal XYZ XDir; internal double R;
        public XYZ get_Radius(int index) => index == 0 ? XDir * R : Axis.CrossProduct(XDir) * R;
        public override XYZ Evaluate(UV p) => Origin + XDir * (R * Math.Cos(p.U)) + Axis.CrossProduct(XDir) * (R * Math.Sin(p.U)) + Axis * p.V;
        public override XYZ ComputeNormal(UV p) => XDir * Math.Cos(p.U) + Axis.CrossProduct(XDir) * Math.Sin(p.U);
        public override UV ProjectToUV(XYZ point)
        {
            var d = point - Origin;
            return new UV(Math.Atan2(d.DotProduct(Axis.CrossProduct(XDir)), d.DotProduct(XDir)), d.DotProduct(Axis));
        }
        public override Mesh Triangulate(double levelOfDetail)
        {
            var m = new Mesh { MaterialElementId = MaterialElementId };
            foreach (var loop in Loops) m.Add(Geom.TriangulatePolygon(new List<List<XYZ>> { loop }, ComputeNormal(ProjectToUV(Geom.Centroid(loop))), MaterialElementId));
            return m;
        }
        internal override GeometryObject Transformed(Transform t)
        {
            var f = CopyTo(new CylindricalFace(), t);
            f.Axis = t.OfVector(Axis).Normalize(); f.Origin = t.OfPoint(Origin); f.XDir = t.OfVector(XDir).Normalize(); f.R = R;
            return f;
        }
    }

    /// <summary>
    /// These face kinds are plain planar polygons here and so also test as PlanarFace. In Revit
    /// each derives from Face and not from PlanarFace.
    /// </summary>
    public class ConicalFace : PlanarFace { }
    public class RevolvedFace : PlanarFace { }
    public class RuledFace : PlanarFace { }
    public class HermiteFace : PlanarFace { }

    public class MeshTriangle
    {
        internal Mesh Owner; internal int A, B, C;
        public int get_Index(int i) => i == 0 ? A : i == 1 ? B : C;
        public XYZ get_Vertex(int i) => Owner.Vertices[get_Index(i)];
    }

    public class Mesh : GeometryObject
    {
        internal List<XYZ> Points = new List<XYZ>();
        internal List<int[]> Tris = new List<int[]>();
        public IList<XYZ> Vertices => Points;
        public int NumTriangles => Tris.Count;
        public ElementId MaterialElementId { get; internal set; } = ElementId.InvalidElementId;
        public MeshTriangle get_Triangle(int index) => new MeshTriangle { Owner = this, A = Tris[index][0], B = Tris[index][1], C = Tris[index][2] };
        internal double Area => Tris.Sum(t => (Points[t[1]] - Points[t[0]]).CrossProduct(Points[t[2]] - Points[t[0]]).GetLength() / 2);
        internal void Add(Mesh m) { int o = Points.Count; Points.AddRange(m.Points); Tris.AddRange(m.Tris.Select(t => new[] { t[0] + o, t[1] + o, t[2] + o })); }
        internal bool Contains(XYZ p) => Tris.Any(t => Geom.InTriangle(p, Points[t[0]], Points[t[1]], Points[t[2]]));
        internal override GeometryObject Transformed(Transform t) => new Mesh { Points = Points.Select(t.OfPoint).ToList(), Tris = Tris, MaterialElementId = MaterialElementId };
    }

    public class Solid : GeometryObject
    {
        internal readonly FaceArray FaceList = new FaceArray();
        public FaceArray Faces => FaceList;
        /// <summary>
        /// Each face adds its own loop edges, so an edge shared by two faces appears once for each
        /// of them. Revit's Solid.Edges lists each edge of the solid once.
        /// </summary>
        public EdgeArray Edges { get { var a = new EdgeArray(); foreach (var f in FaceList) foreach (var l in f.EdgeLoops) a.Items.AddRange(l); return a; } }
        public double Volume
        {
            get
            {
                double v = 0;
                foreach (var f in FaceList) { var m = f.Triangulate(); foreach (var t in m.Tris) v += m.Points[t[0]].DotProduct(m.Points[t[1]].CrossProduct(m.Points[t[2]])) / 6; }
                return Math.Abs(v);
            }
        }
        public BoundingBoxXYZ GetBoundingBox() => BoundingBoxXYZ.Of(FaceList.SelectMany(f => f.Loops.SelectMany(l => l)));
        public SolidCurveIntersection IntersectWithCurve(Curve curve, SolidCurveIntersectionOptions options)
        {
            var pts = curve.Tessellate(); var result = new SolidCurveIntersection();
            for (int i = 0; i + 1 < pts.Count; i++)
            {
                XYZ a = pts[i], b = pts[i + 1], d = b - a; double len = d.GetLength();
                var ts = new List<double> { 0, 1 };
                foreach (var f in FaceList) { var m = f.Triangulate(); foreach (var t in m.Tris) { var h = Geom.RayTriangle(a, d, m.Points[t[0]], m.Points[t[1]], m.Points[t[2]]); if (h > 0 && h < 1) ts.Add(h); } }
                ts.Sort();
                for (int k = 0; k + 1 < ts.Count; k++)
                {
                    if ((ts[k + 1] - ts[k]) * len < 1e-9) continue;
                    bool inside = Contains(a + d * ((ts[k] + ts[k + 1]) / 2));
                    if (inside == (options.ResultType == SolidCurveIntersectionMode.CurveSegmentsInside)) result.Segments.Add(Line.CreateBound(a + d * ts[k], a + d * ts[k + 1]));
                }
            }
            return result;
        }
        internal bool Contains(XYZ p)
        {
            var dir = new XYZ(0.5773, 0.5774, 0.5775); int hits = 0;
            foreach (var f in FaceList) { var m = f.Triangulate(); foreach (var t in m.Tris) if (Geom.RayTriangle(p, dir, m.Points[t[0]], m.Points[t[1]], m.Points[t[2]]) > 0) hits++; }
            return hits % 2 == 1;
        }
        internal override GeometryObject Transformed(Transform t)
        {
            var s = new Solid();
            foreach (var f in FaceList) s.FaceList.Items.Add((Face)f.Transformed(t));
            return s;
        }
    }

    public class SolidCurveIntersection : IEnumerable<Curve>
    {
        internal readonly List<Curve> Segments = new List<Curve>();
        public int SegmentCount => Segments.Count;
        public IEnumerator<Curve> GetEnumerator() => Segments.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public enum SolidCurveIntersectionMode { CurveSegmentsInside, CurveSegmentsOutside }
    public class SolidCurveIntersectionOptions { public SolidCurveIntersectionMode ResultType { get; set; } }

    public class GeometryElement : GeometryObject, IEnumerable<GeometryObject>
    {
        internal readonly List<GeometryObject> Objects = new List<GeometryObject>();
        internal GeometryElement(IEnumerable<GeometryObject> objects) { Objects.AddRange(objects); }
        public GeometryElement GetTransformed(Transform t) => new GeometryElement(Objects.Select(o => o.Transformed(t)));
        public IEnumerator<GeometryObject> GetEnumerator() => Objects.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override GeometryObject Transformed(Transform t) => GetTransformed(t);
    }

    public class GeometryInstance : GeometryObject
    {
        internal GeometryElement SymbolGeometry;
        public Transform Transform { get; internal set; } = Transform.Identity;
        public ElementId SymbolId { get; internal set; }
        public GeometryElement GetSymbolGeometry() => SymbolGeometry;
        public GeometryElement GetInstanceGeometry() => SymbolGeometry.GetTransformed(Transform);
        public GeometryElement GetInstanceGeometry(Transform t) => SymbolGeometry.GetTransformed(t.Multiply(Transform));
        internal override GeometryObject Transformed(Transform t) => new GeometryInstance { SymbolGeometry = SymbolGeometry, Transform = t.Multiply(Transform), SymbolId = SymbolId };
    }

    public enum ViewDetailLevel { Undefined, Coarse, Medium, Fine }

    public class Options
    {
        public bool ComputeReferences { get; set; }
        public ViewDetailLevel DetailLevel { get; set; } = ViewDetailLevel.Medium;
        public View View { get; set; }
    }

    public class SolidOptions
    {
        public SolidOptions(ElementId materialId, ElementId graphicsStyleId) { MaterialId = materialId; GraphicsStyleId = graphicsStyleId; }
        public ElementId MaterialId { get; set; }
        public ElementId GraphicsStyleId { get; set; }
    }

    public class Frame
    {
        public Frame(XYZ origin, XYZ basisX, XYZ basisY, XYZ basisZ) { Origin = origin; BasisX = basisX; BasisY = basisY; BasisZ = basisZ; }
        public XYZ Origin { get; }
        public XYZ BasisX { get; }
        public XYZ BasisY { get; }
        public XYZ BasisZ { get; }
    }

    public static class GeometryCreationUtilities
    {
        // The profile turned about the frame's Z axis from startAngle to endAngle, in steps of at most 15 degrees,
        // closed by the profile at both ends unless it turns a whole circle.
        public static Solid CreateRevolvedGeometry(Frame coordinateFrame, IList<CurveLoop> profileLoops, double startAngle, double endAngle)
        {
            // The result is built only from flat quad facets and flat caps. Revit gives a revolved
            // solid smooth curved faces instead of facets.
            var s = new Solid();
            int steps = Math.Max(1, (int)Math.Ceiling(Math.Abs(endAngle - startAngle) / (Math.PI / 12)));
            var loops = profileLoops.Select(l => l.Points()).ToList();
            List<XYZ> At(List<XYZ> loop, int k) => loop.Select(Transform.CreateRotationAtPoint(coordinateFrame.BasisZ, startAngle + (endAngle - startAngle) * k / steps, coordinateFrame.Origin).OfPoint).ToList();
            foreach (var loop in loops)
                for (int k = 0; k < steps; k++)
                {
                    List<XYZ> a = At(loop, k), b = At(loop, k + 1);
                    for (int i = 0; i < loop.Count; i++)
                    {
                        int j = (i + 1) % loop.Count;
                        var quad = new List<XYZ> { a[i], a[j], b[j], b[i] };
                        if (quad[0].DistanceTo(quad[3]) < 1e-9 && quad[1].DistanceTo(quad[2]) < 1e-9) continue;
                        s.FaceList.Items.Add(PlanarFace.Create(new List<List<XYZ>> { quad }, ElementId.InvalidElementId));
                    }
                }
            if (Math.Abs(Math.Abs(endAngle - startAngle) - 2 * Math.PI) > 1e-9)
            {
                s.FaceList.Items.Add(PlanarFace.Create(loops.Select(l => At(l, 0)).ToList(), ElementId.InvalidElementId));
                s.FaceList.Items.Add(PlanarFace.Create(loops.Select(l => At(l, steps)).ToList(), ElementId.InvalidElementId));
            }
            return s;
        }

        public static Solid CreateExtrusionGeometry(IList<CurveLoop> profileLoops, XYZ extrusionDir, double extrusionDist) =>
            CreateExtrusionGeometry(profileLoops, extrusionDir, extrusionDist, new SolidOptions(ElementId.InvalidElementId, ElementId.InvalidElementId));
        public static Solid CreateExtrusionGeometry(IList<CurveLoop> profileLoops, XYZ extrusionDir, double extrusionDist, SolidOptions options)
        {
            var s = Geom.Extrude(profileLoops.Select(l => l.Points()).ToList(), extrusionDir.Normalize() * extrusionDist, options.MaterialId);
            if (options.GraphicsStyleId != null) s.GraphicsStyleId = options.GraphicsStyleId;
            return s;
        }
    }

    public enum BooleanOperationsType { Union, Difference, Intersect }

    public static class BooleanOperationsUtils
    {
        // Intersect clips each solid's faces by the other's face planes (exact for convex solids); Union keeps the faces of both.
        public static Solid ExecuteBooleanOperation(Solid solid0, Solid solid1, BooleanOperationsType booleanType)
        {
            var r = new Solid();
            var b0 = solid0.GetBoundingBox(); var b1 = solid1.GetBoundingBox();
            bool overlap = b0 != null && b1 != null && b0.Min.X <= b1.Max.X && b1.Min.X <= b0.Max.X && b0.Min.Y <= b1.Max.Y && b1.Min.Y <= b0.Max.Y && b0.Min.Z <= b1.Max.Z && b1.Min.Z <= b0.Max.Z;
            switch (booleanType)
            {
                // Union only gathers both solids' faces, so overlapping parts keep their inner
                // faces and count twice in Volume. Revit merges the two into one solid.
                case BooleanOperationsType.Union: r.FaceList.Items.AddRange(solid0.FaceList); r.FaceList.Items.AddRange(solid1.FaceList); break;
                case BooleanOperationsType.Intersect: if (overlap) { r = Geom.Clip(solid0, solid1); r.FaceList.Items.AddRange(Geom.Clip(solid1, solid0).FaceList); } break;
                // Revit also performs Difference. The stub throws for it instead.
                default: throw new Exceptions.InvalidOperationException("Only Union and Intersect are supported by the stand-in.");
            }
            return r;
        }
    }

    internal static class Fluent
    {
        internal static T With<T>(this T value, Action<T> action) { action(value); return value; }
    }

    // Polygon helpers of the stand-in.
    internal static class Geom
    {
        internal static XYZ Normal(IList<XYZ> poly)
        {
            double x = 0, y = 0, z = 0;
            for (int i = 0; i < poly.Count; i++)
            {
                XYZ a = poly[i], b = poly[(i + 1) % poly.Count];
                x += (a.Y - b.Y) * (a.Z + b.Z); y += (a.Z - b.Z) * (a.X + b.X); z += (a.X - b.X) * (a.Y + b.Y);
            }
            return new XYZ(x, y, z).Normalize();
        }

        internal static IEnumerable<Solid> Solids(GeometryElement g)
        {
            if (g == null) yield break;
            foreach (var o in g)
                if (o is Solid s) yield return s;
                else if (o is GeometryInstance i) foreach (var x in Solids(i.GetInstanceGeometry())) yield return x;
        }

        internal static IEnumerable<XYZ> Points(GeometryElement g)
        {
            if (g == null) yield break;
            foreach (var o in g)
            {
                var pts = o switch
                {
                    Solid s => s.FaceList.SelectMany(f => f.Loops.SelectMany(l => l)),
                    Mesh m => m.Points,
                    Curve c => c.Tessellate(),
                    GeometryInstance i => Points(i.GetInstanceGeometry()),
                    _ => Enumerable.Empty<XYZ>()
                };
                foreach (var p in pts) yield return p;
            }
        }

        internal static XYZ Centroid(IList<XYZ> p) => new XYZ(p.Average(q => q.X), p.Average(q => q.Y), p.Average(q => q.Z));

        internal static bool InTriangle(XYZ p, XYZ a, XYZ b, XYZ c)
        {
            var n = (b - a).CrossProduct(c - a); if (n.IsZeroLength()) return false;
            if (Math.Abs((p - a).DotProduct(n.Normalize())) > 1e-6) return false;
            return (b - a).CrossProduct(p - a).DotProduct(n) >= -1e-12 && (c - b).CrossProduct(p - b).DotProduct(n) >= -1e-12 && (a - c).CrossProduct(p - c).DotProduct(n) >= -1e-12;
        }

        // Ray/triangle (Moller-Trumbore): the ray parameter t of the hit (origin + t*dir), or -1.
        internal static double RayTriangle(XYZ o, XYZ d, XYZ a, XYZ b, XYZ c)
        {
            XYZ e1 = b - a, e2 = c - a, p = d.CrossProduct(e2);
            double det = e1.DotProduct(p); if (Math.Abs(det) < 1e-14) return -1;
            XYZ s = o - a; double u = s.DotProduct(p) / det; if (u < -1e-9 || u > 1 + 1e-9) return -1;
            XYZ q = s.CrossProduct(e1); double v = d.DotProduct(q) / det; if (v < -1e-9 || u + v > 1 + 1e-9) return -1;
            double t = e2.DotProduct(q) / det;
            return t > 1e-9 ? t : -1;
        }

        // Ear clipping of a planar polygon; holes are joined to the outer loop by bridges.
        internal static Mesh TriangulatePolygon(List<List<XYZ>> loops, XYZ normal, ElementId material)
        {
            var mesh = new Mesh { MaterialElementId = material };
            if (loops.Count == 0 || loops[0].Count < 3) return mesh;
            XYZ x = (Math.Abs(normal.Z) < 0.9 ? XYZ.BasisZ : XYZ.BasisX).CrossProduct(normal).Normalize(), y = normal.CrossProduct(x);
            var outer = Oriented(loops[0], normal, true);
            foreach (var hole in loops.Skip(1).Select(h => Oriented(h, normal, false)))
            {
                int hi = 0; for (int i = 1; i < hole.Count; i++) if (hole[i].DotProduct(x) > hole[hi].DotProduct(x)) hi = i;
                int oi = 0; double best = double.MaxValue;
                for (int i = 0; i < outer.Count; i++) { var d = outer[i].DistanceTo(hole[hi]); if (d < best) { best = d; oi = i; } }
                var bridged = outer.Take(oi + 1).ToList();
                bridged.AddRange(hole.Skip(hi).Concat(hole.Take(hi + 1)));
                bridged.AddRange(outer.Skip(oi));
                outer = bridged;
            }
            mesh.Points.AddRange(outer);
            var idx = Enumerable.Range(0, outer.Count).ToList();
            double Cross(int a, int b, int c) => (outer[b] - outer[a]).CrossProduct(outer[c] - outer[b]).DotProduct(normal);
            int guard = 0;
            while (idx.Count > 3 && guard++ < 10000)
            {
                bool clipped = false;
                for (int i = 0; i < idx.Count; i++)
                {
                    int a = idx[(i + idx.Count - 1) % idx.Count], b = idx[i], c = idx[(i + 1) % idx.Count];
                    if (Cross(a, b, c) <= 1e-12) continue;
                    bool ear = true;
                    foreach (var k in idx)
                        if (k != a && k != b && k != c && !outer[k].IsAlmostEqualTo(outer[a]) && !outer[k].IsAlmostEqualTo(outer[b]) && !outer[k].IsAlmostEqualTo(outer[c])
                            && InTriangle(outer[k], outer[a], outer[b], outer[c])) { ear = false; break; }
                    if (!ear) continue;
                    mesh.Tris.Add(new[] { a, b, c }); idx.RemoveAt(i); clipped = true; break;
                }
                if (!clipped) { for (int i = 1; i + 1 < idx.Count; i++) mesh.Tris.Add(new[] { idx[0], idx[i], idx[i + 1] }); idx.Clear(); }
            }
            if (idx.Count == 3) mesh.Tris.Add(new[] { idx[0], idx[1], idx[2] });
            return mesh;
        }

        static List<XYZ> Oriented(List<XYZ> loop, XYZ normal, bool ccw)
        {
            var l = loop.ToList();
            if ((Normal(l).DotProduct(normal) > 0) != ccw) l.Reverse();
            return l;
        }

        // A prism: bottom (profile), top (profile + offset) and one side face per profile edge, normals outward.
        internal static Solid Extrude(List<List<XYZ>> profile, XYZ offset, ElementId material)
        {
            var s = new Solid();
            var n = Normal(profile[0]);
            bool up = n.DotProduct(offset) > 0;
            var loops = profile.Select((l, i) => Oriented(l, up ? n : -n, i == 0)).ToList();
            var bottom = loops.Select(l => l.AsEnumerable().Reverse().ToList()).ToList();
            s.FaceList.Items.Add(PlanarFace.Create(bottom, material));
            s.FaceList.Items.Add(PlanarFace.Create(loops.Select(l => l.Select(p => p + offset).ToList()).ToList(), material));
            foreach (var l in loops)
                for (int i = 0; i < l.Count; i++)
                {
                    XYZ a = l[i], b = l[(i + 1) % l.Count];
                    s.FaceList.Items.Add(PlanarFace.Create(new List<List<XYZ>> { new List<XYZ> { a, b, b + offset, a + offset } }, material));
                }
            return s;
        }

        // Clips every face of a by the planes of b's planar faces, keeping what lies inside b.
        internal static Solid Clip(Solid a, Solid b)
        {
            var r = new Solid();
            foreach (var f in a.FaceList)
            {
                var poly = f.Loops[0];
                foreach (var pf in b.FaceList.OfType<PlanarFace>())
                {
                    var n = pf.FaceNormal;
                    var res = new List<XYZ>();
                    for (int i = 0; i < poly.Count && poly.Count > 0; i++)
                    {
                        XYZ p = poly[i], q = poly[(i + 1) % poly.Count];
                        double dp = (p - pf.Origin).DotProduct(n), dq = (q - pf.Origin).DotProduct(n);
                        if (dp <= 0) res.Add(p);
                        if (dp * dq < 0) res.Add(p + (q - p) * (dp / (dp - dq)));
                    }
                    poly = res;
                }
                if (poly.Count >= 3) { var nf = PlanarFace.Create(new List<List<XYZ>> { poly }, f.MaterialElementId); nf.Reference = f.Reference; r.FaceList.Items.Add(nf); }
            }
            return r;
        }
    }
}
