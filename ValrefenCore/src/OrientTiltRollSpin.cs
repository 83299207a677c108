/*
 * Holds four rotation angles in radians and builds the matching Transform3 from them once, on
 * first access, caching it. The angles can't change afterwards, so the cached transform always
 * matches them, and ToString reports them in degrees.
 */
using System.ComponentModel;

namespace Valrefen.Core
{
    [ImmutableObject(true)]
    public class OrientTiltRollSpin
    {
        #region Fields

        private Transform3 _Transform;

        #endregion

        public OrientTiltRollSpin()
            : this(0, 0)
        { }

        public OrientTiltRollSpin(double orientRadians)
            : this(orientRadians, 0)
        { }

        public OrientTiltRollSpin(double orientRadians, double tiltRadians)
            : this(orientRadians, tiltRadians, 0, 0)
        { }

        public OrientTiltRollSpin(double orientRadians, double tiltRadians, double rollRadians, double spinRadians)
        {
            Orient = orientRadians;
            Tilt = tiltRadians;
            Roll = rollRadians;
            Spin = spinRadians;
        }

        /// <summary>
        /// OrientTiltNadir stores degrees, so both angles are converted to radians here, and roll
        /// and spin start at 0.
        /// </summary>
        public OrientTiltRollSpin(OrientTiltNadir orientTilt)
            : this(ValrefenUnitConversion.ToRadians(orientTilt.Orient), ValrefenUnitConversion.ToRadians(orientTilt.Tilt))
        { }

        public double Orient { get; }

        public double Tilt { get; }

        public double Roll { get; }

        public double Spin { get; }

        public Transform3 Transform => _Transform ?? (_Transform = Transform3.CreateRotation(Orient, Tilt, Roll, Spin));

        public override string ToString()
        {
            // Each angle is shown in degrees to three decimals, so an orient of π/2 prints as
            // 90.000.
            return $"({ValrefenUnitConversion.ToDegrees(Orient):0.000}, {ValrefenUnitConversion.ToDegrees(Tilt):0.000}, {ValrefenUnitConversion.ToDegrees(Roll):0.000}, {ValrefenUnitConversion.ToDegrees(Spin):0.000})";
        }
    }
}
