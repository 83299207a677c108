/*
 * Values are explicit and not in declaration order: LuminousIntensity is 1 and LuminousFlux is 2.
 */
namespace Valrefen.Revit {
	public enum InitialIntensityInputMethod {
		WattageEfficacy = 0,
		LuminousFlux = 2,
		LuminousIntensity = 1,
		IlluminanceAtDistance = 3,
	}
}
