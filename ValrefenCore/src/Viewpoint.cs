using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// This object represents a ContourD View's Navigation Settings (Camera Position, Focal Point, View Up Direction), Projection (Perspective or Parallel) and
    /// Clipping Settings (Near and Far Distances, Manual Clipping flags).
    /// </summary>
    /// <remarks>
    /// <para>
    /// PURPOSE: This object represents a set of settings to visualize <see cref="Scene3"/> objects. 
    /// View redering properties, distinct from the <see cref="Viewport"/> offset and size, are recorded
    /// in this object. The Camera components are stored in World Coordinate System.
    /// </para>
    /// <para>
    /// As this class is immutable, a number of properties can be altered using WithX methods that
    /// create a new Viewpoint object where said property has been changed. WithCamera is one
    /// such method.
    /// </para>
    /// </remarks>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class Viewpoint : IEquatable<Viewpoint>
    {
        #region Static Properties and Methods

        /// <summary>
        /// Validate clamps near clip distances to no less than 0.001 and far clip distances to no
        /// more than 1e9.
        /// </summary>
        private static readonly double MinimumClipDistanceNear = Math.Pow(10, -3);
        private static readonly double MaximumClipDistanceFar = Math.Pow(10, 9);
        private static readonly double DefaultClipDistanceNear = Math.Pow(10, -1);
        private static readonly double DefaultClipDistanceFar = Math.Pow(10, 5);
        /// <summary>
        /// log10(1e5 / 1e-1) = 6, the number of decades between the default near and far distances.
        /// PresetView centres this span on the scene's size.
        /// </summary>
        private static readonly double DefaultClipRangeExpontent = Math.Log10(DefaultClipDistanceFar / DefaultClipDistanceNear);

        // Vertical Field of View, in degrees
        private const double DefaultVerticalViewAngle = 45;

        // The distance from the walk plane to the camera.
        private const double DefaultWalkHeight = 5.5;

        /// <summary>
        /// WithOptimumClipDistances widens the measured range by these factors, for example near 10
        /// -&gt; 9.9 and far 100 -&gt; 110.
        /// </summary>
        private const double DefaultClipDistanceNearBufferFactor = 0.01; // one percent
        private const double DefaultClipDistanceFarBufferFactor = 0.1; // ten percent

        #endregion

        #region Constructors

        /// <summary>
        /// Uses an aspect ratio of 1 until the caller supplies the real viewport ratio.
        /// </summary>
        public Viewpoint() : this(new Camera(), 1) { }

        public Viewpoint(DefaultView view) : this(PresetView(view, 1, ViewProjection.Perspective)) { }

        public Viewpoint(double aspectRatio) : this(new Camera(), aspectRatio) { }

        public Viewpoint(ViewProjection projection, double aspectRatio) : this(new Camera(), projection, aspectRatio) { }

        public Viewpoint(Camera camera, double aspectRatio) : this(camera, ViewProjection.Perspective, aspectRatio) { }

        public Viewpoint(Camera camera, ViewProjection projection, double aspectRatio) : this(camera, projection, DefaultClipDistanceNear, DefaultClipDistanceFar, DefaultVerticalViewAngle, aspectRatio, DefaultWalkHeight) { }

        public Viewpoint(Camera camera, ViewProjection projection, double clipDistanceNear, double clipDistanceFar, double aspectRatio) : this(camera, projection, clipDistanceNear, clipDistanceFar, DefaultVerticalViewAngle, aspectRatio, DefaultWalkHeight) { }

        public Viewpoint(Camera camera, ViewProjection projection, double clipDistanceNear, double clipDistanceFar, double viewAngleVertical, double aspectRatio) : this(camera, projection, clipDistanceNear, clipDistanceFar, viewAngleVertical, aspectRatio, DefaultWalkHeight) { }

        /// <summary>
        /// Only five values are passed on, so the view angle and walk height fall back to their
        /// defaults, and the manual clipping flags start false.
        /// </summary>
        private Viewpoint(Viewpoint viewpoint) : this(viewpoint.Camera, viewpoint.Projection, viewpoint.ClipDistanceNear, viewpoint.ClipDistanceFar, viewpoint.AspectRatio) { }

        public Viewpoint(Camera camera, ViewProjection projection, double clipDistanceNear, double clipDistanceFar, double viewAngleVertical, double aspectRatio, double walkHeight)
        {
            _Camera = camera;
            _Projection = projection;
            _ClipDistanceNear = clipDistanceNear;
            _ClipDistanceFar = clipDistanceFar;
            _ViewAngleVertical = viewAngleVertical;
            _AspectRatio = aspectRatio;
            _WalkHeight = walkHeight;

            // Every public construction path ends here, so the clamping in Validate always
            // applies.
            Validate();
        }

        /// <summary>
        /// This is the only way fields change after construction. The clone is mutated before
        /// anyone else sees it, then revalidated. The Camera reference is shared, which is
        /// acceptable because Camera is immutable.
        /// </summary>
        private Viewpoint ShallowCopyWith(Action<Viewpoint> action)
        {
            Viewpoint copy = (Viewpoint)MemberwiseClone();
            copy._hashCodeCache = null;
            action.Invoke(copy);
            copy.Validate();
            return copy;
        }

        /// <summary>
        /// Ordering matters: near is raised first, far is capped next, and only then is far &lt;=
        /// near checked. For example, near 0 and far 0 become near 0.001 and far 1e5.
        /// </summary>
        private void Validate()
        {
            if (_AspectRatio <= 0) _AspectRatio = 1;

            if (_ClipDistanceNear < MinimumClipDistanceNear) _ClipDistanceNear = MinimumClipDistanceNear;
            if (_ClipDistanceFar > MaximumClipDistanceFar) _ClipDistanceFar = MaximumClipDistanceFar;
            // This does not use the near distance, so a near distance above 1e5 still leaves far
            // below near.
            if (_ClipDistanceFar <= _ClipDistanceNear) _ClipDistanceFar = DefaultClipDistanceFar;
        }

        #endregion

        /// <summary>
        /// This object specifies the Camera's navigation settings.
        /// </summary>
        /// <remarks>
        /// <para>
        /// The Camera's Position, Focal Point and View Up Direction properties
        /// set the view navigation settings.
        /// </para>
        /// <para>
        /// <see cref="Camera"/> manages the Camera's Position, Focal Point and View Up Direction properties
        /// <see cref="ClipDistanceNear"/> and <see cref="ClipDistanceFar"/> properties manage the Near and Far Clipping Distances as measured from the Camera's Position to the
        /// Near and Far Clipping "Planes."
        /// </para>
        /// </remarks>
        [DataMember(Name = "Camera")]
        private Camera _Camera;

        public Camera Camera => _Camera;

        /// <summary>
        /// WithX methods pass through ShallowCopyWith, so an out-of-range value is clamped on the
        /// copy rather than rejected.
        /// </summary>
        public Viewpoint WithCamera(Camera value) => ShallowCopyWith(copy => copy._Camera = value);

        /// <summary>
        /// The Projection Method, Perspective or Parallel (Orthogonal).
        /// </summary>
        [DataMember(Name = "Projection")]
        private ViewProjection _Projection;

        public ViewProjection Projection => _Projection;

        public Viewpoint WithProjection(ViewProjection value) => ShallowCopyWith(copy => copy._Projection = value);

        /// <summary>
        /// The distance, in the same units as the <see cref="Camera"/>, to the near clipping plane.
        /// </summary>
        [DataMember(Name = "ClipDistanceNear")]
        private double _ClipDistanceNear;

        public double ClipDistanceNear => _ClipDistanceNear;

        public Viewpoint WithClipDistanceNear(double value) => ShallowCopyWith(copy => copy._ClipDistanceNear = value);

        [DataMember(Name = "ClipDistanceFar")]
        private double _ClipDistanceFar;

        /// <summary>
        /// The distance, in the same units as the <see cref="Camera"/>, to the far clipping plane.
        /// </summary>
        public double ClipDistanceFar => _ClipDistanceFar;

        public Viewpoint WithClipDistanceFar(double value) => ShallowCopyWith(copy => copy._ClipDistanceFar = value);

        /// <summary>
        /// Flags whether the near clipping plane shall be free floating or calculated and set automatically.
        /// </summary>
        [DataMember(Name = "ManualClippingPlaneNear")]
        private bool _ManualClippingPlaneNear;

        public bool ManualClippingPlaneNear => _ManualClippingPlaneNear;

        public Viewpoint WithManualClippingPlaneNear(bool value) => ShallowCopyWith(copy => copy._ManualClippingPlaneNear = value);

        /// <summary>
        /// Flags whether the far clipping plane shall be free floating or calculated and set automatically.
        /// </summary>
        [DataMember(Name = "ManualClippingPlaneFar")]
        private bool _ManualClippingPlaneFar;

        public bool ManualClippingPlaneFar => _ManualClippingPlaneFar;

        public Viewpoint WithManualClippingPlaneFar(bool value) => ShallowCopyWith(copy => copy._ManualClippingPlaneFar = value);

        /// <summary>
        /// The vertical field of view angle of the Perspective Projection, in degrees.
        /// </summary>
        [DataMember(Name = "ViewAngleVertical")]
        private double _ViewAngleVertical;

        public double ViewAngleVertical => _ViewAngleVertical;

        public double ViewAngleHorizontal => CalculateViewAngleHorizontal(ViewAngleVertical, AspectRatio);

        public Viewpoint WithViewAngleVertical(double value) => ShallowCopyWith(copy => copy._ViewAngleVertical = value);

        /// <summary>
        /// Only the vertical angle is stored. The horizontal value is converted using the current
        /// aspect ratio, so a later WithAspectRatio changes ViewAngleHorizontal.
        /// </summary>
        public Viewpoint WithViewAngleHorizontal(double value) => ShallowCopyWith(copy => copy._ViewAngleVertical = CalculateViewAngleVertical(value, AspectRatio));


        /// <summary>
        /// Calculates the vertical view angle, in degrees, from a horizontal view angle and an aspect ratio.
        /// </summary>
        /// <param name="viewAngleHorizontal">View Angle Horizontal, in degrees</param>
        /// <param name="aspectRatio">Current View Aspect Ratio the View will be rendered in.</param>
        /// <returns></returns>
        public static double CalculateViewAngleVertical(double viewAngleHorizontal, double aspectRatio) => ValrefenUnitConversion.ToDegrees(2 * Math.Atan(Math.Tan(ValrefenUnitConversion.ToRadians(NumericExtensions.Bound(viewAngleHorizontal, 1, 179)) / 2) / aspectRatio));

        /// <summary>
        /// Calculates the horizontal view angle, in degrees, from a vertical view angle and an aspect ratio.
        /// </summary>
        /// <param name="viewAngleVertical">View Angle Vertical, in degrees</param>
        /// <param name="aspectRatio">Current View Aspect Ratio the View will be rendered in.</param>
        /// <returns></returns>
        public static double CalculateViewAngleHorizontal(double viewAngleVertical, double aspectRatio) => ValrefenUnitConversion.ToDegrees(2 * Math.Atan(aspectRatio * (Math.Tan(ValrefenUnitConversion.ToRadians(viewAngleVertical) / 2))));

        /// <summary>
        /// The aspect ratio of the View. This value is passed to the Viewpoint at construction time, but is managed
        /// by the Viewport Class. This ratio scales the horizontal view plane, but not the vertical, during perspective renderings.
        /// </summary>
        [DataMember(Name = "AspectRatio")]
        private double _AspectRatio;

        public double AspectRatio => _AspectRatio;

        public Viewpoint WithAspectRatio(double value) => ShallowCopyWith(copy => copy._AspectRatio = value);

        [DataMember(Name = "WalkHeight")]
        private double _WalkHeight;

        public double WalkHeight => _WalkHeight;

        public Viewpoint WithWalkHeight(double value) => ShallowCopyWith(copy => copy._WalkHeight = value);

        public Viewpoint ApplyWalkHeight() => ApplyWalkHeight(WalkHeight);

        /// <summary>
        /// Stores the height and flattens the camera in one copy, so the two values cannot
        /// disagree.
        /// </summary>
        public Viewpoint ApplyWalkHeight(double value) => ShallowCopyWith(copy =>
        {
            copy._WalkHeight = value;
            copy._Camera = Camera.ApplyWalkHeight(value);
        });

        #region Properties

        /// <summary>
        /// A quick method of telling whether the <see cref="Camera"/> can be trusted to have rational values.
        /// </summary>
        public bool IsValid => Camera.IsValid;

        /// <summary>
        /// Returns a copy of the Viewpoint with its Camera transformed.
        /// </summary>
        /// <param name="transformation">The Transformation to apply.</param>
        /// <returns></returns>
        public Viewpoint Transform(Transform3 transformation) => WithCamera(Camera.Transform(transformation));

        /// <summary>
        /// Sets the Projection Settings of the Viewpoint
        /// </summary>
        /// <param name="viewAngleVertical"></param>
        /// <param name="aspectRatio"></param>
        /// <param name="clipDistanceNear"></param>
        /// <param name="clipDistanceFar"></param>
        /// <returns></returns>
        public Viewpoint SetPerspective(double viewAngleVertical, double aspectRatio, double clipDistanceNear, double clipDistanceFar) => ShallowCopyWith(copy =>
        {
            // Validate runs afterwards, so these four values may still be clamped.
            copy._ViewAngleVertical = viewAngleVertical;
            copy._AspectRatio = aspectRatio;
            copy._ClipDistanceNear = clipDistanceNear;
            copy._ClipDistanceFar = clipDistanceFar;
        });

        /// <summary>
        /// Presets the view.
        /// </summary>
        /// <param name="view">The view preset to use.</param>
        /// <param name="viewport">The current Viewport</param>
        /// <returns>Viewpoint object, once this has been set up.</returns>
        /// <remarks>
        /// <para>
        /// This method is based upon Autocad 2013's preset views. It sets up a zoomed out view (specified in <see cref="Viewpoint.DefaultClipDistanceFar"/>).
        /// </para>
        /// </remarks>
        public Viewpoint PresetView(DefaultView view, Viewport viewport, AxisAlignedBoundingBox3 zoomBox, AxisAlignedBoundingBox3 clipBox, double padding) => PresetView(view, AspectRatio, Projection, viewport, zoomBox, clipBox, padding);

        public static Viewpoint PresetView(DefaultView view, double aspectRatio, ViewProjection projection) => PresetView(view, aspectRatio, projection, null, null, null, 0);

        /// <summary>
        /// Presets the view.
        /// </summary>
        /// <param name="view">The view preset to use.</param>
        /// <param name="viewport">The current Viewport</param>
        /// <returns>Viewpoint object, once this has been set up.</returns>
        /// <remarks>
        /// <para>
        /// This method is based upon Autocad 2013's preset views. It sets up a zoomed out view (specified in <see cref="Viewpoint.DefaultClipDistanceFar"/>).
        /// </para>
        /// </remarks>
        public static Viewpoint PresetView(DefaultView view, double aspectRatio, ViewProjection projection, Viewport viewport, AxisAlignedBoundingBox3 zoomBox, AxisAlignedBoundingBox3 clipBox, double padding)
        {
            // The clip range is centred on the decade of the box diagonal. With no box, a cube
            // from -1 to +1 is used.
            double clipBoxExponent = Math.Log10(ValrefenMath.CeilingMagnitude((clipBox ?? new AxisAlignedBoundingBox3(new Vector3(-1, -1, -1), new Vector3(+1, +1, +1))).Extents.Magnitude()));
            // The near and far distances sit 3 decades either side of that size. For example, an
            // exponent of 2 gives near 0.1 and far 1e5.
            double clipDistanceNear = Math.Pow(10, clipBoxExponent - (DefaultClipRangeExpontent / 2));
            double clipDistanceFar = Math.Pow(10, clipBoxExponent + (DefaultClipRangeExpontent / 2));
            // The camera sits on a unit-cube face, edge or corner direction and always looks at
            // the origin. Zooming afterwards moves it to the real scene.
            Vector3 cameraPosition = ViewCubeCameraPosition(view);
            Vector3 focalPoint = Vector3.Origin;

            Vector3 viewUpDirection = ViewUpDirection(view);
            // The double cross product removes the part of the requested up that lies along the
            // view. Up stays in the plane of view and requested up, and ends up perpendicular and
            // unit length.
            viewUpDirection = Vector3.CrossProduct(Vector3.CrossProduct(focalPoint - cameraPosition, viewUpDirection).Unit(), focalPoint - cameraPosition).Unit();
            var presetViewpoint = new Viewpoint(new Camera(cameraPosition, focalPoint, viewUpDirection), projection, clipDistanceNear, clipDistanceFar, aspectRatio);

            // Zoom runs first because the optimum clip distances depend on the camera position
            // that zooming produces.
            if (viewport != null && zoomBox != null) presetViewpoint = presetViewpoint.ZoomExtents(viewport, zoomBox.Nodes(), padding, DefaultView.AboveSouthWest);
            if (clipBox != null) presetViewpoint = presetViewpoint.WithOptimumClipDistances(clipBox, true, true);

            return presetViewpoint;
        }

        /// <summary>
        /// The flags may be combined. If opposite flags are both set, the later check wins, for
        /// example West over East.
        /// </summary>
        private static Vector3 ViewCubeCameraPosition(DefaultView view)
        {
            // Like Autocad :)
            double x = 0, y = 0, z = 0;
            if (view.HasFlag(DefaultView.Above)) z = 1;
            if (view.HasFlag(DefaultView.Below)) z = -1;
            if (view.HasFlag(DefaultView.North)) y = +1;
            if (view.HasFlag(DefaultView.South)) y = -1;
            if (view.HasFlag(DefaultView.East)) x = +1;
            if (view.HasFlag(DefaultView.West)) x = -1;
            return new Vector3(x, y, z);
        }

        private static Vector3 BoundingBoxCameraPosition(DefaultView view, AxisAlignedBoundingBox3 box)
        {
            var extents = box.Extents;
            double x = 0, y = 0, z = 0;
            if (view.HasFlag(DefaultView.Above)) z = extents.Z;
            if (view.HasFlag(DefaultView.Below)) z = -extents.Z;
            if (view.HasFlag(DefaultView.North)) y = +extents.Y;
            if (view.HasFlag(DefaultView.South)) y = -extents.Y;
            if (view.HasFlag(DefaultView.East)) x = +extents.X;
            if (view.HasFlag(DefaultView.West)) x = -extents.X;
            return new Vector3(x, y, z);
        }

        /// <summary>
        /// Pure top and bottom views look along Z, where a Z-up would be parallel to the view. They
        /// use ±Y instead, and combined views keep Z-up.
        /// </summary>
        private static Vector3 ViewUpDirection(DefaultView view)
        {
            return view switch
            {
                DefaultView.Above => Vector3.UnitY, // Special case, Autodesk
                DefaultView.Below => -Vector3.UnitY, // Special case, Autodesk
                _ => Vector3.UnitZ,
            };
        }

        #endregion

        #region Properties

        /// <summary>
        /// Calculates the smallest area aligned with the <see cref="Camera"/> that encompases the supplied collection of nodes in 3D space.
        /// </summary>
        /// <param name="nodes"></param>
        /// <param name="padding">The padding, in pixels.</param>
        /// <param name="viewIfInvalid"></param>
        /// <returns></returns>
        public Viewpoint ZoomExtents(Viewport viewport, System.Collections.Generic.IEnumerable<Vector3> nodes, double padding, DefaultView viewIfInvalid = DefaultView.AboveSouthWest)
        {
            // An invalid camera has no usable direction to refine, so it falls back to a preset
            // view fitted to the nodes' bounding box.
            if (Camera.IsValid)
                return ZoomExtents(viewport, nodes, padding, 50);
            else
            {
                // Overview Mode
                AxisAlignedBoundingBox3 boundingBox = new AxisAlignedBoundingBox3(nodes);
                return PresetView(viewIfInvalid, viewport, boundingBox, boundingBox, padding);
            }
        }

        /// <summary>
        /// This is an iterative fit in screen pixels. Some iterations pan the camera to centre the
        /// projected nodes, and the others bisect the camera distance so the nodes fill the padded
        /// viewport.
        /// </summary>
        public Viewpoint ZoomExtents(Viewport viewport, System.Collections.Generic.IEnumerable<Vector3> nodes, double padding, int maxIterations)
        {
            var viewpoint = this;
            Vector3 oldCameraPosition = viewpoint.Camera.Position;
            Vector3 oldFocalPoint = viewpoint.Camera.FocalPoint;

            // Recenter the "scene" on the bounding box around the supplied nodes
            AxisAlignedBoundingBox3 boundingBox = new AxisAlignedBoundingBox3(nodes);
            // Shifts the focal point and camera together so the focal point lands on the box
            // centre, keeping the view direction.
            Vector3 center = boundingBox.Center - oldFocalPoint;
            oldFocalPoint += center;
            oldCameraPosition += center;
            // Get the maximum distance contained by the box (returns 0 if the box is empty)
            double length = boundingBox.Extents.Magnitude();
            // A zero diagonal, such as a single point or an empty set, has nothing to fit, so the
            // viewpoint is returned unchanged.
            if (length == 0) return viewpoint;

            // Get the Initial Cmera Vector
            Vector3 cameraVector;
            cameraVector = oldFocalPoint - oldCameraPosition;
            // Starting distance is |(2L, 2L, 2L)| = 2·√3·L ≈ 3.46·L for a box diagonal L. This
            // gives the bisection an upper bound where the box should fit.
            cameraVector = cameraVector.Unit() * (new Vector3(length, length, length) * 2.0).Magnitude();
            oldCameraPosition = oldFocalPoint - cameraVector;
            cameraVector = oldFocalPoint - oldCameraPosition;

            int gotMatches = 0;
            int adjustDistance = 0;
            double lowDistance = 0;
            double highDistance = 0;
            double cameraDistance = 0;

            // main loop
            for (int i = 1; i <= maxIterations; i++)
            {
                // The nodes are reprojected with the current viewpoint on every pass, so each step
                // reacts to the previous one.
                var matrix = Transform3.CalculateViewProjectionMatrix(viewport, viewpoint, Vector2.Origin);
                var extents = Vector2.CalculateExtents(from node in nodes select viewport.CalculateViewportPosition(node, matrix));
                var topLeft = extents.Item1.Round(0);
                var bottomRight = extents.Item2.Round(0);
                var size = new Vector2(Math.Round(bottomRight.X - topLeft.X, 0), Math.Round(bottomRight.Y - topLeft.Y, 0));

                // Calculate the dimensions.
                double leftOffset = topLeft.X - (viewport.Origin.X + padding);
                double topOffset = topLeft.Y - (viewport.Origin.Y + padding);
                double rightOffset = (viewport.Origin.X + viewport.Size.X - padding) - bottomRight.X;
                double bottomOffset = (viewport.Origin.Y + viewport.Size.Y - padding) - bottomRight.Y;
                double horizontalDifference = leftOffset - rightOffset;
                double verticalDifference = bottomOffset - topOffset;

                // allow a little tolerance
                // break out when we get very close...
                if (i > 2 && Math.Abs(horizontalDifference) <= 1 && Math.Abs(verticalDifference) <= 1 && ((Math.Abs(leftOffset) <= 1 && Math.Abs(rightOffset) <= 1) || (Math.Abs(bottomOffset) <= 1 && Math.Abs(topOffset) <= 1)))
                    break;

                // we don't want to get TOO close to the boundaries
                // because once we get within 20 pixels, we do "point adjust adjustmens"
                // we want to make sure that these adjustments don't cause us to go too far outside
                // the "target window"
                // therefore I'm putting targets in place
                bool approachingTarget = false;
                // When the projection is within 10 pixels of filling the viewport but still
                // off-centre, panning is forced so the fit does not push nodes outside.
                if (size.X <= viewport.Size.X && size.Y <= viewport.Size.Y)
                {
                    if (horizontalDifference != 0 && viewport.Size.X - size.X <= 10)
                        approachingTarget = true;
                    if (verticalDifference != 0 && viewport.Size.Y - size.Y <= 10)
                        approachingTarget = true;
                }

                // Even passes, the last two passes and near-target passes pan, while the remaining
                // odd passes adjust distance.
                if (((i % 2 == 0 || i >= (maxIterations - 2))) || approachingTarget)
                {
                    gotMatches++;

                    Vector3 lateralVector = cameraVector.Cross(viewpoint.Camera.ViewUpDirection).Unit();
                    Vector3 verticalVector = viewpoint.Camera.ViewUpDirection.Unit();

                    // now, multiply the current direction vector by the ratio of width or height 
                    // this is the amount by which we need to lengthen (or shorten) it

                    double ratio = 0;
                    // World units per pixel, used to turn pixel offsets into a world-space shift.
                    // An empty projection leaves the ratio at 0, so no pan happens.
                    if (size.Magnitude() > 0)
                        ratio = length / size.Magnitude();

                    // Damping: an offset of 0 px divides by 8, 100 px divides by 5, and 200 px or
                    // more divides by 2. Large errors therefore move faster and small ones settle
                    // gently.
                    double maximumAdjustmentRatio = 8 - 6 * NumericExtensions.Bound(Math.Max(Math.Abs(horizontalDifference), Math.Abs(verticalDifference)) / 200, 0, 1);

                    var adjustVector = ((lateralVector * horizontalDifference) + (verticalVector * verticalDifference)) * ratio / maximumAdjustmentRatio;

                    oldFocalPoint = oldFocalPoint + adjustVector;
                    oldCameraPosition = oldCameraPosition + adjustVector;
                }
                else
                {
                    adjustDistance++;

                    // The first bisection searches between 0 and the current distance, starting at
                    // half.
                    if (cameraDistance == 0)
                    {
                        lowDistance = 0;
                        highDistance = cameraVector.Magnitude();

                        cameraDistance = (highDistance + lowDistance) / 2;
                    }
                    else
                    {
                        var viewportSize = viewport.Size - (padding * 2);

                        // If it is too large the camera is too close, so the current distance
                        // becomes the lower bound. If it is too small the current distance becomes
                        // the upper bound. An exact fit leaves both bounds unchanged.
                        if (size.X > viewportSize.X || size.Y > viewportSize.Y)
                            lowDistance = cameraVector.Magnitude();
                        else if (size.X < viewportSize.X || size.Y < viewportSize.Y)
                            highDistance = cameraVector.Magnitude();

                        cameraDistance = (highDistance + lowDistance) / 2;
                    }

                    cameraVector = cameraVector.Unit() * cameraDistance;
                    oldCameraPosition = oldFocalPoint - cameraVector;
                }

                // Revise the Viewpoint with the adjusted camera.
                viewpoint = viewpoint.WithCamera(new Camera(oldCameraPosition, oldFocalPoint, viewpoint.Camera.ViewUpDirection));
            }

            return viewpoint;
        }

        /// <summary>
        /// Distances are measured along the view axis from the camera to the eight box corners.
        /// </summary>
        public Viewpoint WithOptimumClipDistances(AxisAlignedBoundingBox3 box, bool optimizeClipDistanceNear, bool optimizeClipDistanceFar)
        {
            if (optimizeClipDistanceNear || optimizeClipDistanceFar)
            {
                // Measure the box's nodes along the view direction, then add buffers
                var viewVector = Camera.ViewDirection.Unit();
                var distances = from n in box.Nodes()
                                select Vector3.DotProduct(viewVector, (n - Camera.Position));
                // A corner behind the camera gives a negative near distance, which is replaced by
                // the default below.
                double near = distances.Min();
                double far = distances.Max();
                near -= near * DefaultClipDistanceNearBufferFactor;
                far += far * DefaultClipDistanceFarBufferFactor;

                if (near <= 0) near = DefaultClipDistanceNear;
                if (far <= 0) far = DefaultClipDistanceFar;

                // Both ends are always computed. A side that is not optimised simply keeps its
                // current value.
                if (!optimizeClipDistanceNear) near = ClipDistanceNear;
                if (!optimizeClipDistanceFar) far = ClipDistanceFar;

                return ShallowCopyWith(copy =>
                {
                    copy._ClipDistanceNear = near;
                    copy._ClipDistanceFar = far;
                });
            }

            return this;
        }

        /// <summary>
        /// The angle-based perspective frustum is built whatever the Projection setting is.
        /// </summary>
        public SurfaceMesh3 ViewFrustum()
        {
            Vector3 viewDirection = Camera.ViewDirection.Unit();
            Vector3 viewUp = Camera.ViewUpDirection.Unit();
            Vector3 viewRight = Camera.ViewRightDirection.Unit();

            Vector3 nearCenter = Camera.Position + (viewDirection * ClipDistanceNear);
            Vector3 farCenter = Camera.Position + (viewDirection * ClipDistanceFar);

            // Half height equals distance times tan(half angle). For example, 45 degrees at
            // distance 1 gives 0.414.
            double heightNear = ClipDistanceNear * Math.Tan(0.5 * ValrefenUnitConversion.ToRadians(ViewAngleVertical)); // Oposite / 0.5 Tangent -> Radius
            double yMinNear = -heightNear;
            // Half widths scale the half heights by the aspect ratio.
            double xMinNear = yMinNear * AspectRatio;
            double yMaxNear = heightNear;
            double xMaxNear = yMaxNear * AspectRatio;

            double heightFar = ClipDistanceFar * Math.Tan(0.5 * ValrefenUnitConversion.ToRadians(ViewAngleVertical)); // Oposite / 0.5 Tangent -> Radius
            double yMinFar = -heightFar;
            double xMinFar = yMinFar * AspectRatio;
            double yMaxFar = heightFar;
            double xMaxFar = yMaxFar * AspectRatio;

            /// Compute Near Corners
            Vector3 topLeftNear = (nearCenter + (viewUp * yMinNear) + (viewRight * xMinNear));
            Vector3 topRightNear = (nearCenter + (viewUp * yMinNear) + (viewRight * xMaxNear));
            Vector3 bottomLeftNear = (nearCenter + (viewUp * yMaxNear) + (viewRight * xMaxNear));
            Vector3 bottomRightNear = (nearCenter + (viewUp * yMaxNear) + (viewRight * xMinNear));

            /// Comute Far Corners
            Vector3 topLeftFar = (farCenter + (viewUp * yMinFar) + (viewRight * xMinFar));
            Vector3 topRightFar = (farCenter + (viewUp * yMaxFar) + (viewRight * xMinFar));
            Vector3 bottomLeftFar = (farCenter + (viewUp * yMaxFar) + (viewRight * xMaxFar));
            Vector3 bottomRightFar = (farCenter + (viewUp * yMinFar) + (viewRight * xMaxFar));

            // CreateCuboid receives the corners in exactly this order, so reordering or renaming
            // the corners changes the mesh.
            return SurfaceMesh3.CreateCuboid(new Vector3[]
            {
                topLeftNear,
                topRightNear,
                bottomLeftNear,
                bottomRightNear,
                topLeftFar,
                topRightFar,
                bottomLeftFar,
                bottomRightFar
            });
        }

        #endregion

        #region Operators

        #endregion

        #region Override Methods

        public override string ToString()
        {
            return $"{Camera}, {Projection}, Clip({ClipDistanceNear}, {ClipDistanceFar}), {ViewAngleVertical} deg, {AspectRatio} aspect ratio";
        }

        public override bool Equals(object other)
        {
            if (ReferenceEquals(this, other))
                return true;

            if (other is null)
                return false;

            if (GetType() != other.GetType())
                return false;

            return Equals((Viewpoint)other);
        }

        public bool Equals(Viewpoint other)
        {
            if (other is null)
                return false;

            // Every stored field takes part, including the manual clipping flags and walk height,
            // which ToString omits.
            MemberwiseSingleObjectComparer comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_Camera, other._Camera)) return false;
            if (!comparer.Equals(_Projection, other._Projection)) return false;
            if (!comparer.Equals(_ClipDistanceNear, other._ClipDistanceNear)) return false;
            if (!comparer.Equals(_ClipDistanceFar, other._ClipDistanceFar)) return false;
            if (!comparer.Equals(_ManualClippingPlaneNear, other._ManualClippingPlaneNear)) return false;
            if (!comparer.Equals(_ManualClippingPlaneFar, other._ManualClippingPlaneFar)) return false;
            if (!comparer.Equals(_ViewAngleVertical, other._ViewAngleVertical)) return false;
            if (!comparer.Equals(_AspectRatio, other._AspectRatio)) return false;
            if (!comparer.Equals(_WalkHeight, other._WalkHeight)) return false;
            return true;
        }

        private int? _hashCodeCache = null;
        public override int GetHashCode() => _hashCodeCache ?? (_hashCodeCache = HashCodeCreator.Create(
            _Camera?.GetHashCode() ?? 0, 
            _Projection.GetHashCode(), 
            _ClipDistanceNear.GetHashCode(), 
            _ClipDistanceFar.GetHashCode(),
            _ManualClippingPlaneNear.GetHashCode(),
            _ManualClippingPlaneFar.GetHashCode(),
            _ViewAngleVertical.GetHashCode(),
            _AspectRatio.GetHashCode(),
            _WalkHeight.GetHashCode())).Value;

        #endregion
    }
}
