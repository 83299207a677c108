/*
 * Identifies calculation-points family kinds by explicit integer values, so the number written
 * beside each member, not its position in the list, decides its value; moving or inserting members
 * changes no existing value.
 */
using System;

namespace Valrefen.Revit {
	public enum CalcPointsFamilyKind {
		None = 0,
		LevelHostedMainNoParameters = 1,
		FaceHostedMainNoParameters = 2,
		LevelHostedMain = 3,
		FaceHostedMain = 4,
		Illuminance = 5,
		Exitance = 6,
		Luminance = 7,
		UnifiedGlareRating = 8,
		DaylightFactor = 9,
		// Obsolete families
		ObsoleteFaceBasedIlluminance2014 = 10,
		ObsoleteFaceBasedIlluminance2015 = 11,
		ObsoleteFaceBasedIlluminance2016 = 12,
		Horticulture = 13,
		CylindricalIlluminance = 14,
		CylindricalIlluminanceToIlluminance = 15,
		ResultShape = 16,
		ResultValue = 17,

		/// <summary>
		/// The only negative member. The others span 0 to 38 with no member at 25 or 29, so the
		/// values are not contiguous.
		/// </summary>
		ObsoleteFaceBasedIlluminanceByYear = -1,
		CalcPointsAverageResultsFamily = 18,
		CalcPointsCalculationPointsFamily = 19,
		CalcPointsMaximumResultsFamily = 20,
		CalcPointsMinimumResultsFamily = 21,
		CalcPointsResultsFamily = 22,
		CalcPointsUniformityResultsFamily = 23,
		CalculationPointsCountFamily = 24,
		FaceHostedOrigin = 26,
		HiddenCalcPointsCalculationPointsFamily = 27,
		HiddenCalcPointsResultsFamily = 28,
		LineGridUserDefinedByOrigin = 30,
		LineGridUserDefinedByOriginWithDescription = 31,
		MergeAverageResultsFamily = 32,
		MergeMaximumResultsFamily = 33,
		MergeMinimumResultsFamily = 34,
		PlanarGrid = 35,
		PlanarGridWithDescription = 36,
		PlanarGridWithMeter = 37,
		ProFileGrid = 38,
	};
}
