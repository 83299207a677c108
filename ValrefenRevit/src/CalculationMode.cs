/*
 * Bit flags that can be combined with bitwise OR, one bit per calculation mode.
 */
using Valrefen.Core;
using System;
using System.ComponentModel;

namespace Valrefen.Revit {
	[Flags]
	[TypeConverter( typeof( EnumLocalizationConverter ) )]
	public enum CalculationMode {
		None = 0,
		Default = 0x1,
		Daylighting = 0x2,
		Emergency = 0x4,
		Horticulture = 0x8,
		Circadian = 0x10,
		Glare = 0x20,
		HorizontalIlluminance = 0x40,
		VerticalIlluminance = 0x80,
		Luminance = 0x100,
		Average = 0x200,
		Equivalent = 0x400,
		MaximumCandela = 0x800,
		PeakHorizontalIlluminance = 0x1000,
		PeakVerticalIlluminance = 0x2000,
		/// <summary>
		/// Equals the OR of the fourteen single bits from 0x1 through 0x2000. A flag added at
		/// 0x4000 stays outside All unless this value grows.
		/// </summary>
		All = 0x3FFF,
	};
}
