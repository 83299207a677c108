using System.ComponentModel;

// ReSharper disable LoopCanBeConvertedToQuery

namespace Valrefen.Core
{
    /// <summary>
    /// Box of given Size centred on the origin before Transform is applied; derived points and the
    /// mesh are cached on first read.
    /// </summary>
    [ImmutableObject(true)]
    public class OrientedBoundingBox
    {
        #region Fields

        private Vector3 _Center;
        private Vector3 _CenterPlusX;
        private Vector3 _CenterMinusX;
        private Vector3 _CenterPlusY;
        private Vector3 _CenterMinusY;
        private Vector3 _CenterPlusZ;
        private Vector3 _CenterMinusZ;
        private SurfaceMesh3 _Geometry;

        #endregion

        #region Constructors

        /// <summary>
        /// Leaves Size default and Transform null, so reading any derived point or Geometry would
        /// dereference a null transform.
        /// </summary>
        public OrientedBoundingBox() { }

        public OrientedBoundingBox(Vector3 size, Transform3 transform)
        {
            Size = size;
            Transform = transform;
        }

        /// <summary>
        /// Only the box extents are used; its position is discarded, so the transform alone must
        /// place the box.
        /// </summary>
        public OrientedBoundingBox(AxisAlignedBoundingBox3 box, Transform3 transform)
            : this(box.Extents, transform)
        { }

        #endregion

        #region Properties

        /// <summary>
        /// The size of the OBB in the x, y, and z directions prior to being transformed
        /// </summary>
        public Vector3 Size { get; }

        public Transform3 Transform { get; }

        /// <summary>
        /// The center of the OBB after the transform operation has been applied to it
        /// </summary>
        public Vector3 Center => _Center ?? (_Center = Transform.Transform(Vector3.Origin));

        /// <summary>
        /// Face centre on the local +X side, half the size from the centre before transforming; for
        /// Size.X 4 the local point is (2, 0, 0).
        /// </summary>
        public Vector3 CenterPlusX =>
            _CenterPlusX ?? (_CenterPlusX = Transform.Transform(new Vector3(Size.X / 2, 0, 0)));

        public Vector3 CenterMinusX =>
            _CenterMinusX ?? (_CenterMinusX = Transform.Transform(new Vector3(-Size.X / 2, 0, 0)));

        public Vector3 CenterPlusY =>
            _CenterPlusY ?? (_CenterPlusY = Transform.Transform(new Vector3(0, Size.Y / 2, 0)));

        public Vector3 CenterMinusY =>
            _CenterMinusY ?? (_CenterMinusY = Transform.Transform(new Vector3(0, -Size.Y / 2, 0)));

        public Vector3 CenterPlusZ =>
            _CenterPlusZ ?? (_CenterPlusZ = Transform.Transform(new Vector3(0, 0, Size.Z / 2)));

        public Vector3 CenterMinusZ =>
            _CenterMinusZ ?? (_CenterMinusZ = Transform.Transform(new Vector3(0, 0, -Size.Z / 2)));

        /// <summary>
        /// The bounding box represented as geometry (Simple transformed cuboid mesh)
        /// </summary>
        public SurfaceMesh3 Geometry => _Geometry ?? (_Geometry = SurfaceMesh3.CreateCuboid(Size, Vector3.Origin).Transform(Transform));

        #endregion
    }
}
