/*
 * Maps each direction to CylindricalResolution perpendicular vectors, reading that shared mutable
 * static lazily when the result is enumerated.
 */
using System.Collections.Generic;
using System.Linq;

namespace Valrefen.Core.CalcPoints
{
	public static class CylindricalIlluminanceUtilities
	{
		public static int CylindricalResolution = 4;

		public static IEnumerable<IEnumerable<Vector3>> MeasurementDirections(this IEnumerable<Vector3> Directions)
		{
			return Directions.Select(
				x => x.CreatePerpendicularVectors(CylindricalResolution, false)
			);
		}
	}
}
