/*
 * Uses the same names as LuminaireLuminousAreaDisplayMode but has no Default, so each shared name
 * here is one lower.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Revit {
	[TypeConverter( typeof( EnumLocalizationConverter ) )]
	public enum LuminousShapeDisplayMode {
		None = 0,
		LuminousShape = 1,
		EmitShape = 2,
		Materials = 3
	}
}
