/*
 * Project command variant that keeps the license, initialization and validation requirements but
 * runs without an active graphical view.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB.Analysis;
using Valrefen.Revit;
using Valrefen.Core;
namespace ElumTools;

public abstract class ElumToolsProjectAnyViewCommand : ElumToolsProjectCommand
{
    protected override bool RequiresActiveGraphicalView => false;
}
