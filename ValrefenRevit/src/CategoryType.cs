/*
 * Lists category groupings with implicit values, Common = 0 through Other = 4.
 */
namespace Valrefen.Revit {
	public enum CategoryType : int {
		Common,
		Model,
		Annotation,
		AnalyticalModel,
		Other
	}
}
