/*
 * Shows DevExpress tooltips for form controls, including disabled SimpleButtons. Callers register
 * a text provider per control. For enabled controls, the shared ToolTipController asks for text
 * through its GetActiveObjectInfo event. For disabled buttons, mouse-move handlers on the form and
 * its non-button descendants hit-test each tracked button in screen coordinates and show or hide a
 * hint by hand. The manager remembers which button's hint is showing, so the hint is not redrawn
 * on every move. Dispose unhooks the controller and form handlers and empties the registries.
 */
using DevExpress.Utils;
using DevExpress.XtraEditors;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace ElumTools
{
    /// <summary>
    /// Manager class for handling DevExpress tooltips for disabled buttons and other controls
    /// </summary>
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class DevExpressTooltipManager : IDisposable
    {
        /// <summary>
        /// Shared controller given to registered buttons that had none; AllowHtmlText is set, so
        /// provider text may carry DevExpress HTML-style markup.
        /// </summary>
        private readonly DevExpress.Utils.ToolTipController _tooltipController;
        private readonly Form _parentForm;
        /// <summary>
        /// Keyed by control instance, with one provider per control.
        /// </summary>
        private readonly Dictionary<Control, Func<string>> _tooltipProviders;
        private readonly List<DevExpress.XtraEditors.SimpleButton> _trackedButtons;
        /// <summary>
        /// Button whose hint the mouse-move path is showing, or null when none is shown; compared
        /// on each move to decide between keeping, replacing or hiding the hint.
        /// </summary>
        private DevExpress.XtraEditors.SimpleButton _currentDisabledTooltipButton = null;
        private bool _disposed = false;

        public DevExpressTooltipManager(Form parentForm)
        {
            _parentForm = parentForm;
            _tooltipController = new DevExpress.Utils.ToolTipController();
            _tooltipController.AllowHtmlText = true;
            _tooltipProviders = new Dictionary<Control, Func<string>>();
            _trackedButtons = new List<DevExpress.XtraEditors.SimpleButton>();

            _tooltipController.GetActiveObjectInfo += new DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventHandler(DevExTooltip_GetActiveObjectInfo);
            _parentForm.MouseMove += Form_MouseMove_DisabledButtonTooltips;
            _parentForm.MouseLeave += Form_MouseLeave_DisabledButtonTooltips;

            // Hooks only the controls present at this point; controls added to the form later get
            // no disabled-button tracking from their own mouse moves.
            AttachContainerTracking(_parentForm);
        }

        /// <summary>
        /// Register a tooltip for any control
        /// </summary>
        public void RegisterTooltip(Control control, Func<string> provider)
        {
            if (control == null || provider == null) return;
            // Registering a control again replaces its provider, so the last registration wins.
            if (_tooltipProviders.ContainsKey(control)) _tooltipProviders.Remove(control);
            _tooltipProviders[control] = provider;

            if (control is DevExpress.XtraEditors.SimpleButton btn)
            {
                // A button that already has its own controller keeps it, but it is still tracked
                // for the disabled-state hint below.
                if (btn.ToolTipController == null) btn.ToolTipController = _tooltipController;
                if (!_trackedButtons.Contains(btn)) _trackedButtons.Add(btn);
            }
        }

        /// <summary>
        /// Register a static tooltip string for any control
        /// </summary>
        public void RegisterTooltip(Control control, string tooltipText)
        {
            // The string is captured once, so this provider always returns the same text.
            RegisterTooltip(control, () => tooltipText);
        }

        /// <summary>
        /// Remove a tooltip for a control
        /// </summary>
        public void UnregisterTooltip(Control control)
        {
            if (_tooltipProviders.ContainsKey(control)) _tooltipProviders.Remove(control);
            if (control is DevExpress.XtraEditors.SimpleButton btn)
            {
                _trackedButtons.Remove(btn);
                // Clears the controller only if it is this manager's, leaving a button's own
                // controller in place.
                if (btn.ToolTipController == _tooltipController) btn.ToolTipController = null;
            }
        }

        /// <summary>
        /// Manually show a tooltip at a specific location
        /// </summary>
        public void ShowTooltip(string text, System.Drawing.Point location, DevExpress.Utils.ToolTipLocation toolTipLocation = DevExpress.Utils.ToolTipLocation.BottomLeft)
        {
            var args = new DevExpress.Utils.ToolTipControllerShowEventArgs
            {
                ToolTip = text,
                ToolTipLocation = toolTipLocation
            };
            // This hint is not recorded in _currentDisabledTooltipButton, so the mouse-move path
            // will not hide it unless a disabled-button hint replaces it; HideTooltip does.
            _tooltipController.ShowHint(args, location);
        }

        public void HideTooltip()
        {
            _tooltipController.HideHint();
            _currentDisabledTooltipButton = null;
        }

        public DevExpress.Utils.ToolTipController ToolTipController => _tooltipController;

        private void AttachContainerTracking(Control parent)
        {
            foreach (Control ctrl in parent.Controls)
            {
                // Buttons are skipped together with any children they hold.
                if (!(ctrl is DevExpress.XtraEditors.SimpleButton))
                {
                    ctrl.MouseMove += Form_MouseMove_DisabledButtonTooltips;
                    ctrl.MouseLeave += Form_MouseLeave_DisabledButtonTooltips;
                    if (ctrl.HasChildren) AttachContainerTracking(ctrl);
                }
            }
        }

        private void Form_MouseMove_DisabledButtonTooltips(object sender, MouseEventArgs e)
        {
            // Nothing to hit-test until at least one SimpleButton is registered.
            if (_tooltipController == null || _trackedButtons.Count == 0) return;

            // e.Location is relative to the sender, so it is converted to screen space to match
            // the button rectangles; a panel at screen (100,200) with e.Location (10,5) gives
            // (110,205).
            Point screenPoint = sender is Control ? ((Control)sender).PointToScreen(e.Location) : Cursor.Position;
            DevExpress.XtraEditors.SimpleButton buttonUnderMouse = null;

            // When disabled buttons overlap, the earliest registered one wins.
            foreach (var btn in _trackedButtons)
            {
                if (btn != null && btn.Visible && !btn.Enabled)
                {
                    if (btn.RectangleToScreen(btn.ClientRectangle).Contains(screenPoint)) { buttonUnderMouse = btn; break; }
                }
            }

            if (buttonUnderMouse == null)
            {
                if (_currentDisabledTooltipButton != null) { _tooltipController.HideHint(); _currentDisabledTooltipButton = null; }
            }
            else
            {
                // Still over the same button, so the hint is kept rather than hidden and shown
                // again on every move.
                if (_currentDisabledTooltipButton == buttonUnderMouse) return;
                _tooltipController.HideHint();
                _currentDisabledTooltipButton = buttonUnderMouse;
                var text = GetTooltipText(buttonUnderMouse);
                var args = new DevExpress.Utils.ToolTipControllerShowEventArgs
                {
                    ToolTip = text,
                    ToolTipLocation = DevExpress.Utils.ToolTipLocation.BottomLeft
                };

                // Left and Bottom are in parent coordinates, so the anchor is centred under the
                // button 6 pixels below it: Left 40, Width 80, Bottom 30 gives (80, 36) before
                // conversion through the parent.
                System.Drawing.Point clientPoint = new System.Drawing.Point(buttonUnderMouse.Left + (buttonUnderMouse.Width / 2), buttonUnderMouse.Bottom + 6);
                Point showPoint = buttonUnderMouse.Parent.PointToScreen(clientPoint);
                _tooltipController.ShowHint(args, showPoint);
            }
        }

        private void Form_MouseLeave_DisabledButtonTooltips(object sender, EventArgs e)
        {
            // Leaving any hooked control hides the hint; the next MouseMove over a disabled button
            // shows it again.
            if (_currentDisabledTooltipButton != null) { _tooltipController.HideHint(); _currentDisabledTooltipButton = null; }
        }

        private string GetTooltipText(Control control)
        {
            if (control == null) return string.Empty;
            if (_tooltipProviders.TryGetValue(control, out var provider))
            {
                // A throwing provider yields fixed fallback text instead of propagating out of the
                // mouse handler.
                try { return provider(); } catch { return "Tooltip unavailable"; }
            }
            // Without a provider, a non-empty ToolTipTitle on the button is used; otherwise the
            // hint text is empty.
            if (control is DevExpress.XtraEditors.SimpleButton devBtn && !string.IsNullOrEmpty(devBtn.ToolTipTitle)) return devBtn.ToolTipTitle;
            return string.Empty;
        }

        private void DevExTooltip_GetActiveObjectInfo(object sender, DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs e)
        {
            // Info already supplied elsewhere is left untouched.
            if (e.Info != null) return;
            var control = e.SelectedControl;
            if (control == null) return;
            if (_tooltipProviders.TryGetValue(control, out var provider))
            {
                try
                {
                    var text = provider();
                    // Empty text leaves Info null, so no tooltip is shown for the control.
                    if (!string.IsNullOrEmpty(text))
                    {
                        e.Info = new DevExpress.Utils.ToolTipControlInfo(control, text);
                        e.Info.ToolTipType = DevExpress.Utils.ToolTipType.Standard;
                    }
                }
                catch (Exception) { e.Info = new DevExpress.Utils.ToolTipControlInfo(control, "Tooltip unavailable"); }
            }
        }

        /// <summary>
        /// Repeated calls do nothing after the first; only the disposing path releases the
        /// controller and unhooks the form.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    if (_tooltipController != null)
                    {
                        _tooltipController.HideHint();
                        _tooltipController.GetActiveObjectInfo -= new DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventHandler(DevExTooltip_GetActiveObjectInfo);
                        _tooltipController.Dispose();
                    }
                    if (_parentForm != null)
                    {
                        _parentForm.MouseMove -= Form_MouseMove_DisabledButtonTooltips;
                        _parentForm.MouseLeave -= Form_MouseLeave_DisabledButtonTooltips;
                    }
                    _tooltipProviders.Clear();
                    _trackedButtons.Clear();
                    _currentDisabledTooltipButton = null;
                }
                _disposed = true;
            }
        }

        /// <summary>
        /// Finalization is suppressed because the class has no finalizer work beyond this path.
        /// </summary>
        public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }
    }
}
