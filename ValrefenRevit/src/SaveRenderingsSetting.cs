/*
 * Two choices, Always = 0 and Never = 1, so a value left at its default means Always.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Revit {
	[TypeConverter( typeof( EnumLocalizationConverter ) )]
	public enum SaveRenderingsSetting {
		Always = 0,
		Never = 1
	}
}
