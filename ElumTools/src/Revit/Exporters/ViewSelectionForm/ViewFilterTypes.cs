namespace ElumTools.ViewSelectionForm;

/// <summary>
/// Which views the view selection lists: plain 2D views, sheets, and only sheets in no print set.
/// </summary>
[Flags]
public enum ViewFilterTypes
{
    TwoDViews = 1,
    Sheets = 2,
    SheetNotInCollections = 4,
    All = TwoDViews | Sheets,
}
