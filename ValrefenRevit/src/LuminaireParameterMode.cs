/*
 * Three levels numbered 0 to 2: Minimal, Required and RequiredAndOptional.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Revit {
	[TypeConverter( typeof( EnumLocalizationConverter ) )]
	public enum LuminaireParameterMode {
		Minimal = 0,
		Required = 1,
		RequiredAndOptional = 2,
	}
}
