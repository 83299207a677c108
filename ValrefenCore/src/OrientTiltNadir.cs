/*
 * Converts between a direction vector and a pair of angles in degrees: an orientation around Z
 * measured from +X, and a tilt measured from straight down (-Z). Only the two angles are
 * serialized, and the unit direction is rebuilt from them on first read.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class OrientTiltNadir
    {
        #region Fields

        [DataMember(Name = "Orient")]
        private double _Orient;
        [DataMember(Name = "Tilt")]
        private double _Tilt;
        /// <summary>
        /// Not a data member, so it stays null after deserialization and Direction recomputes it.
        /// </summary>
        private Vector3 _Direction;

        #endregion

        public OrientTiltNadir() { }

        public OrientTiltNadir(double orient, double tilt)
        {
            _Orient = orient;
            _Tilt = tilt;
        }

        public OrientTiltNadir(Vector3 direction)
        {
            // A vertical or zero vector has no heading, so orient is fixed at 0; pointing down, or
            // a zero vector, gives tilt 0, and pointing up gives 180.
            if (direction.X.AlmostEquals(0) && direction.Y.AlmostEquals(0))
            {
                _Orient = 0;
                _Tilt = direction.Z <= 0 ? 0 : 180;
                return;
            }
            _Orient = ValrefenUnitConversion.ToDegrees(Math.Atan2(direction.Y, direction.X));
            _Tilt = direction.IsZero() ? 0 : ValrefenUnitConversion.ToDegrees(Math.Atan2(Math.Sqrt(direction.X * direction.X + direction.Y * direction.Y), -direction.Z));
        }

        public double Orient => _Orient;

        public double Tilt => _Tilt;

        public Vector3 Direction => _Direction ?? (_Direction = new Vector3(Math.Cos(ValrefenUnitConversion.ToRadians(Orient)) * Math.Sin(ValrefenUnitConversion.ToRadians(Tilt)),
                                                                    Math.Sin(ValrefenUnitConversion.ToRadians(Orient)) * Math.Sin(ValrefenUnitConversion.ToRadians(Tilt)),
                                                                    -Math.Cos(ValrefenUnitConversion.ToRadians(Tilt))));

        public override string ToString()
        {
            return $"({Orient}, {Tilt})    {Direction}";
        }
    }
}
