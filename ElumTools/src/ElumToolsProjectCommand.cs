/*
 * Strictest base: project documents only, needing a license, an initialized and validated document
 * and an active graphical view; in manual transaction mode each run is wrapped in one transaction
 * group.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB.Analysis;
using Valrefen.Revit;
using Valrefen.Core;
namespace ElumTools;

public abstract class ElumToolsProjectCommand : ElumToolsCommand
{
    public abstract override Result Execute();
    protected override bool RequiresLicense => true;
    protected override bool RequiresInitializedDocument => true;
    protected override bool RequiresValidatedDocument => true;
    protected override bool RequiresActiveGraphicalView => true;
    protected override ElumToolsCommandAvailability CommandAvailablity => ElumToolsCommandAvailability.ProjectDocument;
}
