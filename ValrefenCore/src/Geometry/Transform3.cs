using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// An immutable 4x4 matrix that maps a point as M times the column vector (x, y, z, 1), so the
    /// translation sits in column 3. Every fluent step (Translate, Rotate, Scale, RotateAlign,
    /// PreMultiply) builds its own matrix and premultiplies it, so it acts after everything already
    /// in M; PostMultiply acts before. The matrix is kept row-major in 16 values.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class Transform3 : IEquatable<Transform3>
    {
        public enum RotationAxis
        {
            X,
            Y,
            Z
        }

        public static Transform3 Identity { get; } = new Transform3();

        [DataMember(Name = "Matrix")]
        private double[] _M;

        private Transform3 _Inverse;
        private int? _hashCodeCache;

        [Newtonsoft.Json.JsonConstructor]
        private Transform3()
            : this(new double[] { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1 })
        {
        }

        /// <summary>
        /// Takes the 16 values row by row; the array is copied.
        /// </summary>
        public Transform3(double[] rowMajorMatrix)
        {
            if (rowMajorMatrix.Length != 16)
                throw new ArgumentException("A 4x4 matrix needs 16 values.", nameof(rowMajorMatrix));
            _M = (double[])rowMajorMatrix.Clone();
        }

        private double this[int row, int column] => _M[(row * 4) + column];

        public Vector3 Translation => new Vector3(this[0, 3], this[1, 3], this[2, 3]);

        public bool IsIdentity => Equals(Identity);

        /// <summary>
        /// Row 1 of the matrix (rows counted from 0), which gives the Y of a transformed point.
        /// </summary>
        public Vector4 Row1 => new Vector4(this[1, 0], this[1, 1], this[1, 2], this[1, 3]);

        /// <summary>
        /// Whether the 3x3 block turns Y and Z into each other, as a rotation about X does.
        /// </summary>
        public bool HasXRotation => !this[1, 2].AlmostEquals(0) || !this[2, 1].AlmostEquals(0);

        public bool HasYRotation => !this[0, 2].AlmostEquals(0) || !this[2, 0].AlmostEquals(0);

        public bool HasZRotation => !this[0, 1].AlmostEquals(0) || !this[1, 0].AlmostEquals(0);

        /// <summary>
        /// The inverse by cofactors; a singular matrix gives infinite or NaN entries.
        /// </summary>
        public Transform3 Inverse => _Inverse ??= CalculateInverse();

        public double[] ToColumnMajorArray4X4()
        {
            var result = new double[16];
            for (int row = 0; row < 4; row++)
                for (int column = 0; column < 4; column++)
                    result[(column * 4) + row] = this[row, column];
            return result;
        }

        #region Application

        public Vector3 Transform(Vector3 v) => Transform(v, true, true);

        /// <summary>
        /// Row 3 is not used and there is no perspective divide. Without translations a direction
        /// is transformed rather than a point; without scalings the 3x3 block (rotation and
        /// scaling) is skipped.
        /// </summary>
        public Vector3 Transform(Vector3 v, bool applyScalings, bool applyTranslations)
        {
            double x = v.X, y = v.Y, z = v.Z;
            if (applyScalings)
            {
                x = (v.X * this[0, 0]) + (v.Y * this[0, 1]) + (v.Z * this[0, 2]);
                y = (v.X * this[1, 0]) + (v.Y * this[1, 1]) + (v.Z * this[1, 2]);
                z = (v.X * this[2, 0]) + (v.Y * this[2, 1]) + (v.Z * this[2, 2]);
            }
            if (applyTranslations)
            {
                x += this[0, 3];
                y += this[1, 3];
                z += this[2, 3];
            }
            return new Vector3(x, y, z);
        }

        /// <summary>
        /// Transforms a surface normal with the inverse transpose, so it stays perpendicular to
        /// transformed surfaces. A singular matrix gives infinite or NaN components, or the origin
        /// when fallBackToOrigin is set.
        /// </summary>
        internal Vector3 TransformNormal(Vector3 n, bool fallBackToOrigin)
        {
            Transform3 inverse = Inverse;
            var result = new Vector3(
                (n.X * inverse[0, 0]) + (n.Y * inverse[1, 0]) + (n.Z * inverse[2, 0]),
                (n.X * inverse[0, 1]) + (n.Y * inverse[1, 1]) + (n.Z * inverse[2, 1]),
                (n.X * inverse[0, 2]) + (n.Y * inverse[1, 2]) + (n.Z * inverse[2, 2]));
            return fallBackToOrigin && !result.Values().All(NumericExtensions.IsFiniteNumber) ? Vector3.Origin : result;
        }

        public Vector4 Transform(Vector4 v) => new Vector4(
            (v.X * this[0, 0]) + (v.Y * this[0, 1]) + (v.Z * this[0, 2]) + (v.W * this[0, 3]),
            (v.X * this[1, 0]) + (v.Y * this[1, 1]) + (v.Z * this[1, 2]) + (v.W * this[1, 3]),
            (v.X * this[2, 0]) + (v.Y * this[2, 1]) + (v.Z * this[2, 2]) + (v.W * this[2, 3]),
            (v.X * this[3, 0]) + (v.Y * this[3, 1]) + (v.Z * this[3, 2]) + (v.W * this[3, 3]));

        #endregion

        #region Fluent steps

        public Transform3 PreMultiply(Transform3 t) => new Transform3(Multiply(t._M, _M));

        public Transform3 PostMultiply(Transform3 t) => new Transform3(Multiply(_M, t._M));

        public Transform3 Translate(Vector3 translation) => PreMultiply(CreateTranslation(translation));

        /// <summary>
        /// Moves by toPoint - fromPoint, so fromPoint lands on toPoint.
        /// </summary>
        public Transform3 Translate(Vector3 fromPoint, Vector3 toPoint) => Translate(toPoint - fromPoint);

        public Transform3 TranslateToOrigin(Vector3 position) => Translate(-position);

        public Transform3 Scale(double scaling) => PreMultiply(CreateScaling(scaling));

        public Transform3 Rotate(RotationAxis axis, double radianAngle) => PreMultiply(CreateRotation(axis, radianAngle));

        /// <summary>
        /// Rotates by z radians about the axis through point, which stays fixed; the axis plays the
        /// part of a local Z axis.
        /// </summary>
        public Transform3 Rotate(Vector3 point, Vector3 axis, double z) => PreMultiply(CreateRotation(point, axis, z));

        /// <summary>
        /// Orient, tilt, roll and spin in radians; see CreateRotation.
        /// </summary>
        public Transform3 Rotate(double orient, double tilt, double roll, double spin = 0) => PreMultiply(CreateRotation(orient, tilt, roll, spin));

        public Transform3 RotateToXYPlane(Vector3 normal, Vector3 origin) => PreMultiply(CreateRotationToXYPlane(normal, origin));

        public Transform3 RotateAlign(Vector3 vectorToAlign, Vector3 vectorToAlignWith) => PreMultiply(CreateRotation(vectorToAlign, vectorToAlignWith));

        #endregion

        #region Factories

        public static Transform3 CreateTranslation(Vector3 translation) =>
            new Transform3(new double[] { 1, 0, 0, translation.X, 0, 1, 0, translation.Y, 0, 0, 1, translation.Z, 0, 0, 0, 1 });

        public static Transform3 CreateScaling(double scaling) => CreateScaling(new Vector3(scaling, scaling, scaling));

        public static Transform3 CreateScaling(Vector3 scaling) =>
            new Transform3(new double[] { scaling.X, 0, 0, 0, 0, scaling.Y, 0, 0, 0, 0, scaling.Z, 0, 0, 0, 0, 1 });

        public static Transform3 CreateScalingTranslation(Vector3 scaling, Vector3 translation) => CreateScaling(scaling).Translate(translation);

        public static Transform3 CreateRotation(RotationAxis axis, double radianAngle) => axis switch
        {
            RotationAxis.X => CreateRotation(Vector3.Origin, Vector3.UnitX, radianAngle),
            RotationAxis.Y => CreateRotation(Vector3.Origin, Vector3.UnitY, radianAngle),
            _ => CreateRotation(Vector3.Origin, Vector3.UnitZ, radianAngle)
        };

        /// <summary>
        /// Rotation by the right-hand rule about the axis through point, which stays fixed.
        /// </summary>
        public static Transform3 CreateRotation(Vector3 point, Vector3 axis, double radianAngle)
        {
            Vector3 unit = axis.Unit();
            double u = unit.X, v = unit.Y, w = unit.Z;
            double px = point.X, py = point.Y, pz = point.Z;
            double cos = Math.Cos(radianAngle), sin = Math.Sin(radianAngle), oneMinusCos = 1 - cos;
            double uu = u * u, vv = v * v, ww = w * w, uv = u * v, uw = u * w, vw = v * w;

            return new Transform3(new double[]
            {
                uu + ((vv + ww) * cos), (uv * oneMinusCos) - (w * sin), (uw * oneMinusCos) + (v * sin),
                (((px * (vv + ww)) - (u * ((py * v) + (pz * w)))) * oneMinusCos) + (((py * w) - (pz * v)) * sin),
                (uv * oneMinusCos) + (w * sin), vv + ((uu + ww) * cos), (vw * oneMinusCos) - (u * sin),
                (((py * (uu + ww)) - (v * ((px * u) + (pz * w)))) * oneMinusCos) + (((pz * u) - (px * w)) * sin),
                (uw * oneMinusCos) - (v * sin), (vw * oneMinusCos) + (u * sin), ww + ((uu + vv) * cos),
                (((pz * (uu + vv)) - (w * ((px * u) + (py * v)))) * oneMinusCos) + (((px * v) - (py * u)) * sin),
                0, 0, 0, 1
            });
        }

        /// <summary>
        /// The rotation that turns vectorToAlign onto the direction of vectorToAlignWith. For
        /// opposite vectors a half turn is made about an axis perpendicular to vectorToAlign.
        /// </summary>
        public static Transform3 CreateRotation(Vector3 vectorToAlign, Vector3 vectorToAlignWith)
        {
            Vector3 v1 = vectorToAlign.Unit();
            Vector3 v2 = vectorToAlignWith.Unit();
            double angle = Vector3.Angle(v1, v2);
            if (angle.AlmostEquals(0))
                return Identity;
            Vector3 axis = angle.AlmostEquals(Math.PI) ? v1.CreatePerpendicularVector() : Vector3.CrossProduct(v1, v2);
            return CreateRotation(Vector3.Origin, axis, angle);
        }

        /// <summary>
        /// Orient (about Z), tilt (about Y), roll and spin, all in radians; all four zero give the
        /// identity.
        /// </summary>
        public static Transform3 CreateRotation(double orient, double tilt, double roll, double spin)
        {
            double sa = Math.Sin(orient), ca = Math.Cos(orient);
            double st = Math.Sin(tilt), ct = Math.Cos(tilt);
            double sr = Math.Sin(roll), cr = Math.Cos(roll);
            double ss = Math.Sin(spin), cs = Math.Cos(spin);

            return new Transform3(new double[]
            {
                (ca * ct * cs) + (((-sa * cr) - (ca * st * sr)) * ss), -(ca * ct * ss) + (((-sa * cr) - (ca * st * sr)) * cs), (sa * sr) - (ca * st * cr), 0,
                (sa * ct * cs) + (((ca * cr) - (sa * st * sr)) * ss), -(sa * ct * ss) + (((ca * cr) - (sa * st * sr)) * cs), -(ca * sr) - (sa * st * cr), 0,
                (st * cs) + (ct * sr * ss), -(st * ss) + (ct * sr * cs), ct * cr, 0,
                0, 0, 0, 1
            });
        }

        /// <summary>
        /// Maps the plane through origin with the given normal onto z = 0, with origin itself going
        /// to (0, 0, 0).
        /// </summary>
        public static Transform3 CreateRotationToXYPlane(Vector3 normal, Vector3 origin)
        {
            Transform3 rotation = CreateRotation(normal, Vector3.UnitZ);
            return rotation.TranslateToOrigin(origin.Transform(rotation));
        }

        public static Transform3 CreateRotationToXYPlane(Vector3 normal, Plane3 plane) => CreateRotationToXYPlane(normal, plane.Point);

        /// <summary>
        /// Places an object at the position, turned by orient, tilt, roll and spin in degrees.
        /// </summary>
        public static Transform3 CreateTranslationOrientation(Vector3 position, double orientDegrees, double tiltDegrees, double rollDegrees, double spinDegrees = 0) =>
            CreateRotation(orientDegrees.ToRadians(), tiltDegrees.ToRadians(), rollDegrees.ToRadians(), spinDegrees.ToRadians()).Translate(position);

        public static Transform3 CreateTranslationOrientation(double x, double y, double z, double orientDegrees) =>
            CreateTranslationOrientation(new Vector3(x, y, z), orientDegrees, 0, 0);

        /// <summary>
        /// The OpenGL-style view (look-at) and projection matrix of the viewpoint, with the clip
        /// volume offset by jitter pixels for anti-aliasing passes.
        /// </summary>
        public static Transform3 CalculateViewProjectionMatrix(Viewport viewport, Viewpoint viewpoint, Vector2 jitter)
        {
            Camera camera = viewpoint.Camera;
            double near = viewpoint.ClipDistanceNear;
            double far = viewpoint.ClipDistanceFar;
            double halfHeight = Math.Tan(0.5 * viewpoint.ViewAngleVertical.ToRadians());
            Transform3 projection;
            if (viewpoint.Projection == ViewProjection.Orthographic)
            {
                halfHeight *= camera.FocalDistance;
                double halfWidth = halfHeight * viewpoint.AspectRatio;
                projection = CreateOrthographic(-halfWidth, halfWidth, -halfHeight, halfHeight, near, far);
            }
            else
            {
                double f = 1 / halfHeight;
                projection = new Transform3(new double[]
                {
                    f / viewpoint.AspectRatio, 0, 0, 0,
                    0, f, 0, 0,
                    0, 0, (far + near) / (near - far), 2 * far * near / (near - far),
                    0, 0, -1, 0
                });
            }
            return CreateViewMatrix(camera).PreMultiply(projection).PreMultiply(CreateJitter(viewport, jitter));
        }

        /// <summary>
        /// An orthographic projection of the box between minimum and maximum, seen from above: x and
        /// y of the box fill the viewport and its z range, one unit deeper each way so flat content
        /// keeps a depth range, is the depth range.
        /// </summary>
        public static Transform3 CalculateViewProjectionMatrix(Viewport viewport, Viewpoint viewpoint, Vector2 jitter, Vector3 minimum, Vector3 maximum) =>
            CreateOrthographic(minimum.X, maximum.X, minimum.Y, maximum.Y, -maximum.Z - 1, -minimum.Z + 1).PreMultiply(CreateJitter(viewport, jitter));

        private static Transform3 CreateViewMatrix(Camera camera)
        {
            Vector3 forward = camera.ViewDirection.Unit();
            Vector3 right = Vector3.CrossProduct(forward, camera.ViewUpDirection).Unit();
            Vector3 up = Vector3.CrossProduct(right, forward);
            Vector3 eye = camera.Position;
            return new Transform3(new double[]
            {
                right.X, right.Y, right.Z, -Vector3.DotProduct(right, eye),
                up.X, up.Y, up.Z, -Vector3.DotProduct(up, eye),
                -forward.X, -forward.Y, -forward.Z, Vector3.DotProduct(forward, eye),
                0, 0, 0, 1
            });
        }

        private static Transform3 CreateOrthographic(double left, double right, double bottom, double top, double near, double far) => new Transform3(new double[]
        {
            2 / (right - left), 0, 0, -(right + left) / (right - left),
            0, 2 / (top - bottom), 0, -(top + bottom) / (top - bottom),
            0, 0, -2 / (far - near), -(far + near) / (far - near),
            0, 0, 0, 1
        });

        /// <summary>
        /// Shifts clip space by the jitter in pixels; the shift is made before the perspective
        /// divide, so it scales with W.
        /// </summary>
        private static Transform3 CreateJitter(Viewport viewport, Vector2 jitter)
        {
            if (jitter is null || (jitter.X == 0 && jitter.Y == 0) || viewport is null || viewport.Size.X == 0 || viewport.Size.Y == 0)
                return Identity;
            return new Transform3(new double[]
            {
                1, 0, 0, 2 * jitter.X / viewport.Size.X,
                0, 1, 0, 2 * jitter.Y / viewport.Size.Y,
                0, 0, 1, 0,
                0, 0, 0, 1
            });
        }

        #endregion

        #region Matrix arithmetic

        private static double[] Multiply(double[] a, double[] b)
        {
            var result = new double[16];
            for (int row = 0; row < 4; row++)
                for (int column = 0; column < 4; column++)
                {
                    double sum = 0;
                    for (int k = 0; k < 4; k++)
                        sum += a[(row * 4) + k] * b[(k * 4) + column];
                    result[(row * 4) + column] = sum;
                }
            return result;
        }

        private Transform3 CalculateInverse()
        {
            double[] m = _M;
            var inv = new double[16];
            inv[0] = m[5] * m[10] * m[15] - m[5] * m[11] * m[14] - m[9] * m[6] * m[15] + m[9] * m[7] * m[14] + m[13] * m[6] * m[11] - m[13] * m[7] * m[10];
            inv[4] = -m[4] * m[10] * m[15] + m[4] * m[11] * m[14] + m[8] * m[6] * m[15] - m[8] * m[7] * m[14] - m[12] * m[6] * m[11] + m[12] * m[7] * m[10];
            inv[8] = m[4] * m[9] * m[15] - m[4] * m[11] * m[13] - m[8] * m[5] * m[15] + m[8] * m[7] * m[13] + m[12] * m[5] * m[11] - m[12] * m[7] * m[9];
            inv[12] = -m[4] * m[9] * m[14] + m[4] * m[10] * m[13] + m[8] * m[5] * m[14] - m[8] * m[6] * m[13] - m[12] * m[5] * m[10] + m[12] * m[6] * m[9];
            inv[1] = -m[1] * m[10] * m[15] + m[1] * m[11] * m[14] + m[9] * m[2] * m[15] - m[9] * m[3] * m[14] - m[13] * m[2] * m[11] + m[13] * m[3] * m[10];
            inv[5] = m[0] * m[10] * m[15] - m[0] * m[11] * m[14] - m[8] * m[2] * m[15] + m[8] * m[3] * m[14] + m[12] * m[2] * m[11] - m[12] * m[3] * m[10];
            inv[9] = -m[0] * m[9] * m[15] + m[0] * m[11] * m[13] + m[8] * m[1] * m[15] - m[8] * m[3] * m[13] - m[12] * m[1] * m[11] + m[12] * m[3] * m[9];
            inv[13] = m[0] * m[9] * m[14] - m[0] * m[10] * m[13] - m[8] * m[1] * m[14] + m[8] * m[2] * m[13] + m[12] * m[1] * m[10] - m[12] * m[2] * m[9];
            inv[2] = m[1] * m[6] * m[15] - m[1] * m[7] * m[14] - m[5] * m[2] * m[15] + m[5] * m[3] * m[14] + m[13] * m[2] * m[7] - m[13] * m[3] * m[6];
            inv[6] = -m[0] * m[6] * m[15] + m[0] * m[7] * m[14] + m[4] * m[2] * m[15] - m[4] * m[3] * m[14] - m[12] * m[2] * m[7] + m[12] * m[3] * m[6];
            inv[10] = m[0] * m[5] * m[15] - m[0] * m[7] * m[13] - m[4] * m[1] * m[15] + m[4] * m[3] * m[13] + m[12] * m[1] * m[7] - m[12] * m[3] * m[5];
            inv[14] = -m[0] * m[5] * m[14] + m[0] * m[6] * m[13] + m[4] * m[1] * m[14] - m[4] * m[2] * m[13] - m[12] * m[1] * m[6] + m[12] * m[2] * m[5];
            inv[3] = -m[1] * m[6] * m[11] + m[1] * m[7] * m[10] + m[5] * m[2] * m[11] - m[5] * m[3] * m[10] - m[9] * m[2] * m[7] + m[9] * m[3] * m[6];
            inv[7] = m[0] * m[6] * m[11] - m[0] * m[7] * m[10] - m[4] * m[2] * m[11] + m[4] * m[3] * m[10] + m[8] * m[2] * m[7] - m[8] * m[3] * m[6];
            inv[11] = -m[0] * m[5] * m[11] + m[0] * m[7] * m[9] + m[4] * m[1] * m[11] - m[4] * m[3] * m[9] - m[8] * m[1] * m[7] + m[8] * m[3] * m[5];
            inv[15] = m[0] * m[5] * m[10] - m[0] * m[6] * m[9] - m[4] * m[1] * m[10] + m[4] * m[2] * m[9] + m[8] * m[1] * m[6] - m[8] * m[2] * m[5];

            double determinant = (m[0] * inv[0]) + (m[1] * inv[4]) + (m[2] * inv[8]) + (m[3] * inv[12]);
            for (int i = 0; i < 16; i++)
                inv[i] /= determinant;
            return new Transform3(inv);
        }

        #endregion

        public override string ToString() => string.Join(", ", _M);

        public override bool Equals(object? obj) => Equals(obj as Transform3);

        public bool Equals(Transform3? other)
        {
            if (other is null)
                return false;
            if (ReferenceEquals(this, other))
                return true;
            for (int i = 0; i < 16; i++)
                if (_M[i] != other._M[i])
                    return false;
            return true;
        }

        public override int GetHashCode() => _hashCodeCache ??= HashCodeCreator.Create(Array.ConvertAll(_M, x => (x + 0.0).GetHashCode()));
    }
}
