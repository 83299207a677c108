/*
 * Holds four doubles behind read-only properties, serialized by data contract under the names X,
 * Y, Z and W.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// An immutable homogeneous coordinate, as produced by projection matrices.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class Vector4
    {
        [DataMember(Name = "X")]
        private double _X;
        [DataMember(Name = "Y")]
        private double _Y;
        [DataMember(Name = "Z")]
        private double _Z;
        [DataMember(Name = "W")]
        private double _W;

        public Vector4(double x, double y, double z, double w)
        {
            _X = x;
            _Y = y;
            _Z = z;
            _W = w;
        }

        public Vector4(Vector3 vector, double w)
            : this(vector.X, vector.Y, vector.Z, w)
        {
        }

        public double X => _X;
        public double Y => _Y;
        public double Z => _Z;
        public double W => _W;

        /// <summary>
        /// Drops W without dividing by it, so divide by W with the / operator first when the
        /// projected point is wanted.
        /// </summary>
        public Vector3 ToVector3() => new Vector3(_X, _Y, _Z);

        /// <summary>
        /// Divides all four components, W included, so dividing by W leaves W at 1, or NaN when W
        /// is 0.
        /// </summary>
        public static Vector4 operator /(Vector4 a, double d) => new Vector4(a._X / d, a._Y / d, a._Z / d, a._W / d);
    }
}
