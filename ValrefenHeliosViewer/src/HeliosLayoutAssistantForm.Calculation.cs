/*
 * Handles the calculation steps of the layout assistant. Accepting a result saves the assistant as
 * JSON next to the environment file. It then loads the companion task file, ends the task and
 * writes it to the task's update path. Three Helios calculation callbacks drive an initializing
 * tab: it is shown when a calculation starts, its progress bars are updated while it runs, and it
 * is hidden once the expected initial runs finish. All three callbacks do nothing once Initialized
 * is set. InitialCalculationCount is the shared state that picks the bar pair and decides when to
 * close the tab.
 */
using Valrefen.Core;
using Valrefen.Helios;
using Valrefen.UI;
using Valrefen.WeatherData;
using Microsoft.VisualBasic;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

namespace Valrefen.HeliosViewer;

public partial class HeliosLayoutAssistantForm : ValrefenForm
{
    /// <summary>
    /// Returns false only when the user cancels the warning about an uncalculated layout; otherwise
    /// it saves and returns true.
    /// </summary>
    private bool ApplyLayoutAssistantResults()
    {
        if (!Assistant.SelectedResult.IsCalculated && MessageBox.Show(ControlExtensions.LocalizeOrDefault("The selected layout has not been calculated.") + Environment.NewLine + ControlExtensions.LocalizeOrDefault("The estimated results may be inaccurate."), Text, MessageBoxButtons.OKCancel) == DialogResult.Cancel)
            return false;

        // Save the Layout Assistant.
        var _file = Path.ChangeExtension(EnvironmentFilePath, ".layoutassistant");
        var _serializer = new Core.Serialization.ValrefenDataContractSerializer<LuminaireLayoutAssistant>()
        {
            SerializationMode = Core.Serialization.Mode.JsonDotNetJson
        };
        _serializer.SaveFile(AssemblyData.AssemblyVersion, Assistant, _file, null);

        // Read custom task from layout assistant.
        Core.Serialization.ValrefenDataContractSerializer<CalculationTask> _serializerTask = new();

        // The task file uses the environment path with a .task extension; the loaded task is ended
        // and saved again below.
        var _task = _serializerTask.LoadFile(Path.ChangeExtension(EnvironmentFilePath, ".task"), null).DataObject;

        // Automatically update environment.
        if (AutoSave && Assistant.SelectedResult.IsCalculated)
            Helios.SaveEnvironment();

        // Close the task.
        _task.End(true);
        // Saves to the task's own TaskUpdateFilePath, not to the .task file it was read from.
        _serializerTask.SaveFile(AssemblyData.AssemblyVersion, _task, _task.TaskUpdateFilePath, null);
        return true;
    }

    private void Helios_CalculationStarting()
    {
        if (Initialized) return;

        // Open the initializing view.
        tabInitializing.PageVisible = true;
        tabViews.SelectedTabPage = tabInitializing;
        tabViews.Refresh();
    }

    private void Helios_CalculationProgress()
    {
        if (Initialized) return;

        double _progress = 0d,
            _progressTotal = 0d;
        string _message = null;
        Helios.GetProgress(ref _progress, ref _progressTotal, ref _message);
        // Count 0 selects the first bar pair and count 1 the second; higher counts update neither.
        switch (InitialCalculationCount)
        {
            case 0:
                // Progress is scaled by 100, so 0.42 becomes position 42.
                prgProgress1.Position = Convert.ToInt32(_progress * 100);
                prgProgressTotal1.Position = Convert.ToInt32(_progressTotal * 100);
                break;

            case 1:
                prgProgress2.Position = Convert.ToInt32(_progress * 100);
                prgProgressTotal2.Position = Convert.ToInt32(_progressTotal * 100);
                break;
        }
    }

    private void Helios_CalculationComplete()
    {
        if (Initialized) return;

        InitialCalculationCount += 1;
        // Without supplemental light one completed run closes the view; with it, two are needed.
        if (InitialCalculationCount >= 2 || (!Assistant.Info.IncludesSupplementalLight && InitialCalculationCount >= 1))
        {
            // Close the initializing view.
            tabInitializing.PageVisible = false;
            tabViews.SelectedTabPage = tabLayout;
            tabViews.Refresh();
        }
    }

    private void pnlInitializingParent_SizeChanged(object sender, EventArgs e)
    {
        pnlInitializing.Anchor = AnchorStyles.None;
        // Centers the panel: a 600-wide parent and a 200-wide panel give x = 300 - 100 = 200.
        pnlInitializing.Location = new System.Drawing.Point(pnlInitializingParent.ClientSize.Width / 2 - pnlInitializing.Size.Width / 2, pnlInitializingParent.ClientSize.Height / 2 - pnlInitializing.Size.Height / 2);
    }

    [DebuggerNonUserCode]
    protected override void Dispose(bool disposing)
    {
        // The finally block makes base disposal run even if disposing components throws.
        try
        {
            if (disposing && components != null)
                components.Dispose();
        }
        finally
        {
            base.Dispose(disposing);
        }
    }
}
