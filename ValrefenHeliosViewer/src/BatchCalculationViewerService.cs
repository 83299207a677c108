/*
 * Launches the external viewer executable for one batch calculation row. OpenCalculationViewer
 * takes the row's file path, swaps its extension for ".rsf" and looks for
 * Valrefen.HeliosViewer.exe next to the running assembly. It then builds a command line from that
 * solution path, the settings path given to the constructor, and the host's product name, version
 * and UI culture, and starts the process. Every failure along the way is logged and returned as
 * false instead of thrown.
 */
using System.Diagnostics;
using Valrefen.Core;

namespace Valrefen.HeliosViewer
{
    public class BatchCalculationViewerService : IBatchCalculationViewerService
    {
        private string heliosViewerSettingsPath = string.Empty;
        /// <summary>
        /// A null or empty settings path is stored as empty, and the HeliosViewerSettingsPath
        /// argument is then left off the command line.
        /// </summary>
        public BatchCalculationViewerService(string heliosViewerSettings)
        {
            if (string.IsNullOrEmpty(heliosViewerSettings))
            {
                "BatchCalculationViewerService constructor: heliosViewerSettings is null or empty, using default".Log();

                heliosViewerSettingsPath = string.Empty;
            }
            else
            {
                heliosViewerSettingsPath = heliosViewerSettings;
            }
        }

