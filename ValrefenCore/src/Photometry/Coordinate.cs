using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.Photometry
{
    /// <summary>
    /// Represents the coordinates on a spherical photometric web.
    /// This object is read-only.
    /// </summary>
    /// <remarks>
    /// Internally stores a vector direction in x-y-z space, and calculates the coordinate
    /// from the vector on the fly. This allows the user to view the coordinate in terms of either angles
    /// or vector form.
    /// </remarks>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class Coordinate : IEquatable<Coordinate>
    {
        #region Fields

        /// <summary>
        /// The type of this coordinate.
        /// </summary>
        [DataMember(Name = "Type")]
        private PhotometricType _Type;

        /// <summary>
        /// The horizontal angle in degrees.
        /// </summary>
        [DataMember(Name = "HorizontalAngle")]
        private double _HorizontalAngle;

        /// <summary>
        /// The vertical angle in degrees.
        /// </summary>
        [DataMember(Name = "VerticalAngle")]
        private double _VerticalAngle;

        /// <summary>
        /// The direction from the origin in 3D space.
        /// </summary>
        private Vector3 _Direction;

        /// <summary>
        /// This same direction in Type A coordinates.
        /// </summary>
        private Coordinate _TypeA;

        /// <summary>
        /// This same direction in Type B coordinates.
        /// </summary>
        private Coordinate _TypeB;

        /// <summary>
        /// This same direction in Type C coordinates.
        /// </summary>
        private Coordinate _TypeC;

        /// <summary>
        /// Stores the hash code after its been created.
        /// </summary>
        private int? _hashCodeCache = null;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="Coordinate"/> class.
        /// This constructor defaults to Type C photometry.
        /// </summary>
        /// <param name="horizontalAngle">The horizontal angle in degrees [0, 360].</param>
        /// <param name="verticalAngle">The vertical angle in degrees [-180, 180].</param>
        public Coordinate(double horizontalAngle, double verticalAngle)
            : this(horizontalAngle, verticalAngle, PhotometricType.TypeC)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="Coordinate"/> class.
        /// </summary>
        /// <param name="horizontalAngle">The horizontal angle in degrees.</param>
        /// <param name="verticalAngle">The vertical angle in degrees.</param>
        /// <param name="type">The photometric type.</param>
        public Coordinate(double horizontalAngle, double verticalAngle, PhotometricType type)
        {
            _Type = type;
            // A coordinate built from angles leaves _Direction null. The Direction property fills
            // it on first use from the bounded angles.
            ValidateAngles(horizontalAngle, verticalAngle);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Coordinate"/> class.
        /// This constructor defaults to Type C photometry.
        /// </summary>
        /// <param name="direction">The three-dimensional direction.</param>
        public Coordinate(Vector3 direction)
            : this(direction, PhotometricType.TypeC)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="Coordinate"/> class.
        /// </summary>
        /// <param name="direction">The three-dimensional direction.</param>
        /// <param name="type">The photometric type.</param>
        public Coordinate(Vector3 direction, PhotometricType type)
        {
            _Direction = direction;
            _Type = type;
            var h = CalculateHorizontalAngle(_Direction, type);
            var v = CalculateVerticalAngle(_Direction, type);
            ValidateAngles(h, v);
        }

        /// <summary>
        /// Builds the same direction in another convention. Only the TypeA, TypeB and TypeC
        /// properties call this, and each caches the result on its source.
        /// </summary>
        private Coordinate(Coordinate coordinate, PhotometricType type)
        {
            // Taken from the source's Direction property rather than its field, so a source built
            // from angles computes its vector here first.
            _Direction = coordinate.Direction;
            _Type = type;
            var h = CalculateHorizontalAngle(_Direction, type);
            var v = CalculateVerticalAngle(_Direction, type);
            ValidateAngles(h, v);

            // Link the new coordinate back to its source and to any siblings the source already
            // holds, so converting back returns the existing instance instead of building a new
            // one.
            _TypeA = coordinate.Type == PhotometricType.TypeA ? coordinate : coordinate._TypeA;
            _TypeB = coordinate.Type == PhotometricType.TypeB ? coordinate : coordinate._TypeB;
            _TypeC = coordinate.Type == PhotometricType.TypeC ? coordinate : coordinate._TypeC;
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// The <see cref="PhotometricType" /> of this coordinate. Cannot be changed.
        /// </summary>
        public PhotometricType Type
        {
            get { return _Type; }
        }

        /// <summary>
        /// The horizontal angle in degrees. Cannot be changed.
        /// </summary>
        public double HorizontalAngle
        {
            get { return _HorizontalAngle; }
        }

        /// <summary>
        /// The vertical angle in degrees.  Cannot be changed.
        /// </summary>
        public double VerticalAngle
        {
            get { return _VerticalAngle; }
        }

        /// <summary>
        /// Represents the unit vector direction from the origin of the photometric web
        /// to this direction, sometimes denoted as <c>ω</c> or the light vector.
        /// </summary>
        public Vector3 Direction
        {
            get
            {
                // The vector is not a data member, so it is also null after deserialization. It is
                // rebuilt from the stored angles and type.
                if (_Direction == null)
                {
                    _Direction = CalculateDirection(HorizontalAngle, VerticalAngle, Type);
                }

                return _Direction;
            }
        }

        #endregion Properties

        #region Public Methods
        /// <summary>
        /// Converts this coordinate to the provided type.
        /// </summary>
        /// <param name="type">The photometric type to convert to.</param>
        /// <returns>The coordinate in terms of the target photometric type.</returns>
        public Coordinate Convert(PhotometricType type)
        {
            // Type A conversion succeeds only for reading angles, because building a vector from
            // Type A angles throws.
            switch (type)
            {
                case PhotometricType.TypeA:
                    return TypeA;
                case PhotometricType.TypeB:
                    return TypeB;
                case PhotometricType.TypeC:
                    return TypeC;
                case PhotometricType.None:
                default:
                    throw new ArgumentException("Invalid photometric type.");
            }
        }

        /// <summary>
        /// Gets the Type A version of this coordinate.
        /// </summary>
        public Coordinate TypeA
        {
            get
            {
                // A cached sibling is checked first, so a coordinate reached by conversion returns
                // the instance it came from.
                if (_TypeA != null)
                {
                    return _TypeA;
                }

                if (Type == PhotometricType.TypeA)
                {
                    return this;
                }

                _TypeA = new Coordinate(this, PhotometricType.TypeA);

                return _TypeA;
            }
        }

        /// <summary>
        /// Gets the Type B version of this coordinate.
        /// </summary>
        public Coordinate TypeB
        {
            get
            {
                if (_TypeB != null)
                {
                    return _TypeB;
                }

                if (Type == PhotometricType.TypeB)
                {
                    return this;
                }

                _TypeB = new Coordinate(this, PhotometricType.TypeB);

                return _TypeB;
            }
        }

        /// <summary>
        /// Gets the Type C version of this coordinate.
        /// </summary>
        public Coordinate TypeC
        {
            get
            {
                if (_TypeC != null)
                {
                    return _TypeC;
                }

                if (Type == PhotometricType.TypeC)
                {
                    return this;
                }

                _TypeC = new Coordinate(this, PhotometricType.TypeC);

                return _TypeC;
            }
        }

        /// <summary>
        /// Returns a string representation of this coordinate.
        /// </summary>
        /// <returns>A string representation of this coordinate.</returns>
        public override string ToString()
        {
            return $"{Type} ({HorizontalAngle:0.000} H, {VerticalAngle:0.000} V), {Direction}";
        }

        /// <summary>
        /// Calculates the direction vector from the provided angles and photometry type.
        /// </summary>
        /// <param name="horizontalAngle">The horizontal angle in degrees.</param>
        /// <param name="verticalAngle">The vertical angle in degrees.</param>
        /// <param name="photometricType">The photometric type.</param>
        /// <returns>The direction as a three-dimensional unit vector.</returns>
        public static Vector3 CalculateDirection(double horizontalAngle, double verticalAngle, PhotometricType photometricType)
        {
            var H = ValrefenUnitConversion.ToRadians(horizontalAngle);
            var V = ValrefenUnitConversion.ToRadians(verticalAngle);
            var cosH = Math.Cos(H);
            var sinH = Math.Sin(H);
            var sinV = Math.Sin(V);
            var cosV = Math.Cos(V);

            switch (photometricType)
            {
                case PhotometricType.TypeA:
                    // Angles can be computed from a vector in Type A, but a vector cannot be
                    // computed from Type A angles.
                    throw new NotImplementedException("Does not support Type A photometry.");
                case PhotometricType.TypeB:
                    // Type B with H = 0 and V = 90 gives (1, 0, 0). H = 90 and V = 0 gives (0, -1,
                    // 0), so a positive horizontal angle points toward -Y.
                    return new Vector3(cosH * sinV, -sinH, -cosH * cosV);
                case PhotometricType.TypeC:
                    // Type C with H = 0 and V = 0 points straight down, (0, 0, -1). H = 90 and V =
                    // 90 gives (0, 1, 0).
                    return new Vector3(cosH * sinV, sinH * sinV, -cosV);
                case PhotometricType.None:
                default:
                    throw new ArgumentException("Invalid photometric type.");
            }
        }

        /// <summary>
        /// Calculates the horizontal angle, in degrees, from the given direction and photometric type.
        /// </summary>
        /// <param name="direction">The direction vector.</param>
        /// <param name="photometricType">The photometric type.</param>
        /// <returns>The horizontal angle in degrees.</returns>
        public static double CalculateHorizontalAngle(Vector3 direction, PhotometricType photometricType)
        {
            switch (photometricType)
            {
                case PhotometricType.TypeA:
                    // Atan of Y/X only covers (-90, 90), which matches the [-90, 90] horizontal
                    // bound that ValidateAngles applies to Type A.
                    return ValrefenUnitConversion.ToDegrees((direction.X != 0 || direction.Y != 0) ? Math.Atan(direction.Y / direction.X) : 0);
                case PhotometricType.TypeB:
                    // The vector is scaled to length 1 first, because Asin accepts only [-1, 1]
                    // and Y is read as a sine.
                    return ValrefenUnitConversion.ToDegrees(Math.Asin(-direction.WithMagnitude(1.0).Y));
                case PhotometricType.TypeC:
                    // Atan2 returns (-180, 180]. ValidateAngles then moves the value into [0,
                    // 360], so -90 becomes 270.
                    return ValrefenUnitConversion.ToDegrees(Math.Atan2(direction.Y, direction.X));
                case PhotometricType.None:
                default:
                    throw new ArgumentException("Invalid photometric type.");
            }
        }

        /// <summary>
        /// Calculates the vertical angle, in degrees, from the given direction and photometric type.
        /// </summary>
        /// <param name="direction">The direction vector.</param>
        /// <param name="photometricType">The photometric type.</param>
        /// <returns>The vertical angle in degrees.</returns>
        public static double CalculateVerticalAngle(Vector3 direction, PhotometricType photometricType)
        {
            switch (photometricType)
            {
                case PhotometricType.TypeA:
                    // The sign of X is carried onto the horizontal length, so directions with
                    // negative X get vertical angles beyond +/-90.
                    return ValrefenUnitConversion.ToDegrees(Math.Atan2(direction.Z, Math.Sign(direction.X) * Math.Sqrt(direction.X * direction.X + direction.Y * direction.Y)));
                case PhotometricType.TypeB:
                    // Negating a zero Z would give -0, and Atan2(+0, -0) is 180 degrees while
                    // Atan2(+0, +0) is 0. Forcing +0 keeps a direction with X = 0 and Z = 0 at V =
                    // 0.
                    var z = direction.Z == 0 ? 0 : -direction.Z;
                    return ValrefenUnitConversion.ToDegrees(Math.Atan2(direction.X, z));
                case PhotometricType.TypeC:
                    // V is measured up from straight down. (0, 0, -1) gives Atan2(0, 1) = 0 and
                    // (0, 0, 1) gives Atan2(0, -1) = 180. The first argument is never negative, so
                    // V always lies in [0, 180].
                    return ValrefenUnitConversion.ToDegrees(Math.Atan2(Math.Sqrt(direction.X * direction.X + direction.Y * direction.Y), -direction.Z));
                case PhotometricType.None:
                default:
                    throw new ArgumentException("Invalid photometric type.");
            }
        }

        /// <summary>
        /// Calculates the minimum of the two given coordinates, which must be of the same photometry type.
        /// </summary>
        /// <param name="a">The first coordinate.</param>
        /// <param name="b">The second coordinate.</param>
        /// <returns>The coordinate with the minimum horizontal and vertical angle.</returns>
        public static Coordinate CalculateMinimum(Coordinate a, Coordinate b)
        {
            if (a.Type != b.Type)
            {
                throw new ArgumentException("Photometric types must match.");
            }

            // Minimum and maximum are taken per component, so the result can match neither input.
            // It goes through the constructor again and is re-bounded.
            var h = Math.Min(a.HorizontalAngle, b.HorizontalAngle);
            var v = Math.Min(a.VerticalAngle, b.VerticalAngle);

            return new Coordinate(h, v, a.Type);
        }

        /// <summary>
        /// Calculates the maximum of the two given coordinates, which must be of the same photometry type.
        /// </summary>
        /// <param name="a">The first coordinate.</param>
        /// <param name="b">The second coordinate.</param>
        /// <returns>The coordinate with the maximum horizontal and vertical angle.</returns>
        public static Coordinate CalculateMaximum(Coordinate a, Coordinate b)
        {
            if (a.Type != b.Type)
            {
                throw new ArgumentException("Photometric types must match.");
            }

            var h = Math.Max(a.HorizontalAngle, b.HorizontalAngle);
            var v = Math.Max(a.VerticalAngle, b.VerticalAngle);

            return new Coordinate(h, v, a.Type);
        }

        /// <summary>
        /// Calculates the solid angle between the two given coordinates, which must be of the same photometry type.
        /// </summary>
        /// <param name="a">The first coordinate.</param>
        /// <param name="b">The second coordinate.</param>
        /// <returns>The solid angle in steradians.</returns>
        public static double CalculateSolidAngle(Coordinate a, Coordinate b)
        {
            if (a.Type != b.Type)
            {
                throw new ArgumentException("Photometric types must match.");
            }

            switch (a.Type)
            {
                case PhotometricType.TypeA:
                    throw new NotImplementedException("Does not support Type A photometry.");
                case PhotometricType.TypeB:
                    // Type B swaps the roles: the sine of the horizontal angles times the vertical
                    // span in radians. For H from 0 to 90 and V from 0 to 90 this gives |1 - 0| *
                    // (pi / 2) = pi / 2 sr.
                    var hT = (Math.Sin(ValrefenUnitConversion.ToRadians(b.HorizontalAngle)) - Math.Sin(ValrefenUnitConversion.ToRadians(a.HorizontalAngle)));
                    var vT = ValrefenUnitConversion.ToRadians(b.VerticalAngle - a.VerticalAngle);
                    // The absolute value makes the result independent of the order of a and b.
                    return Math.Abs(hT * vT);
                case PhotometricType.TypeC:
                    // The horizontal span is bounded into [0, 360] so that an order crossing 0
                    // still gives a positive width. For example, a = 350 and b = 10 differ by
                    // -340, which is the same span as 20.
                    var hB = ValrefenUnitConversion.ToRadians((b.HorizontalAngle - a.HorizontalAngle).BoundAngleDegrees(0, 360, 360));
                    // Type C area is dH * (cos v1 - cos v2). For H from 0 to 90 and V from 0 to 90
                    // this gives (pi / 2) * |0 - 1| = pi / 2 sr.
                    var vB = (Math.Cos(ValrefenUnitConversion.ToRadians(b.VerticalAngle)) - Math.Cos(ValrefenUnitConversion.ToRadians(a.VerticalAngle)));
                    return Math.Abs(hB * vB);
                case PhotometricType.None:
                default:
                    throw new ArgumentException("Invalid photometric type.");
            }
        }

        /// <summary>
        /// Projects the given angular coordinate to the ground, returning the intersection point.
        /// </summary>
        /// <param name="coordinate">The angular coordinate.</param>
        /// <param name="luminairePosition">The luminaire's position vector.</param>
        /// <returns>The ground intersection point, or null if there's no intersection point.</returns>
        public static Vector3 ProjectCoordinateToGround(Coordinate coordinate, Vector3 luminairePosition)
        {
            if (coordinate == null)
            {
                return null;
            }

            // p is the normalized version of the direction
            var p = coordinate.Direction;

            // x is the ground plane
            var x = new Plane3(Vector3.UnitZ, 0);

            // The segment runs from the luminaire one unit along the direction and is treated as a
            // ray. Only the forward side counts, so upward directions can give no ground point.
            var ray = new LineSegment3(luminairePosition, luminairePosition + p);
            var intersection = x.Intersect(ray, LineSegment3.LineMode.Ray, true);

            // Null when the ray never meets the plane z = 0.
            return intersection.IntersectionPoint;
        }

        #region Testing

        /// <summary>
        /// Tests all combinations of photometric coordinates to vectors and back, and tests that each is what it should be within a tolerance.
        /// Returns true only if all tests pass.
        /// </summary>
        public static bool TestCoordinateConversion()
        {
            #region Specific

            // These cases pin the exact angles for the six axis directions in Type C.
            if (!TestCoordinateConversion(new Vector3(0, 0, -1), new Coordinate(0, 0, PhotometricType.TypeC)))
                return false;
            if (!TestCoordinateConversion(new Vector3(0, 0, 1), new Coordinate(0, 180, PhotometricType.TypeC)))
                return false;
            if (!TestCoordinateConversion(new Vector3(-1, 0, 0), new Coordinate(180, 90, PhotometricType.TypeC)))
                return false;
            if (!TestCoordinateConversion(new Vector3(1, 0, 0), new Coordinate(0, 90, PhotometricType.TypeC)))
                return false;
            if (!TestCoordinateConversion(new Vector3(0, -1, 0), new Coordinate(-90, 90, PhotometricType.TypeC)))
                return false;
            if (!TestCoordinateConversion(new Vector3(0, 1, 0), new Coordinate(90, 90, PhotometricType.TypeC)))
                return false;

            // The same six axes in Type B, including the sign flip between Y and the horizontal
            // angle.
            if (!TestCoordinateConversion(new Vector3(0, 0, -1), new Coordinate(0, 0, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Vector3(0, 0, 1), new Coordinate(0, 180, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Vector3(-1, 0, 0), new Coordinate(0, -90, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Vector3(1, 0, 0), new Coordinate(0, 90, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Vector3(0, -1, 0), new Coordinate(90, 0, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Vector3(0, 1, 0), new Coordinate(-90, 0, PhotometricType.TypeB)))
                return false;
            // These round trips start from angles at and beyond the +/-90 edges, to check that the
            // bounding still yields the same direction.
            if (!TestCoordinateConversion(new Coordinate(-90, -90, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(-90, 90, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(90, -90, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(90, 90, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(-90, -90, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(-90, -75, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(-75, -90, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(-75, -75, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(90, 90, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(90, 75, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(75, 90, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(75, 75, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(-90, -105, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(-90, 105, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(90, -105, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(90, 105, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(-75, -105, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(-75, 105, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(75, -105, PhotometricType.TypeB)))
                return false;
            if (!TestCoordinateConversion(new Coordinate(75, 105, PhotometricType.TypeB)))
                return false;


            #endregion

            #region Tedious

            // 0 -> 360, 1 -> 180
            for (int H = 0; H <= 360; H++)
            {
                // V starts at 1 because a vector with V = 0 has no horizontal part, and H could
                // not be recovered from it.
                for (int V = 1; V <= 180; V++)
                {
                    if (!TestCoordinateConversion(new Coordinate(H, V, PhotometricType.TypeC)))
                        return false;
                }
            }

            #endregion

            return true;
        }

        /// <summary>
        /// Tests that the given coordinate's direction can be converted back to the original coordinate.
        /// </summary>
        /// <param name="coordinate">The coordinate to test.</param>
        /// <returns>Boolean indiciing the test outcome.</returns>
        private static bool TestCoordinateConversion(Coordinate coordinate)
        {
            var direction = coordinate.Direction;
            var conv = new Coordinate(direction, coordinate.Type);
            // The angles must come back exactly within tolerance in the coordinate's own type.
            if (!TestCoordinateConversion(coordinate, conv))
                return false;
            // The same vector is also checked through Type C and Type B, which exercises both
            // bounding rules.
            if (!TestCoordinateConversion(direction, PhotometricType.TypeC))
                return false;
            if (!TestCoordinateConversion(direction, PhotometricType.TypeB))
                return false;
            return true;
        }

        /// <summary>
        /// Tests that the given coordinate can be converted back to the provided direction.
        /// </summary>
        /// <param name="direction">The original direction.</param>
        /// <param name="type">The photometry type to use for the test.</param>
        /// <returns>Boolean indicating the test outcome.</returns>
        private static bool TestCoordinateConversion(Vector3 direction, PhotometricType type)
        {
            var coordinate = new Coordinate(direction, type);
            // Directions are compared instead of angles here, because angles rebuilt from a vector
            // may come back in a different but equivalent form.
            var conv = new Coordinate(coordinate.HorizontalAngle, coordinate.VerticalAngle, type);

            if (!(conv.Direction.X.AlmostEquals(coordinate.Direction.X)))
                return false;
            if (!(conv.Direction.Y.AlmostEquals(coordinate.Direction.Y)))
                return false;
            if (!(conv.Direction.Z.AlmostEquals(coordinate.Direction.Z)))
                return false;
            return true;
        }

        /// <summary>
        /// Tests that the given direction can produce the give coordinate.
        /// </summary>
        /// <param name="direction">The direction vector to test.</param>
        /// <param name="coordinate">The coordinate to generate from the direction.</param>
        /// <returns>Boolean indiciing the test result.</returns>
        private static bool TestCoordinateConversion(Vector3 direction, Coordinate coordinate)
        {
            var conv = new Coordinate(direction, coordinate.Type);
            return TestCoordinateConversion(coordinate, conv);
        }

        /// <summary>
        /// Tests that the both given coordinates are the same.
        /// </summary>
        /// <param name="a">The first coordinate.</param>
        /// <param name="b">The second coordinate.</param>
        /// <returns>Boolean indiciing the test outcome.</returns>
        private static bool TestCoordinateConversion(Coordinate a, Coordinate b)
        {
            // A type mismatch fails at once, since angles from different conventions cannot be
            // compared.
            if (a.Type != b.Type)
                return false;
            if (!(a.HorizontalAngle.AlmostEquals(b.HorizontalAngle)))
                return false;
            if (!(a.VerticalAngle.AlmostEquals(b.VerticalAngle)))
                return false;
            return true;
        }
        #endregion

        /// <summary>
        /// Ensures the angles for this coordinate are valid.  Bounds the horizontal angle to [0, 360] degrees
        /// and the vertical angle to [-180, +180].  Horizontal angles outside this range are transformed so that
        /// the same direction arises with the horizontal angle in bounds.
        /// </summary>
        /// <param name="h">The horizontal angle in degrees.</param>
        /// <param name="v">The vertical angle in degrees.</param>
        public void ValidateAngles(double h, double v)
        {
            switch (Type)
            {
                case PhotometricType.TypeB:
                case PhotometricType.TypeA:
                    // Types A and B share one horizontal range, [-90, 90] with a 180-degree
                    // period. The vertical angle keeps the full [-180, 180] range.
                    h = h.BoundAngleDegrees(-90, 90, 180);
                    v = v.BoundAngleDegrees(-180, 180, 180);
                    break;
                case PhotometricType.TypeC:
                    v = v.BoundAngleDegrees(-180, 180, 180);
                    // A negative vertical angle is the same direction as its absolute value on the
                    // opposite half-plane. For example, H = 10 and V = -30 becomes H = 190 and V =
                    // 30, so Type C keeps V in [0, 180].
                    if (v < 0)
                    {
                        v = Math.Abs(v);
                        h += 180;
                    }
                    // Bounded after the 180 shift, so a horizontal angle pushed past 360 wraps
                    // back into range.
                    h = h.BoundAngleDegrees(0, 360, 360);
                    break;
                case PhotometricType.None:
                default:
                    throw new ArgumentException("Invalid photometric type.");
            }
            // These fields hold the only stored angles. The properties, Equals and GetHashCode all
            // read them.
            _VerticalAngle = v;
            _HorizontalAngle = h;
        }
        #endregion

        #region Implementation of IEquatable<Coordinate>
        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <param name="other">The object to compare with the current object.</param>
        /// <returns>
        /// true if the specified object  is equal to the current object; otherwise, false.
        /// </returns>
        /// <filterpriority>2</filterpriority>
        public override bool Equals(object other)
        {
            // This is reference equality on object, so the same instance returns early.
            if (this == other)
            {
                return true;
            }

            if (other == null)
            {
                return false;
            }

            if (GetType() != other.GetType())
            {
                return false;
            }

            return Equals((Coordinate)other);
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="other">An object to compare with this object.</param>
        /// <returns>
        /// true if the current object is equal to the <paramref name="other"/> parameter; otherwise, false.
        /// </returns>
        public bool Equals(Coordinate other)
        {
            if (other == null)
            {
                return false;
            }

            // Only type and stored angles are compared, not the vector. The same direction in two
            // conventions is therefore unequal.
            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals(this._Type, other._Type))
                return false;
            if (!comparer.Equals(this._HorizontalAngle, other._HorizontalAngle))
                return false;
            if (!comparer.Equals(this._VerticalAngle, other._VerticalAngle))
                return false;

            return true;
        }

        /// <summary>
        /// Serves as a hash function for a particular type.
        /// </summary>
        /// <returns>
        /// A hash code for the current <see cref="T:System.Object"/>.
        /// </returns>
        /// <filterpriority>2</filterpriority>
        public override int GetHashCode()
        {
            // The hash is computed once from type and angles and then reused on every call.
            if (this._hashCodeCache.HasValue)
            {
                return this._hashCodeCache.Value;
            }
            this._hashCodeCache = HashCodeCreator.Create(
                    _Type.GetHashCode(),
                    _HorizontalAngle.GetHashCode(),
                    _VerticalAngle.GetHashCode()
                );
            return this._hashCodeCache.Value;
        }
        #endregion
    }
}
