/*
 * Project command variant with all the document and view requirements but no license check, either
 * at run time or for availability.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB.Analysis;
using Valrefen.Revit;
using Valrefen.Core;
namespace ElumTools;

public abstract class ElumToolsProjectUnlicensedCommand : ElumToolsProjectCommand
{
    protected override bool RequiresLicense => false;
}
