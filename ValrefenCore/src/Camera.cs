using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// A class representing the Camera information in World Coordinates.
    /// </summary>
    /// <remarks>
    /// <para>
    /// PURPOSE: ContourD uses a right-handed OpenGL like coordinate systems internally
    /// with Z-up coordinates as opposed to OpenGL's default Y-up. These objects
    /// also represent the Camera in this system. Camera and Viewpoint are similar, but
    /// Camera was created when I had to keep track of cameras across mirroring and flipping
    /// so I needed a stripped down Viewpoint class. I have since made the Viewpoint class
    /// immutable, so Camera mostly vestigial at this point.
    /// </para>
    /// <para>
    /// As this class is immutable, transformations like scaling, translating and rotating and 
    /// arithmetic-like methods like cross and dot products result in a new camera being created.
    /// </para>
    /// </remarks>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class Camera : IEquatable<Camera>
    {
        #region Static Methods and Properties

        #endregion

        #region Constructors

        /// <summary>
        /// Default Constructor.
        /// </summary>
        /// <remarks>
        /// <para>
        /// This constructor builds a "Preset View Above"
        /// </para>
        /// </remarks>
        public Camera()
            : this(Vector3.UnitZ, Vector3.Origin, Vector3.UnitY)
        {
        }

        /// <summary>
        /// Constructor to get a Camera with a different View Direction.
        /// </summary>
        public Camera(Vector3 viewDirection)
        {
            // The default camera looks from +Z down to the origin with Y up, so its view direction
            // is -Z at length 1. Rotating it onto the requested direction carries the position and
            // up vector along with it.
            Camera oldCamera = new Camera();
            Transform3 t = Transform3.CreateRotation(oldCamera.ViewDirection, viewDirection);
            var newCamera = oldCamera.Transform(t);

            _Position = newCamera.Position;
            _FocalPoint = newCamera.FocalPoint;

            // A vertical view makes Z-up parallel to the view direction, so up becomes +Y when
            // looking down (Z = -1) and -Y when looking up (Z = +1). The rotation keeps the view
            // direction at length 1, so comparing Z with 1 is meaningful.
            if (NumericExtensions.AlmostEquals(Math.Abs(newCamera.ViewDirection.Z), 1)) // New View Direction is vertical, set Up to South or North.
                _ViewUpDirection = -Vector3.UnitY * Math.Sign(newCamera.ViewDirection.Z);
            else if (NumericExtensions.AlmostEquals(newCamera.ViewDirection.Z, 0)) // New View Direction is horizontal, Z-Up is acceptable.
                _ViewUpDirection = Vector3.UnitZ;
            else
                _ViewUpDirection = newCamera.ViewUpDirection;
        }

        /// <summary>
        /// Constructor taking Positions and a View Up Direction.
        /// </summary>
        /// <param name="position">The position.</param>
        /// <param name="focalPoint">The focal point.</param>
        public Camera(Vector3 position, Vector3 focalPoint, Vector3 viewUpDirection)
        {
            // Values are stored as given. Up is neither normalised nor made perpendicular to the
            // view here, and degenerate input is only reported later by IsValid.
            _Position = position;
            _FocalPoint = focalPoint;
            _ViewUpDirection = viewUpDirection;
        }

        #endregion

        #region Properties

        /// <summary>
        /// The Camera's Position in World Coordinates.
        /// </summary>
        [DataMember(Name = "Position")]
        private Vector3 _Position;

        /// <summary>
        /// There are no setters. Each WithX method builds a new Camera from the other two current
        /// values.
        /// </summary>
        public Vector3 Position => _Position;

        public Camera WithPosition(Vector3 value) => new Camera(value, FocalPoint, ViewUpDirection);

        /// <summary>
        /// The Camera's Focal Point in World Coordinates. The center of rotation.
        /// </summary>
        [DataMember(Name = "FocalPoint")]
        private Vector3 _FocalPoint;

        public Vector3 FocalPoint => _FocalPoint;

        public Camera WithFocalPoint(Vector3 value) => new Camera(Position, value, ViewUpDirection);

        /// <summary>
        /// The Camera's View Up Direction. The Up direction is always 90 degrees
        /// Counter-Clockwise from the view plane.
        /// </summary>
        [DataMember(Name = "ViewUpDirection")]
        private Vector3 _ViewUpDirection;

        public Vector3 ViewUpDirection => _ViewUpDirection;

        public Camera WithViewUpDirection(Vector3 value) => new Camera(Position, FocalPoint, value);

        ///// <summary>
        ///// A vector representing the view direction, from the Camera.Position to the Camera.FocalPoint as a convenience.
        ///// </summary>
        public Vector3 ViewDirection => FocalPoint - Position;

        ///// <summary>
        ///// A vector representing the view right, or the view plane's X direction.
        ///// </summary>
        public Vector3 ViewRightDirection => ViewDirection.Cross(ViewUpDirection).Unit();

        /// <summary>
        /// The distance the camera is from the focal point. This is the magnitude of the ViewDirection.
        /// </summary>
        public double FocalDistance => ViewDirection.Magnitude();

        /// <summary>
        /// Tells whether all the cameras's properties have rational values.
        /// </summary>
        public bool IsValid
        {
            // Reports, rather than prevents, a zero focal distance or a zero up vector. The
            // constructors accept both.
            get
            {
                // Check all properties
                if (Position == null) return false;
                if (FocalPoint == null) return false;
                if (ViewUpDirection == null) return false;

                // Check for Degenrate Cases
                if (NumericExtensions.AlmostEquals(FocalDistance, 0)) return false;
                if (NumericExtensions.AlmostEquals(ViewUpDirection.Magnitude(), 0)) return false;

                return true;
            }
        }

        #endregion

        #region Operators

        /// <summary>
        /// Returns a transformed copy of the Camera
        /// </summary>
        /// <param name="transformation">Transform3 -> The Transformation to apply.</param>
        /// <returns>Camera</returns>
        public Camera Transform(Transform3 transformation)
        {
            // Both points go through the plain Transform, while the up vector uses the overload
            // with two extra flags.
            return new Camera(Position.Transform(transformation), FocalPoint.Transform(transformation), ViewUpDirection.Transform(transformation, true, false));
        }

        /// <summary>
        /// Placing both points at the same Z makes the view horizontal, so Z-up is always
        /// perpendicular to it. Walking therefore discards any pitch and roll.
        /// </summary>
        public Camera ApplyWalkHeight(double value) => new Camera(Position.WithZ(value), FocalPoint.WithZ(value), Vector3.UnitZ);

        #endregion

        #region Override Methods

        public override string ToString() => $"P:{Position}, F:{FocalPoint}, Up:{ViewUpDirection}";

        public override bool Equals(object other)
        {
            if (ReferenceEquals(this, other))
                return true;

            if (other is null)
                return false;

            if (GetType() != other.GetType())
                return false;

            return Equals((Camera)other);
        }

        public bool Equals(Camera other)
        {
            if (other is null)
                return false;

            // Compares the three stored vectors member by member. Derived values such as
            // ViewDirection follow from them.
            MemberwiseSingleObjectComparer comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_Position, other._Position)) return false;
            if (!comparer.Equals(_FocalPoint, other._FocalPoint)) return false;
            if (!comparer.Equals(_ViewUpDirection, other._ViewUpDirection)) return false;
            return true;
        }

        private int? _hashCodeCache = null;
        /// <summary>
        /// Cached on first use. This relies on the three fields never changing after construction.
        /// </summary>
        public override int GetHashCode() => _hashCodeCache ?? (_hashCodeCache = HashCodeCreator.Create(_Position?.GetHashCode() ?? 0, _FocalPoint?.GetHashCode() ?? 0, _ViewUpDirection?.GetHashCode() ?? 0)).Value;

        #endregion
    }
}
