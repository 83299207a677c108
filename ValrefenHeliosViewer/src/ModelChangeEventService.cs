/*
 * Turns model-change and project open/close notifications into flags on a ModelStatusState and
 * into the enabled or checked state of export controls held by a HeliosCalculationManager. The
 * state object gets a callback that writes its status messages to the manager's model-status
 * label, so flag changes and label updates share one path. Each handler swallows any exception, so
 * a failure while handling one notification does not reach the caller.
 */
using System;

namespace Valrefen.HeliosViewer
{
    /// <summary>
    /// Service für Model-Change und Projekt-Events
    /// </summary>
    public class ModelChangeEventService
    {
        private readonly HeliosCalculationManager _manager;
        private readonly ModelStatusState _modelStatusState;
        
        public ModelChangeEventService(HeliosCalculationManager manager)
        {
            _manager = manager;
            // The callback sends every message the state object emits to UpdateModelStatusLabel.
            _modelStatusState = new ModelStatusState(message => 
            {
                // Callback für UI-Updates
                UpdateModelStatusLabel(message);
            });
        }
        
        /// <summary>
        /// Behandelt das Model-Change-Event
        /// </summary>
        public void HandleModelChange(ModelChangeEventArgs e, bool blocked)
        {
            try
            {
                // A blocked change unchecks and disables auto-export. An unblocked change only
                // sets its own flag and leaves the export controls as they are.
                if (blocked)
                {
                    _modelStatusState.ModelModifiedBlocked = true;
                    _manager.CheckBoxAutoExport.Checked = false;
                    _manager.CheckBoxAutoExport.Enabled = false;
                }
                else
                {
                    _modelStatusState.ModelModifiedNotBlocked = true;
                }
            }
            catch (Exception)
            {
            }
        }
        
        /// <summary>
        /// Behandelt das Projekt-Geschlossen-Event
        /// </summary>
        public void HandleProjectClosed(ProjectClosedEventArgs e)
        {
            try
            {
                _modelStatusState.ProjectClosed = true;
                if (_manager.ButtonExport != null)
                    _manager.ButtonExport.Enabled = false;
                if (_manager.CheckBoxAutoExport != null)
                    _manager.CheckBoxAutoExport.Enabled = false;
            }
            catch (Exception)
            {
            }
        }
        
        /// <summary>
        /// Behandelt das Projekt-Geöffnet-Event
        /// </summary>
        public void HandleProjectOpened(ProjectOpenedEventArgs e)
        {
            try
            {
                // Opening a project resets the state's project flags through ClearProjectFlags and
                // re-enables the two export controls that HandleProjectClosed disables.
                _modelStatusState.ClearProjectFlags();
                if (_manager.ButtonExport != null)
                    _manager.ButtonExport.Enabled = true;
                if (_manager.CheckBoxAutoExport != null)
                    _manager.CheckBoxAutoExport.Enabled = true;
            }
            catch (Exception)
            {
            }
        }
        
        /// <summary>
        /// Aktualisiert das Model-Status-Label
        /// </summary>
        private void UpdateModelStatusLabel(string message)
        {
            // The label is hidden for a null or empty message. For example, an empty string sets
            // Text to "" and Visible to false.
            if (_manager.LabelModelStatus != null)
            {
                _manager.LabelModelStatus.Text = message;
                _manager.LabelModelStatus.Visible = !string.IsNullOrEmpty(message);
            }
        }
    }
}
