/*
 * Coarse starts at 1, so Medium is 2 and Fine is 3, and the default value 0 names no member.
 */
using Valrefen.Core;
using System.ComponentModel;
namespace Valrefen.Revit {
	[TypeConverter( typeof( EnumLocalizationConverter ) )]
	public enum GeometryDetailLevel {
		Coarse = 1,
		Medium,
		Fine 
	}
}
