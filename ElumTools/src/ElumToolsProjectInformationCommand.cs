using Valrefen.Revit;

namespace ElumTools;

/// <summary>
/// Shows the project's name id and the versions that have initialized it, newest first.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class ElumToolsProjectInformationCommand : ElumToolsProjectAnyViewCommand
{
    public override Result Execute()
    {
        var versions = SafeDoc.ProjectInformationElumTools().ProjectVersion()?.Versions ?? new();
        TaskDialog.Show($"{ApplicationData.ProductNameId} Project Information", SafeDoc.ElumToolsInfo().ElumToolsDocumentNameId + Environment.NewLine
            + string.Join(Environment.NewLine, versions.Select(v => $"{v.Version}  {v.TimeStampUtc.ToLocalTime()}")));
        return Result.Succeeded;
    }
}

/// <summary>
/// Validates the project again from the start, as if it were initialized for the first time.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class ElumToolsReinitializeProjectCommand : ElumToolsProjectAnyViewCommand
{
    protected override bool RequiresValidatedDocument => false;

    public override Result Execute() =>
        SafeDoc.ElumToolsReinitializeDocument() == RevitExtensions.ElumToolsDocumentValidation.Success ? Result.Succeeded : Result.Cancelled;
}

/// <summary>
/// Removes all ElumTools data from the project once the user confirms.
/// </summary>
[SupportedOSPlatform("windows")]
[Transaction(TransactionMode.Manual)]
public class ElumToolsSanitizeProjectCommand : ElumToolsProjectAnyViewCommand
{
    protected override bool RequiresValidatedDocument => false;

    public override Result Execute() => new ElumToolsDocumentSanitizer(SafeDoc).Sanitize() ? Result.Succeeded : Result.Cancelled;
}
