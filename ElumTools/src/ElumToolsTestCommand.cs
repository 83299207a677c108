/*
 * Base enabled with no document, a project or a family, needing only a license; the license gates
 * both availability (assumed active, no update required) and each run (verified when inactive).
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB.Analysis;
using Valrefen.Revit;
using Valrefen.Core;
namespace ElumTools;

public abstract class ElumToolsTestCommand : ElumToolsCommand
{
    public abstract override Result Execute();
    protected override bool RequiresLicense => true;
    protected override bool RequiresInitializedDocument => false;
    protected override bool RequiresValidatedDocument => false;
    protected override bool RequiresActiveGraphicalView => false;
    protected override ElumToolsCommandAvailability CommandAvailablity => ElumToolsCommandAvailability.NoDocument | ElumToolsCommandAvailability.ProjectDocument | ElumToolsCommandAvailability.FamilyDocument;
}
