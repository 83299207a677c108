/*
 * Does the same conversion as OrientTiltNadir, but tilt is measured from straight up (+Z), so the
 * Z terms carry the opposite sign. Orient and tilt are kept in degrees and serialized, and the
 * unit direction is derived from them and cached.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class OrientTiltZenith
    {
        #region Fields

        [DataMember(Name = "Orient")]
        private double _Orient;
        [DataMember(Name = "Tilt")]
        private double _Tilt;
        private Vector3 _Direction;

        #endregion

        public OrientTiltZenith() { }

        public OrientTiltZenith(double orient, double tilt)
        {
            _Orient = orient;
            _Tilt = tilt;
        }

        public OrientTiltZenith(Vector3 direction)
        {
            // Vertical and zero vectors have no heading: orient becomes 0, and tilt is 0 for up or
            // zero and 180 for down.
            if (direction.X.AlmostEquals(0) && direction.Y.AlmostEquals(0))
            {
                _Orient = 0;
                _Tilt = direction.Z >= 0 ? 0 : 180;
                return;
            }
            // For example, (1, 1, 0) gives orient atan2(1, 1) = 45 and tilt atan2(√2, 0) = 90, a
            // horizontal direction.
            _Orient = ValrefenUnitConversion.ToDegrees(Math.Atan2(direction.Y, direction.X));
            _Tilt = direction.IsZero() ? 0 : ValrefenUnitConversion.ToDegrees(Math.Atan2(Math.Sqrt(direction.X * direction.X + direction.Y * direction.Y), direction.Z));
        }

        public double Orient => _Orient;

        public double Tilt => _Tilt;

        public Vector3 Direction
        {
            get
            {
                // The input length is not kept, because the rebuilt vector is always unit length,
                // so (2, 0, 0) comes back as (1, 0, 0).
                if (_Direction == null)
                {
                    _Direction = new Vector3(Math.Cos(ValrefenUnitConversion.ToRadians(Orient)) * Math.Sin(ValrefenUnitConversion.ToRadians(Tilt)),
                                             Math.Sin(ValrefenUnitConversion.ToRadians(Orient)) * Math.Sin(ValrefenUnitConversion.ToRadians(Tilt)),
                                             Math.Cos(ValrefenUnitConversion.ToRadians(Tilt)));
                }
                return _Direction;
            }
        }

        public override string ToString()
        {
            return $"({Orient}, {Tilt})    {Direction}";
        }
    }
}
