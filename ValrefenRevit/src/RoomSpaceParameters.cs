/*
 * Bit flags that select room and space parameters. Each member is one bit from 0x1 to 0x80, so all
 * eight together are 0xFF, and None = 0 selects nothing.
 */
using Valrefen.Core;
using System;
using System.ComponentModel;

namespace Valrefen.Revit {
	[Flags]
	[TypeConverter( typeof( EnumLocalizationConverter ) )]
	public enum RoomSpaceParameters {
		None = 0x0,
		RoomName = 0x1,
		RoomNumber = 0x2,
		SpaceActualLightingLoad = 0x4,
		SpaceActualLightingLoadPerArea = 0x8,
		SpaceName = 0x10,
		SpaceNumber = 0x20,
		SpaceSpecifiedLighingLoad = 0x40,
		SpaceSpecifiedLighitngLoadPerArea = 0x80,
	};
}
