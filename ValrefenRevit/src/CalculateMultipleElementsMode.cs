/*
 * Holds three distinct values: None, Isolate and Combine. Every other name is an alias, so
 * AlwaysAsk, Cancel and None all compare equal.
 */
using System.ComponentModel;
using Valrefen.Core;

namespace Valrefen.Revit {
	[TypeConverter( typeof( EnumLocalizationConverter ) )]
	public enum CalculateMultipleElementsMode {
		None = 0,
		Isolate = 1,
		Combine = 2,
		AlwaysAsk = None,
		Cancel = None,
		Combined = Combine,
		Individually = Isolate,
		Multiple = Combine,
	};
}
