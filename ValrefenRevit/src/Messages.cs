using Autodesk.Revit.UI;
using Valrefen.Core.Photometry;
using Valrefen.UI;
using TaskDialog = Autodesk.Revit.UI.TaskDialog;
using TaskDialogIcon = Autodesk.Revit.UI.TaskDialogIcon;

namespace Valrefen.Revit;

/// <summary>
/// Messages about luminaire data shown to the user.
/// </summary>
public static class Messages
{
    /// <summary>
    /// Tells that the photometric file could not be read, with the reader's errors.
    /// </summary>
    public static void InvalidPhotometricFileMessage(PhotometricFile file)
    {
        using var dialog = new TaskDialog(ApplicationData.ProductNameId)
        {
            MainInstruction = ControlExtensions.LocalizeOrDefault("The photometric file is not valid."),
            MainContent = file?.ParseErrorsMessage ?? ControlExtensions.LocalizeOrDefault("No photometric file is assigned."),
            MainIcon = TaskDialogIcon.TaskDialogIconWarning,
        };
        dialog.Show();
    }
}
