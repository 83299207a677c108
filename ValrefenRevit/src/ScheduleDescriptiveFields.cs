/*
 * Flags stored in a ulong in which None is 1, not 0. None is therefore a real bit that combines
 * with the others, HasFlag(None) is true only when that bit is set, and the value 0 has no name.
 */
using Valrefen.Core;
using System;
using System.ComponentModel;

namespace Valrefen.Revit {
	[Flags]
	[TypeConverter( typeof( EnumLocalizationConverter ) )]
	public enum ScheduleDescriptiveFields : ulong {
		None                    = 1ul,
		CalculationPointsName   = 2ul,
		Calculated              = 4ul,
		Updated                 = 8ul,
		CalculationModes        = 16ul,
		Metrics                 = 32ul,
		DaylightingCondition    = 64ul,
		DaylightingSite         = 128ul,
		PointsCount             = 256ul,
		Enabled                 = 512ul,
	};
}
