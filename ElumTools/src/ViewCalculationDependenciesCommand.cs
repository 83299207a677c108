/*
 * Asks whether to show the new or the old calculation dependency data. The chosen data is
 * serialized, tagged with the assembly version, to a temporary .txt file, which is then opened
 * through Explorer. ShowNew lists the calculations found by CalculationManager, and ShowOld
 * serializes ProjectCalculationDependencies for the document. The command returns Cancelled after
 * either path.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core.Serialization;
using Valrefen.Revit;
using Valrefen.Revit.Obsolete;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace ElumTools;

[System.Runtime.Versioning.SupportedOSPlatform("windows")]
[Autodesk.Revit.Attributes.Transaction(TransactionMode.ReadOnly)]
public class ViewCalculationDependenciesCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        DialogResult result;


        if (Doc is null)
        {
            RevitMessages.NullReferenceDetected("Document");
            return Result.Failed;
        }


        // Yes runs ShowNew and No runs ShowOld.
        result = MessageBox.Show("Show New?",
                 "Show New?",
                 MessageBoxButtons.YesNo);

        if (result == DialogResult.Yes)
        {
            ShowNew();
        }
        else
        {
            ShowOld();
        }

        return Result.Cancelled;
    }

    void ShowOld()
    {
        ProjectCalculationDependencies pcd = ProjectCalculationDependencies.GetProjectCalculationDependencies(Doc);

        // GetTempFileName creates an empty .tmp file. ChangeExtension only alters the path string,
        // so the data is written to a separate .txt path next to that file.
        string path = Path.ChangeExtension(Path.GetTempFileName(), ".txt");

        ValrefenDataContractSerializer<ProjectCalculationDependencies> serializer = new ValrefenDataContractSerializer<ProjectCalculationDependencies>();

        serializer.SaveFile(AssemblyData.AssemblyVersion, pcd, path);

        // Passing a file path to Explorer opens the file with its associated application.
        Process.Start("Explorer.exe", path);
    }

    void ShowNew()
    {
        var cm = new CalculationManager(Doc);

        // Only the Values of the FindAllCalculations result are kept, copied into a list for the
        // serializer.
        var list = cm.FindAllCalculations().Values.ToList();

        string path = Path.ChangeExtension(Path.GetTempFileName(), ".txt");

        ValrefenDataContractSerializer<List<CalculationInfo>> serializer = new ValrefenDataContractSerializer<List<CalculationInfo>>();

        serializer.SaveFile(AssemblyData.AssemblyVersion, list, path);

        Process.Start("Explorer.exe", path);
    }

}
