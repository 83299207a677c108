using Valrefen.Core;
using System;
using System.ComponentModel;

namespace Valrefen.Revit {
	/// <summary>
	/// Flags: modes combine, e.g. Default | Daylighting = 3. None (0) means no mode and cannot be
	/// tested with HasFlag.
	/// </summary>
	[Flags]
	[TypeConverter( typeof( EnumLocalizationConverter ) )]
	public enum CalculationMode {
		None = 0,
		Default = 0x1,
		Daylighting = 0x2,
		Emergency = 0x4,
		Horticulture = 0x8,
	};
}
