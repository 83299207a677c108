/*
 * Base for commands that need no license, initialized or validated document, or active view, and
 * are enabled with no document, a project or a family; since availability is not exactly
 * ProjectDocument, no transaction group wraps them.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB.Analysis;
using Valrefen.Revit;
using Valrefen.Core;
namespace ElumTools;

public abstract class ElumToolsGeneralCommand : ElumToolsCommand
{
    public abstract override Result Execute();
    protected override bool RequiresLicense => false;
    protected override bool RequiresInitializedDocument => false;
    protected override bool RequiresValidatedDocument => false;
    protected override bool RequiresActiveGraphicalView => false;
    protected override ElumToolsCommandAvailability CommandAvailablity => ElumToolsCommandAvailability.NoDocument | ElumToolsCommandAvailability.ProjectDocument | ElumToolsCommandAvailability.FamilyDocument;
}
