using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// An immutable point or direction in three dimensions. Equality and the == operator compare
    /// the components exactly.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class Vector3 : IEquatable<Vector3>
    {
        /// <summary>
        /// The integer values 1 to 3 also serve as component indices.
        /// </summary>
        public enum Component
        {
            None = 0,
            X = 1,
            Y = 2,
            Z = 3
        }

        public static Vector3 Origin { get; } = new Vector3(0, 0, 0);
        public static Vector3 UnitX { get; } = new Vector3(1, 0, 0);
        public static Vector3 UnitY { get; } = new Vector3(0, 1, 0);
        public static Vector3 UnitZ { get; } = new Vector3(0, 0, 1);

        [DataMember(Name = "X")]
        private double _X;
        [DataMember(Name = "Y")]
        private double _Y;
        [DataMember(Name = "Z")]
        private double _Z;

        private int? _hashCodeCache;

        public Vector3()
        {
        }

        public Vector3(double x, double y, double z)
        {
            _X = x;
            _Y = y;
            _Z = z;
        }

        public Vector3(IEnumerable<double> values)
        {
            using var e = values.GetEnumerator();
            _X = e.MoveNext() ? e.Current : 0;
            _Y = e.MoveNext() ? e.Current : 0;
            _Z = e.MoveNext() ? e.Current : 0;
        }

        public Vector3(Vector2 vector, double z)
            : this(vector.X, vector.Y, z)
        {
        }

        /// <summary>
        /// Reads the first three numbers of text separated by spaces, commas or brackets, such as
        /// "(1, 2, 3)" or "&lt; 1 2 3 &gt;".
        /// </summary>
        public Vector3(string text)
        {
            double[] values = ParseNumbers(text);
            _X = values[0];
            _Y = values[1];
            _Z = values[2];
        }

        internal static double[] ParseNumbers(string text) => text
            .Split(new[] { ' ', '\t', ',', ';', '(', ')', '<', '>', '[', ']' }, StringSplitOptions.RemoveEmptyEntries)
            .Select(s => double.Parse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture))
            .ToArray();

        public double X => _X;
        public double Y => _Y;
        public double Z => _Z;

        public double this[Component component] => component switch
        {
            Component.X => _X,
            Component.Y => _Y,
            Component.Z => _Z,
            _ => throw new ArgumentOutOfRangeException(nameof(component))
        };

        public double this[int component] => this[(Component)component];

        public Vector3 WithX(double value) => new Vector3(value, _Y, _Z);
        public Vector3 WithY(double value) => new Vector3(_X, value, _Z);
        public Vector3 WithZ(double value) => new Vector3(_X, _Y, value);

        public Vector3 With(Component component, double value) => component switch
        {
            Component.X => WithX(value),
            Component.Y => WithY(value),
            Component.Z => WithZ(value),
            _ => throw new ArgumentOutOfRangeException(nameof(component))
        };

        public Vector3 With(int component, double value) => With((Component)component, value);

        public double[] Values() => [_X, _Y, _Z];

        public Vector3 Round(int decimals) => new Vector3(Math.Round(_X, decimals), Math.Round(_Y, decimals), Math.Round(_Z, decimals));

        /// <summary>
        /// Rounds each component to the nearest multiple of the matching component of spacing; a
        /// zero spacing leaves its component as it is.
        /// </summary>
        public Vector3 Round(Vector3 spacing) =>
            new Vector3(ValrefenMath.RoundNearest(_X, spacing._X), ValrefenMath.RoundNearest(_Y, spacing._Y), ValrefenMath.RoundNearest(_Z, spacing._Z));

        public double MagnitudeSquared() => (_X * _X) + (_Y * _Y) + (_Z * _Z);
        public double Magnitude() => Math.Sqrt(MagnitudeSquared());

        public bool IsZero() => _X == 0 && _Y == 0 && _Z == 0;

        /// <summary>
        /// A zero vector has no direction and stays zero.
        /// </summary>
        public Vector3 Unit()
        {
            double magnitude = Magnitude();
            return magnitude == 0 ? this : this / magnitude;
        }

        public Vector3 WithMagnitude(double magnitude) => Unit() * magnitude;

        public Vector3 Reverse() => -this;

        /// <summary>
        /// Component-wise reciprocal, as used for ray-box slab tests; zero components give infinity.
        /// </summary>
        public Vector3 Inverse() => new Vector3(1 / _X, 1 / _Y, 1 / _Z);

        public Vector3 Pow(double exponent) => new Vector3(Math.Pow(_X, exponent), Math.Pow(_Y, exponent), Math.Pow(_Z, exponent));

        public Vector3 AbsoluteValue() => new Vector3(Math.Abs(_X), Math.Abs(_Y), Math.Abs(_Z));

        public Component MaximumComponent() => _X >= _Y && _X >= _Z ? Component.X : _Y >= _Z ? Component.Y : Component.Z;
        public Component MinimumComponent() => _X <= _Y && _X <= _Z ? Component.X : _Y <= _Z ? Component.Y : Component.Z;

        public Vector2 ToVector2() => new Vector2(_X, _Y);

        public System.Drawing.PointF ToPointF() => new System.Drawing.PointF((float)_X, (float)_Y);

        public Vector3 Cross(Vector3 other) => CrossProduct(this, other);

        public Vector3 Transform(Transform3 transformation) => transformation.Transform(this);

        public Vector3 Transform(Transform3 transformation, bool applyScalings, bool applyTranslations) => transformation.Transform(this, applyScalings, applyTranslations);

        /// <summary>
        /// Transforms this vector as a surface normal (by the inverse transpose); see
        /// Transform3.TransformNormal.
        /// </summary>
        public Vector3 Transform(Transform3 transformation, bool fallBackToOriginIfTransformIsSingular) => transformation.TransformNormal(this, fallBackToOriginIfTransformIsSingular);

        /// <summary>
        /// Any unit vector perpendicular to this one; the axis least aligned with it is crossed in.
        /// </summary>
        public Vector3 CreatePerpendicularVector()
        {
            Vector3 absolute = AbsoluteValue();
            Vector3 axis = absolute.X <= absolute.Y && absolute.X <= absolute.Z ? UnitX : absolute.Y <= absolute.Z ? UnitY : UnitZ;
            return CrossProduct(this, axis).Unit();
        }

        /// <summary>
        /// Returns count unit vectors perpendicular to this one, evenly spread around it. The first
        /// is horizontal where possible; includeThis puts this vector's unit first.
        /// </summary>
        public IEnumerable<Vector3> CreatePerpendicularVectors(int count, bool includeThis)
        {
            Vector3 axis = Unit();
            if (includeThis)
            {
                yield return axis;
            }
            Vector3 start = Math.Abs(axis.Z).AlmostEquals(1) ? UnitX : CrossProduct(UnitZ, axis).Unit();
            for (int i = 0; i < count; i++)
            {
                yield return start.Transform(Transform3.CreateRotation(Origin, axis, 2 * Math.PI * i / count), true, false);
            }
        }

        public static Vector3 CrossProduct(Vector3 a, Vector3 b) =>
            new Vector3((a._Y * b._Z) - (a._Z * b._Y), (a._Z * b._X) - (a._X * b._Z), (a._X * b._Y) - (a._Y * b._X));

        public static double DotProduct(Vector3 a, Vector3 b) => (a._X * b._X) + (a._Y * b._Y) + (a._Z * b._Z);

        /// <summary>
        /// The cosine of the angle between the two vectors, kept within [-1, 1].
        /// </summary>
        public static double AngleCosine(Vector3 a, Vector3 b)
        {
            double magnitudes = a.Magnitude() * b.Magnitude();
            return magnitudes == 0 ? 1 : (DotProduct(a, b) / magnitudes).Bound(-1, 1);
        }

        /// <summary>
        /// The angle in radians between the two vectors, from 0 to pi.
        /// </summary>
        public static double Angle(Vector3 a, Vector3 b) => Math.Acos(AngleCosine(a, b));

        public static Vector3 MidPoint(Vector3 a, Vector3 b) => new Vector3((a._X + b._X) / 2, (a._Y + b._Y) / 2, (a._Z + b._Z) / 2);

        public static bool Perpendicular(Vector3 a, Vector3 b) => AngleCosine(a, b).AlmostEquals(0);

        public static Vector3 operator +(Vector3 a, Vector3 b) => new Vector3(a._X + b._X, a._Y + b._Y, a._Z + b._Z);
        public static Vector3 operator -(Vector3 a, Vector3 b) => new Vector3(a._X - b._X, a._Y - b._Y, a._Z - b._Z);
        public static Vector3 operator +(Vector3 a, double d) => new Vector3(a._X + d, a._Y + d, a._Z + d);
        public static Vector3 operator -(Vector3 a, double d) => new Vector3(a._X - d, a._Y - d, a._Z - d);
        public static Vector3 operator -(Vector3 a) => new Vector3(-a._X, -a._Y, -a._Z);
        public static Vector3 operator *(Vector3 a, double d) => new Vector3(a._X * d, a._Y * d, a._Z * d);
        public static Vector3 operator *(double d, Vector3 a) => a * d;
        public static Vector3 operator *(Vector3 a, Vector3 b) => new Vector3(a._X * b._X, a._Y * b._Y, a._Z * b._Z);
        public static Vector3 operator /(Vector3 a, double d) => new Vector3(a._X / d, a._Y / d, a._Z / d);
        public static Vector3 operator /(Vector3 a, Vector3 b) => new Vector3(a._X / b._X, a._Y / b._Y, a._Z / b._Z);

        public static bool operator ==(Vector3? a, Vector3? b) => a is null ? b is null : a.Equals(b);
        public static bool operator !=(Vector3? a, Vector3? b) => !(a == b);

        public override string ToString() => $"({_X}, {_Y}, {_Z})";

        public override bool Equals(object? obj) => Equals(obj as Vector3);

        public bool Equals(Vector3? other)
        {
            if (other is null)
                return false;
            if (ReferenceEquals(this, other))
                return true;
            return _X == other._X && _Y == other._Y && _Z == other._Z;
        }

        public override int GetHashCode()
        {
            if (_hashCodeCache is not null)
                return _hashCodeCache.Value;
            // Adding 0.0 turns -0.0 into 0.0, which Equals counts as the same value.
            _hashCodeCache = HashCodeCreator.Create((_X + 0.0).GetHashCode(), (_Y + 0.0).GetHashCode(), (_Z + 0.0).GetHashCode());
            return _hashCodeCache.Value;
        }
    }

    public static class Vector3EnumerableExtensions
    {
        /// <summary>
        /// The component-wise minimum of the points, the lower corner of their bounding box.
        /// </summary>
        public static Vector3 Min(this IEnumerable<Vector3> points) => new AxisAlignedBoundingBox3(points).Minimum;

        /// <summary>
        /// The component-wise maximum of the points, the upper corner of their bounding box.
        /// </summary>
        public static Vector3 Max(this IEnumerable<Vector3> points) => new AxisAlignedBoundingBox3(points).Maximum;

        public static IEnumerable<Vector3> Transform(this IEnumerable<Vector3> points, Transform3 transformation, bool applyScalings, bool applyTranslations) =>
            points.Select(p => p.Transform(transformation, applyScalings, applyTranslations));
    }
}