        public bool OpenCalculationViewer(IHeliosCalculationBatchRow row)
        {
            if (row == null)
            {
                "BatchCalculationViewerService.OpenCalculationViewer: row is null, returning false".Log();

                return false;
            }

            // Used only in log text, so a row with a null name still gives a readable message.
            string rowName = row.Name ?? "Unknown";

            try
            {
                // Validate file path
                if (string.IsNullOrEmpty(row.FilePath))
                {
                    $"BatchCalculationViewerService.OpenCalculationViewer: FilePath is null or empty for row '{rowName}', returning false".Log();

                    return false;
                }

                string? radiositySolutionFilePath = null;
                try
                {
                    // Example: a row file "C:\jobs\room.xyz" becomes "C:\jobs\room.rsf". The
                    // viewer is opened on this sibling file, not on the row file itself.
                    radiositySolutionFilePath = Path.ChangeExtension(row.FilePath, ".rsf");
                }
                catch (Exception ex)
                {
                    ex.Log($"BatchCalculationViewerService.OpenCalculationViewer: Exception changing extension for file '{row.FilePath}', row '{rowName}'");

                    return false;
                }

                if (string.IsNullOrEmpty(radiositySolutionFilePath))
                {
                    $"BatchCalculationViewerService.OpenCalculationViewer: radiositySolutionFilePath is null or empty for row '{rowName}', returning false".Log();

                    return false;
                }

                // The solution file must already exist, because this method never creates it.
                if (!File.Exists(radiositySolutionFilePath))
                {
                    $"BatchCalculationViewerService.OpenCalculationViewer: Radiosity solution file does not exist: '{radiositySolutionFilePath}' for row '{rowName}', returning false".Log();

                    return false;
                }

                if (string.IsNullOrEmpty(AssemblyData.Location))
                {
                    $"BatchCalculationViewerService.OpenCalculationViewer: AssemblyData.Location is null or empty for row '{rowName}', returning false".Log();

                    return false;
                }

                string? assemblyDirectory = null;
                try
                {
                    // The viewer executable is looked for in the directory of the assembly given
                    // by AssemblyData.Location.
                    assemblyDirectory = Path.GetDirectoryName(AssemblyData.Location);
                }
                catch (Exception ex)
                {
                    ex.Log($"BatchCalculationViewerService.OpenCalculationViewer: Exception getting directory name from '{AssemblyData.Location}' for row '{rowName}'");

                    return false;
                }

                if (string.IsNullOrEmpty(assemblyDirectory))
                {
                    $"BatchCalculationViewerService.OpenCalculationViewer: Assembly directory is null or empty for row '{rowName}', returning false".Log();

                    return false;
                }

                string? viewerPath = null;
                try
                {
                    viewerPath = Path.Combine(assemblyDirectory, "Valrefen.HeliosViewer.exe");
                }
                catch (Exception ex)
                {
                    ex.Log($"BatchCalculationViewerService.OpenCalculationViewer: Exception combining paths for viewer for row '{rowName}'");

                    return false;
                }

                if (string.IsNullOrEmpty(viewerPath))
                {
                    $"BatchCalculationViewerService.OpenCalculationViewer: viewerPath is null or empty for row '{rowName}', returning false".Log();

                    return false;

                }

                if (!File.Exists(viewerPath))
                {
                    $"BatchCalculationViewerService.OpenCalculationViewer: Viewer executable does not exist: '{viewerPath}' for row '{rowName}', returning false".Log();

                    return false;
                }

                try
                {
                    // Disposing the Process object on return releases only this local handle. The
                    // started viewer keeps running and is not waited on.
                    using var process = new Process();

                    if (process.StartInfo == null)
                    {
                        $"BatchCalculationViewerService.OpenCalculationViewer: process.StartInfo is null for row '{rowName}', returning false".Log();

                        return false;
                    }

                    var argList = new List<string>();

                    // The solution path comes first and is quoted so that a path with spaces stays
                    // one argument. All later arguments are Key="value" pairs.
                    argList.Add(string.Format("\"{0}\"", radiositySolutionFilePath));

                    if (!string.IsNullOrEmpty(heliosViewerSettingsPath))
                        argList.Add(string.Format("HeliosViewerSettingsPath=\"{0}\"", heliosViewerSettingsPath));

                    if (!string.IsNullOrEmpty(Globals.ProductNameId))
                        argList.Add($"ParentProductName=\"{Globals.ProductNameId}\"");

                    string? productVersion = AssemblyData.FileVersion?.ToString();
                    if (!string.IsNullOrEmpty(productVersion))
                        argList.Add($"ParentProductVersion=\"{productVersion}\"");

                    // CultureInfo formats as its name, so this adds, for example,
                    // CurrentCulture="en-US".
                    if (Thread.CurrentThread?.CurrentUICulture != null)
                        argList.Add($"CurrentCulture=\"{Thread.CurrentThread.CurrentUICulture}\"");

                    // Interpolating false yields the text False, so these become AutoCalc="False"
                    // and AutoSave="False".
                    argList.Add($"AutoCalc=\"{false}\"");
                    argList.Add($"AutoSave=\"{false}\"");

                    process.StartInfo.FileName = viewerPath;
                    // Arguments are joined with single spaces. With no settings path, product name
                    // or version, the line reads "C:\jobs\room.rsf" CurrentCulture="en-US"
                    // AutoCalc="False" AutoSave="False".
                    process.StartInfo.Arguments = string.Join(" ", argList);

                    bool started = false;
                    try
                    {
                        // Start returning false and Start throwing are handled separately, but
                        // both lead to a false result.
                        started = process.Start();
                    }
                    catch (Exception ex)
                    {
                        ex.Log($"BatchCalculationViewerService.OpenCalculationViewer: Exception starting process for row '{rowName}'");

                        return false;
                    }

                    if (!started)
                    {
                        $"BatchCalculationViewerService.OpenCalculationViewer: Process.Start() returned false for row '{rowName}'".Log();

                        return false;
                    }

                    // True means only that the process launched, not that the viewer loaded the
                    // file.
                    return true;
                }
                catch (Exception ex)
                {
                    ex.Log($"BatchCalculationViewerService.OpenCalculationViewer: Exception creating or starting process for row '{rowName}'");

                    return false;
                }
            }
            catch (Exception ex)
            {
                // The outer catch covers the steps with no catch of their own, such as reading
                // row.FilePath or AssemblyData.Location, so no exception leaves this method.
                ex.Log($"BatchCalculationViewerService.OpenCalculationViewer: Unexpected exception for batch row '{rowName}'");

                return false;
            }
        }
    }
}
