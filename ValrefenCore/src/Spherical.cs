using System.ComponentModel;

namespace Valrefen.Core
{
    /// <summary>
    /// Represents a spherical line.
    /// </summary>
    [ImmutableObject(true)]
    public class Spherical
    {
        /// <summary>
        /// An instance holds either the line or the two angles from its constructor; the missing
        /// side is computed lazily on first access and cached.
        /// </summary>
        private LineSegment3 _Line;
        private double? _Orient;
        private double? _Tilt;

        /// <summary>
        /// Initializes a new instance of the <see cref="Spherical"/> class.
        /// </summary>
        /// <param name="orient">The orient [rad].</param>
        /// <param name="tilt">The tilt [rad].</param>
        public Spherical(double orient, double tilt)
        {
            this._Orient = orient;
            this._Tilt = tilt;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Spherical"/> class.
        /// </summary>
        /// <param name="direction">The direction.</param>
        public Spherical(Vector3 direction) : this(Vector3.Origin, direction)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Spherical"/> class.
        /// </summary>
        /// <param name="origin">The origin.</param>
        /// <param name="direction">The direction.</param>
        public Spherical(Vector3 origin, Vector3 direction)
        {
            this._Line = new LineSegment3(origin, origin + direction);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Spherical"/> class.
        /// </summary>
        /// <param name="line">The line.</param>
        public Spherical(LineSegment3 line)
        {
            this._Line = line;
        }

        /// <summary>
        /// Gets the line.
        /// </summary>
        public LineSegment3 Line
        {
            get
            {
                // For angle-built instances the line is a unit vector from the origin, so any
                // original origin is not kept.
                return _Line ?? (_Line = CalculateLine());
            }
        }

        private LineSegment3 CalculateLine()
        {
            // Orient is the azimuth in the XY plane and Tilt is measured from +Z. For example,
            // Tilt 0 gives (0, 0, 1).
            Vector3 d = new Vector3(Math.Cos(Orient) * Math.Sin(Tilt), Math.Sin(Orient) * Math.Sin(Tilt), Math.Cos(Tilt));

            return new LineSegment3(Vector3.Origin, Vector3.Origin + d);
        }

        /// <summary>
        /// Gets the orient [rad].
        /// </summary>
        public double Orient
        {
            get
            {
                if (!_Orient.HasValue)
                {
                    _Orient = Math.Atan2(_Line.Direction.Y, _Line.Direction.X);
                }
                return _Orient.Value;
            }
        }

        /// <summary>
        /// Gets the tilt [rad].
        /// </summary>
        public double Tilt
        {
            get
            {
                if (!_Tilt.HasValue)
                {
                    // Dividing by the length makes the tilt independent of the line's magnitude. A
                    // zero-length line gives NaN.
                    _Tilt = Math.Acos(_Line.Direction.Z / _Line.Length);
                }
                return _Tilt.Value;
            }
        }

        /// <summary>
        /// Transforms the instance.
        /// </summary>
        /// <param name="transformation">The transformation.</param>
        public Spherical Transform(Transform3 transformation)
        {
            // The transformed instance is built from the line, so its angles are computed again
            // from the new direction.
            return new Spherical(Line.Transform(transformation));
        }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>
        /// A string that represents the current object.
        /// </returns>
        public override string ToString()
        {
            return $"({Orient.ToDegrees()}, {Tilt.ToDegrees()}), {Line}";
        }
    }
}
