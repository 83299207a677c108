/*
 * Holds an immutable pair of doubles used as a 2D point or size, and every operator and With
 * method returns a new instance. Arithmetic is component-wise, so multiplying or dividing two
 * vectors scales X and Y separately. Equality compares both components exactly, and the hash code,
 * computed on first request and then kept, agrees with it. Points can be lifted into three
 * dimensions at a chosen z to be transformed by a 4x4 matrix.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// An immutable point or size in two dimensions. Equality and the == operator compare the
    /// components exactly.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class Vector2 : IEquatable<Vector2>
    {
        public static Vector2 Origin { get; } = new Vector2(0, 0);
        /// <summary>
        /// Returns the shared Origin instance rather than a new vector.
        /// </summary>
        public static Vector2 Zero => Origin;

        [DataMember(Name = "X")]
        private double _X;
        [DataMember(Name = "Y")]
        private double _Y;

        /// <summary>
        /// Filled on the first GetHashCode call and reused afterwards; it has no DataMember, so it
        /// is not serialized.
        /// </summary>
        private int? _hashCodeCache;

        public Vector2()
        {
        }

        public Vector2(double x, double y)
        {
            _X = x;
            _Y = y;
        }

        public double X => _X;
        public double Y => _Y;

        public Vector2 WithX(double value) => new Vector2(value, _Y);
        public Vector2 WithY(double value) => new Vector2(_X, value);

        public double[] Values() => [_X, _Y];

        public double MagnitudeSquared() => (_X * _X) + (_Y * _Y);
        public double Magnitude() => Math.Sqrt(MagnitudeSquared());

        public double MaximumValue() => Math.Max(_X, _Y);
        public double MinimumValue() => Math.Min(_X, _Y);

        public Vector2 AbsoluteValue() => new Vector2(Math.Abs(_X), Math.Abs(_Y));

        /// <summary>
        /// Math.Round sends midpoints to the even neighbour by default, so (2.5, 3.5) at 0 decimals
        /// gives (2, 4).
        /// </summary>
        public Vector2 Round(int decimals) => new Vector2(Math.Round(_X, decimals), Math.Round(_Y, decimals));

        /// <summary>
        /// Rounds each component to the nearest multiple of the matching component of spacing; a
        /// zero spacing leaves its component as it is.
        /// </summary>
        public Vector2 Round(Vector2 spacing) => new Vector2(ValrefenMath.RoundNearest(_X, spacing._X), ValrefenMath.RoundNearest(_Y, spacing._Y));

        public Vector3 ToVector3(double z = 0) => new Vector3(_X, _Y, z);

        /// <summary>
        /// Lifts the point to z = 0 and applies the whole matrix, translation included, so the
        /// result is a Vector3.
        /// </summary>
        public Vector3 Transform(Transform3 transformation) => transformation.Transform(ToVector3());

        public static Vector2 MidPoint(Vector2 a, Vector2 b) => new Vector2((a._X + b._X) / 2, (a._Y + b._Y) / 2);

        /// <summary>
        /// The component-wise minimum and maximum of the points.
        /// </summary>
        public static (Vector2 Minimum, Vector2 Maximum) CalculateExtents(IEnumerable<Vector2> points)
        {
            // Building the list once lets the four Min and Max passes share one enumeration; an
            // empty sequence makes Min throw InvalidOperationException. Example: (1, 5) and (3, 2)
            // give minimum (1, 2) and maximum (3, 5).
            var list = points.ToList();
            return (new Vector2(list.Min(p => p._X), list.Min(p => p._Y)), new Vector2(list.Max(p => p._X), list.Max(p => p._Y)));
        }

        public static (Vector2 Minimum, Vector2 Maximum) CalculateExtents(params Vector2[] points) => CalculateExtents((IEnumerable<Vector2>)points);

        public static Vector2 operator +(Vector2 a, Vector2 b) => new Vector2(a._X + b._X, a._Y + b._Y);
        public static Vector2 operator +(Vector2 a, double d) => new Vector2(a._X + d, a._Y + d);
        public static Vector2 operator -(Vector2 a, Vector2 b) => new Vector2(a._X - b._X, a._Y - b._Y);
        public static Vector2 operator -(Vector2 a, double d) => new Vector2(a._X - d, a._Y - d);
        public static Vector2 operator *(Vector2 a, Vector2 b) => new Vector2(a._X * b._X, a._Y * b._Y);
        public static Vector2 operator /(Vector2 a, double d) => new Vector2(a._X / d, a._Y / d);
        /// <summary>
        /// A zero component in b gives infinity or NaN in that component, not an exception.
        /// </summary>
        public static Vector2 operator /(Vector2 a, Vector2 b) => new Vector2(a._X / b._X, a._Y / b._Y);

        /// <summary>
        /// Two nulls are equal; a null against a vector is not, because Equals rejects a null
        /// other.
        /// </summary>
        public static bool operator ==(Vector2? a, Vector2? b) => a is null ? b is null : a.Equals(b);
        public static bool operator !=(Vector2? a, Vector2? b) => !(a == b);

        public override string ToString() => $"({_X}, {_Y})";

        public override bool Equals(object? obj) => Equals(obj as Vector2);

        public bool Equals(Vector2? other)
        {
            if (other is null)
                return false;
            return _X == other._X && _Y == other._Y;
        }

        public override int GetHashCode()
        {
            if (_hashCodeCache is not null)
                return _hashCodeCache.Value;
            // Adding 0.0 turns -0.0 into 0.0, so the two zeros, which compare equal, also hash
            // alike.
            _hashCodeCache = HashCodeCreator.Create((_X + 0.0).GetHashCode(), (_Y + 0.0).GetHashCode());
            return _hashCodeCache.Value;
        }
    }
}
