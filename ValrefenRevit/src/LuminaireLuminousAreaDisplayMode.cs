/*
 * Default is 0 and None is 1. The other three members are each one higher than the same name in
 * LuminousShapeDisplayMode.
 */
using Valrefen.Core;
using System.ComponentModel;
namespace Valrefen.Revit {
	[TypeConverter( typeof( EnumLocalizationConverter ) )]
	public enum LuminaireLuminousAreaDisplayMode {
		Default = 0,
		None = 1,
		LuminousShape = 2,
		EmitShape = 3,
		Materials = 4
	}
}
