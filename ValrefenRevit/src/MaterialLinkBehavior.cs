/*
 * Link directions with implicit values None = 0, Unidirectional = 1 and Bidirectional = 2.
 */
namespace Valrefen.Revit {
	public enum MaterialLinkBehavior {
		None,
		Unidirectional,
		Bidirectional
	}
}
