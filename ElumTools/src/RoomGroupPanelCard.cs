/*
 * Shows one RoomGroup as a clickable card inside BatchCalculationsManagerForm, with a bold name, a
 * summary label whose tooltip lists the group's element names, and buttons to add the selected
 * grid rows to the set, run a single calculation, or edit, copy or remove the set through a popup
 * menu. Clicking the card flips the group's Calculate flag, recolors the card and reports the
 * change to the enclosing form, which is found by walking up the Parent chain. SetBatchMode hides
 * the buttons, shrinks the card and turns on press-and-hold dragging. In that mode a left press
 * starts a 500 ms timer, moving more than five pixels cancels it, and if it fires while the button
 * is still down the card starts DoDragDrop with itself as the data. Group changes go through
 * SpatialElementsService, are saved through the presenter, and are then pushed into the form's
 * group list, count label and Calculate button.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using DevExpress.XtraBars;
using DevExpress.XtraEditors;
using DevExpress.XtraVerticalGrid;
using Valrefen.Core;
using Valrefen.Helios;
using Valrefen.Revit;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using Color = System.Drawing.Color;
using Point = System.Drawing.Point;
using TaskDialog = Autodesk.Revit.UI.TaskDialog;

namespace ElumTools
{
    /// <summary>
    /// Compact card for a RoomGroup displayed inside the BatchCalculationsManagerForm.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class RoomGroupPanelCard : PanelControl
    {
        /// <summary>
        /// Copied from the group in the constructor and not reassigned anywhere else in this class.
        /// </summary>
        public bool IsIsolated { get; private set; }
        /// <summary>
        /// Set only by SetBatchMode. It arms the hold-to-drag logic in the mouse handlers and stops
        /// PanelCard_Click from ignoring clicks that land on buttons.
        /// </summary>
        private bool _isBatchMode = false;
        /// <summary>
        /// Mirrors the selection colors. PanelCard_Click sets it from the group's Calculate flag,
        /// SetBatchMode sets it from its argument, and UpdatePanelVisualState repaints from it.
        /// </summary>
        private bool _isSelected = true;
        /// <summary>
        /// Methods in this class change this instance directly, namely Calculate, CalculationMode
        /// and HR_DisplayComponent, so the caller's group object sees those edits.
        /// </summary>
        private readonly RoomGroup _currentGroup;
        public RoomGroup CurrentGroup => _currentGroup;
        private readonly Document doc;
        private readonly SpatialElementsService roomSelectionService;
        private readonly SpatialElementRepository repo;
        /// <summary>
        /// Supplies the rows for Add to Set, which reads each selected row's "Index" cell, and is
        /// cleared after adding.
        /// </summary>
        private readonly DevExpress.XtraGrid.Views.Grid.GridView gridViewRooms;
        private readonly BatchCalculationManagerPresenter presenter;
        private readonly DevExpress.Utils.ToolTipController toolTipController;

        private CheckEdit chkCalculate;
        private SimpleButton btnAddToGroup;
        private DropDownButton btnActions;
        private SimpleButton btnSingleCalculation;
        private LabelControl lblRooms, lblName;
        private PopupMenu actionsPopupMenu;
        private BarManager actionsBarManager;
        private CheckEdit chkBatchSelect;
        /// <summary>
        /// Recorded on every batch-mode left press. ResetDragAppearance recomputes the colors
        /// through UpdatePanelVisualState instead.
        /// </summary>
        private Color _originalBackColor;
        /// <summary>
        /// Both heights also serve as starting button widths in CreateCardControls: 130 for Single
        /// Calculation and 80 for Actions. UpdateLayout replaces those widths when at least one
        /// button is visible.
        /// </summary>
        private const int NormalCardHeight = 130;
        private const int CompactCardHeight = 80; // Smaller height for Batch Mode

        // Drag and drop state
        private System.Windows.Forms.Timer _dragHoldTimer;
        /// <summary>
        /// Position from the MouseDown event, in the sender's coordinates. Card_MouseMove compares
        /// later positions with it to cancel a pending hold.
        /// </summary>
        private System.Drawing.Point _mouseDownPoint;
        private DateTime _dragStartTime;
        /// <summary>
        /// Saved by StartDragOperation and put back by ResetDragAppearance, so the extra 2 px drag
        /// inset does not stay on the card.
        /// </summary>
        private Padding _originalPadding;
        private DevExpress.XtraEditors.Controls.BorderStyles _originalBorderStyle;
        
        // Drag and Drop
        private bool _isMouseDownOnCard = false;
        /// <summary>
        /// True from StartDragOperation until ResetDragAppearance. While it is set, Card_MouseLeave
        /// does not cancel the press.
        /// </summary>
        private bool _isDragging = false;
        /// <summary>
        /// How long the left button must be held, without moving more than five pixels, before a
        /// drag begins.
        /// </summary>
        private const int DragHoldDelayMs = 500;

        /// <summary>
        /// The controls are built before the card's own mouse handlers are attached. The hold timer
        /// is created last and stays stopped until a batch-mode press.
        /// </summary>
        public RoomGroupPanelCard(RoomGroup group, Document doc, SpatialElementsService roomSelectionService,
            SpatialElementRepository repo, DevExpress.XtraGrid.Views.Grid.GridView gridViewRooms,
            PanelControl groupPanel, BatchCalculationManagerPresenter presenter,
            DevExpress.Utils.ToolTipController controller)
        {
            _currentGroup = group;
            this.doc = doc;
            this.roomSelectionService = roomSelectionService;
            // A snapshot only. If the group's IsIsolated changes later, this property is not
            // updated.
            this.IsIsolated = group.IsIsolated;
            this.repo = repo;
            this.gridViewRooms = gridViewRooms;
            this.presenter = presenter;
            this.toolTipController = controller;

            this.Margin = new Padding(0, 0, 0, 5);

            // AutoSize is off so SetBatchMode can switch between the fixed normal and compact
            // heights.
            this.AutoSize = false;
            this.Height = NormalCardHeight;
            this.Width = 340;

            this.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.Appearance.BorderColor = System.Drawing.Color.DarkGray;
            this.Appearance.Options.UseBorderColor = true;
            // Without UseBackColor the BackColor values set later by ApplySelectionVisualState and
            // the drag code would be ignored by the panel's painting.
            this.Appearance.Options.UseBackColor = true;

            // Built after the size is set, because CreateCardControls finishes with UpdateLayout,
            // which reads the card's Width.
            CreateCardControls();

            // The two labels are wired to the same Click, MouseDown and MouseUp handlers below, so
            // pressing on a label behaves like pressing on the card. MouseMove and MouseLeave are
            // attached to the card only.
            this.Click += PanelCard_Click;
            this.MouseMove += Card_MouseMove;
            this.MouseLeave += Card_MouseLeave;
            this.MouseDown += Card_MouseDown;
            this.MouseUp += Card_MouseUp;
            // The actions BarManager is created without a form. This handler attaches it once the
            // card is placed somewhere FindForm can reach.
            this.ParentChanged += OnParentChanged;

            // Drag and drop state
            _dragHoldTimer = new System.Windows.Forms.Timer();
            _dragHoldTimer.Interval = DragHoldDelayMs;
            _dragHoldTimer.Tick += DragHoldTimer_Tick;
        }
        /// <summary>
        /// If the card is added to a container that is not yet on a form, FindForm returns null and
        /// the BarManager stays detached until a later parent change finds one.
        /// </summary>
        private void OnParentChanged(object sender, EventArgs e)
        {
            // This ensures the Menu can find the BarManager
            if (actionsBarManager != null && this.FindForm() != null)
            {
                actionsBarManager.Form = this.FindForm();
            }
        }
        /// <summary>
        /// Only DevExpress BaseControl instances get the shared controller and text; other controls
        /// are skipped without error. A later call replaces the text.
        /// </summary>
        private void AssignToolTip(Control ctrl, string text)
        {
            if (ctrl is BaseControl baseCtrl)
            {
                baseCtrl.ToolTipController = toolTipController;
                baseCtrl.ToolTip = text;
            }
        }
        /// <summary>
        /// The order of steps matters. chkCalculate must exist before UpdateCalculateCheckboxText,
        /// btnAddToGroup before UpdateAddToGroupToolTip, and SizeChanged is attached only after all
        /// three buttons exist so UpdateLayout never runs on a half-built card.
        /// </summary>
        private void CreateCardControls()
        {
            // 1. Group name at card top.
            lblName = new LabelControl()
            {
                Text = _currentGroup.Name,
                Location = new Point(8, 8),
                AutoSizeMode = LabelAutoSizeMode.None,
                Size = new Size(350, 20)
            };
            // The bold font is derived from the card's own font, so it follows the card's family
            // and size.
            lblName.Appearance.Font = new Font(this.Font, FontStyle.Bold);
            lblName.Appearance.Options.UseFont = true;
            Controls.Add(lblName);
            lblName.Click += PanelCard_Click;
            lblName.MouseDown += Card_MouseDown;
            lblName.MouseUp += Card_MouseUp;
            // The tooltip repeats the full name, which helps when the fixed 20 px high label cuts
            // the text off.
            AssignToolTip(lblName, _currentGroup.Name);

            // 2. Calculate checkbox next to the name
            chkCalculate = new CheckEdit()
            {
                ForeColor = System.Drawing.Color.Black,
                Location = new Point(180, 4), // Positioned next to the name label
                Checked = _currentGroup.Calculate,
                AutoSize = false,
                Size = new Size(170, 20),
                Anchor = AnchorStyles.Top | AnchorStyles.Right,
                Enabled = false,
                Visible = false
            };
            // Draws the checkbox as a toggle switch. The caption is then set to Included or
            // Excluded by UpdateCalculateCheckboxText.
            chkCalculate.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgToggle1;
            chkCalculate.Properties.CheckBoxOptions.SvgColorChecked = Color.LightGreen;
            chkCalculate.Properties.CheckBoxOptions.SvgImageSize = new Size(20, 20);
            chkCalculate.Properties.Caption = "";

            UpdateCalculateCheckboxText();

            // Writes the toggle back to the group and tells the presenter. Setting Checked from
            // code, as UpdateCheckboxState does, also runs this handler whenever the value
            // actually changes.
            chkCalculate.CheckedChanged += (s, e) => {
                _currentGroup.Calculate = chkCalculate.Checked;
                UpdateCalculateCheckboxText();
                presenter?.OnGroupCalculateStateChanged();
            };
            Controls.Add(chkCalculate);
            AssignToolTip(chkCalculate, "Click the card background to include / exclude this group.");

            // Checkbox in the top-left corner for batch selection (hidden by default)
            chkBatchSelect = new CheckEdit()
            {
                Location = new Point(8, 8),
                Size = new Size(16, 16),
                Visible = false,
                Enabled = true
            };
            // Read-only so a click cannot change it directly. It sits at the same spot as lblName
            // and is brought to the front so it would paint over the name.
            chkBatchSelect.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Default;
            chkBatchSelect.Properties.Caption = "";
            chkBatchSelect.Properties.ReadOnly = true;
            Controls.Add(chkBatchSelect);
            chkBatchSelect.BringToFront();
            AssignToolTip(chkBatchSelect, "Click anywhere on the card to select/deselect");

            // 4. Add Elements button (Horizontal layout)
            btnAddToGroup = new SimpleButton()
            {
                Text = "Add to Set",
                Location = new Point(8, 35),
                Size = new Size(100, 28), // Narrow width
                Tag = "resizable",        // This allows UpdateLayout to move and resize it
                Enabled = false           // Disabled until a row is selected
            };

            // 5. Single Calculation button
            btnSingleCalculation = new SimpleButton()
            {
                Text = "Single Calculation",
                Location = new Point(115, 35),
                Size = new Size(NormalCardHeight, 28),
                Tag = "resizable"
            };

            // 6. Actions Dropdown button (Vertical Arrow)
            btnActions = new DropDownButton()
            {
                Text = "Actions",
                Location = new Point(252, 35),
                Size = new Size(CompactCardHeight, 28),
                Tag = "resizable"
            };
            // The vertical arrow marks this as a menu button.
            btnActions.DropDownArrowStyle = DropDownArrowStyle.ShowVertical;

            // 7. Setup Popup Menu with the edit/copy/remove actions
            actionsBarManager = new BarManager();
            actionsPopupMenu = new PopupMenu();
            actionsPopupMenu.Manager = actionsBarManager;

            BarButtonItem editItem = new BarButtonItem(actionsBarManager, "Edit");
            editItem.ItemClick += (s, e) => EditGroup();

            // Copy and Remove forward to the click-style handlers, passing the bar item as the
            // sender.
            BarButtonItem copyItem = new BarButtonItem(actionsBarManager, "Copy");
            copyItem.ItemClick += (s, e) => BtnCopy_Click(s, e);

            BarButtonItem removeItem = new BarButtonItem(actionsBarManager, "Remove");
            removeItem.ItemClick += (s, e) => BtnRemove_Click(s, e);

            actionsPopupMenu.AddItems(new BarButtonItem[] { editItem, copyItem });
            // A case-sensitive exact match: only a group named exactly "Isolate calculation" gets
            // no Remove entry.
            if (_currentGroup.Name != "Isolate calculation")
            {
                actionsPopupMenu.AddItem(removeItem);
            }
            btnActions.DropDownControl = actionsPopupMenu;

            // 8. Add Button Controls and Tooltips
            Controls.AddRange(new Control[] { btnAddToGroup, btnSingleCalculation, btnActions });

            // The tooltip text depends on btnAddToGroup.Enabled, which starts false here, so this
            // shows the "select a row" hint.
            UpdateAddToGroupToolTip();
            AssignToolTip(btnActions, "Edit, copy, or remove this set");
            AssignToolTip(btnSingleCalculation, "Perform single calculation for group '" + _currentGroup.Name + "' including all selected areas.");

            // Button event handlers
            btnAddToGroup.Click += BtnAddToGroup_Click;
            btnSingleCalculation.Click += BtnSingleCalculation_Click;

            // 9. Summary label
            var items = _currentGroup.GetBoundaryElements(doc).Select((i) => i.Name).ToList();
            // Only the "Combined" value ever reaches the label, because the isolated branch below
            // appends its own bold text instead.
            string calcType = _currentGroup.IsIsolated ? @"Isolated" : @"Combined";
            string text = $"Number of selected items - {items.Count}{Environment.NewLine}"
                + $"Mode: {CalcModeDisplay()}, Display: {DisplayComponentName()}{Environment.NewLine}"
                + $"Calculation type: ";

            string calculationTpye = _currentGroup.IsIsolated ? "Separate calculation for each area." : "Single calculation including all selected areas";
            // For example, 15 names give the first 9 plus "+ 6 others", and exactly 10 names are
            // all listed, because truncation starts only above 10.
            string list = items.Count > 10
                          ? String.Join(Environment.NewLine, items.Take(9)) + Environment.NewLine + $"+ {items.Count - 9} others"
                          : String.Join(Environment.NewLine, items);
            var tooltipText = list + Environment.NewLine + Environment.NewLine + calculationTpye;

            // AllowHtmlString lets the <b> tag in the isolated case render as bold.
            // AutoSizeMode.Vertical lets the label grow downwards with its text.
            lblRooms = new LabelControl()
            {
                Text = text,
                Location = new Point(8, 70),
                AutoSizeMode = LabelAutoSizeMode.Vertical,
                Size = new Size(this.Width - 16, 85),
                Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right,
                AllowHtmlString = true
            };
            if (_currentGroup.IsIsolated)
            {
                lblRooms.Text = text + "<b>Isolated</b>";
            }
            else
            {
                lblRooms.Text = text + calcType;
            }
            lblRooms.Appearance.Options.UseTextOptions = true;


            Controls.Add(lblRooms);
            // Assign tooltip that lists the names of the elements in this group
            AssignToolTip(lblRooms, tooltipText);
            lblRooms.Click += PanelCard_Click;
            lblRooms.MouseDown += Card_MouseDown;
            lblRooms.MouseUp += Card_MouseUp;

            // Every resize re-runs UpdateLayout, including the height changes made by
            // SetBatchMode.
            this.SizeChanged += PanelCard_SizeChanged;
            UpdateLayout();
        }

        /// <summary>
        /// For example, Default shows as "General Use"; any other mode shows its enum name
        /// unchanged.
        /// </summary>
        private string CalcModeDisplay()
        {
            return _currentGroup.CalculationMode == CalculationMode.Default
                ? "General Use"
                : _currentGroup.CalculationMode.ToString();
        }

        /// <summary>
        /// Composite and Direct get friendly names; any other value falls back to its enum name.
        /// </summary>
        private string DisplayComponentName()
        {
            switch (_currentGroup.HR_DisplayComponent)
            {
                case HR_DisplayComponent.Composite:
                    return "Global Illumination";
                case HR_DisplayComponent.Direct:
                    return "Direct Only";
                default:
                    return _currentGroup.HR_DisplayComponent.ToString();
            }
        }

        /// <summary>
        /// Reads the selected grid rows, has the service resolve them, and adds them to this group
        /// by name, reusing the group's mode, display component and isolation flag. It then reloads
        /// groups, saves through the presenter, updates the Groups column and refreshes the form.
        /// With no usable rows selected it returns before any service call.
        /// </summary>
        private void BtnAddToGroup_Click(object sender, EventArgs e)
        {
            List<int> elementsIndices = GetSelectedRoomIndices();
            if (elementsIndices.Count == 0)
                return;

            List<SpatialElementInfo> selectedRooms = roomSelectionService.GetSelectedSpatialElements(elementsIndices);
            roomSelectionService.AddElementToGroup(_currentGroup.Name, selectedRooms, _currentGroup.CalculationMode,
                _currentGroup.HR_DisplayComponent, _currentGroup.IsIsolated);

            roomSelectionService.LoadGroupsFromStorage();
            presenter.SaveRoomGroupsToStorage();
            presenter.UpdateRoomGroupsColumn();
            UpdateParentFormGroupsCount();
            // Clear table selection after adding
            gridViewRooms.ClearSelection();
        }

        private void BtnRemove_Click(object sender, EventArgs e)
        {
            // Button2, which is No, is the default, so pressing Enter cancels the deletion.
            var result = XtraMessageBox.Show($"Delete group '{_currentGroup.Name}'?{Environment.NewLine}This action cannot be undone.", "Confirm Group Deletion",
                                          MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);

            if (result == DialogResult.Yes)
            {
                // The group is removed by name. Removal is followed by a save and a full form
                // refresh.
                roomSelectionService.RemoveGroup(_currentGroup.Name);
                presenter.SaveRoomGroupsToStorage();
                UpdateParentFormGroupsCount();
            }
        }

        /// <summary>
        /// Builds SpatialElementInfo entries from the group's boundary elements and opens
        /// EditGroupDialog pre-filled with "&lt;name&gt; copy" and the same mode and display. This
        /// method creates nothing itself; it only saves and refreshes after the dialog returns OK.
        /// </summary>
        private void BtnCopy_Click(object sender, EventArgs e)
        {
            var boundaries = _currentGroup.GetBoundaryElements(doc);
            var roominfo = boundaries.Select((el) => SpatialElementInfo.FromElement(el.Element.Element)).ToList();
            string name = _currentGroup.Name + " copy";
            // The using declaration disposes the dialog when the method returns, whichever branch
            // runs.
            using var dlg = new EditGroupDialog(roominfo, roomSelectionService);
            dlg.InitializeValues(name, _currentGroup.CalculationMode, _currentGroup.HR_DisplayComponent, true);
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                presenter.SaveRoomGroupsToStorage();
                presenter.UpdateRoomGroupsColumn();
                UpdateParentFormGroupsCount();
            }
        }

        /// <summary>
        /// Runs these steps in order: load the elements, stop with a dialog if there are none,
        /// check design options, drop elements with missing references, then gather the last phase,
        /// the loaded links and the global settings. Next it builds the export settings, validates
        /// the calculation points and calculates. Any exception is logged and shown in a dialog
        /// instead of propagating.
        /// </summary>
        private void BtnSingleCalculation_Click(object sender, EventArgs e)
        {
            try
            {
                var allBoundaryElements = _currentGroup.GetBoundaryElements(doc).ToList();
                if (allBoundaryElements.IsNullOrEmptyValrefen())
                {
                    using (TaskDialog td = new TaskDialog("No Elements"))
                    {
                        td.MainInstruction = "Group '" + _currentGroup.Name + "' has no elements to calculate.";
                        td.CommonButtons = TaskDialogCommonButtons.Close;
                        td.Show();
                    }
                    return;
                }

                // 2. Validate Revit Design Options
                if (!RevitMessages.ValidateDesignOptionDefect(doc))
                {
                    return;
                }

                // 4. Skip elements with missing references
                var boundaryElements = allBoundaryElements.Where(b => b.Element != null && b.Element.Element != null).ToList();
                if (boundaryElements.IsNullOrEmptyValrefen())
                {
                    return;
                }

                // Uses the last phase in the document's phase sequence, or null if the document
                // has none.
                Phase phase = doc.Phases.Cast<Phase>().LastOrDefault();
                var allLinkedDocs = doc.GetLoadedLinkedDocuments();
                
                // Use the current global Calculation Settings
                var calcSettings = ApplicationData.Settings.Calculation;

                // For example, one element gives that element's name, and several give the group
                // name.
                string envName = GetEnvironmentName(boundaryElements);
                // For example, two elements named A and B give "A; B".
                string elementName = string.Join("; ", boundaryElements.Select(b => b.Name));

                // 5. Initialize export settings
                var exportSettings = new HeliosExportSettings(
                    doc,
                    allLinkedDocs,
                    phase,
                    calcSettings,
                    envName,
                    elementName,
                    _currentGroup.CalculationMode,
                    _currentGroup.HR_DisplayComponent
                );

                // 6. Run the standalone calculation notifier and engine
                var notifier = new CalculationPointsValidationNotifier();
                // Validate's result is not read here. Calculate runs next in every case where
                // Validate returns normally.
                notifier.Validate(boundaryElements.Select(b => b.Element).ToList(), doc);

                var calculator = new CalculateBoundaryElements(exportSettings);
                // The mode passed here is always Multiple; the group's IsIsolated flag is not
                // consulted.
                calculator.Calculate(boundaryElements, CalculateMultipleElementsMode.Multiple);
            }
            catch (Exception ex)
            {
                // Logs the failure with the group name before the user sees the message text.
                ex.Log("Failed to execute single calculation for group '" + _currentGroup.Name + "'.");
                using (TaskDialog td = new TaskDialog("Calculation Error"))
                {
                    td.MainInstruction = "Failed to execute calculation";
                    td.MainContent = ex.Message;
                    td.CommonButtons = TaskDialogCommonButtons.Close;
                    td.Show();
                }
            }
        }

        /// <summary>
        /// The caller passes only elements whose inner Element is non-null, which the
        /// single-element branch depends on. An empty list would fall through to the group name,
        /// and a null group name becomes "".
        /// </summary>
        private string GetEnvironmentName(List<BoundaryElement> boundaries)
        {
            if (boundaries.Count == 1)
            {
                return boundaries.First().Element.Element.Name;
            }
            else
            {
                return _currentGroup.Name ?? "";
            }
        }

        /// <summary>
        /// Keeps the toggle caption and tooltip in step with Checked. The null check lets it be
        /// called before the checkbox exists.
        /// </summary>
        private void UpdateCalculateCheckboxText()
        {
            if (chkCalculate != null)
            {
                chkCalculate.Text = chkCalculate.Checked ? "Included" : "Excluded";
                AssignToolTip(chkCalculate, chkCalculate.Checked
                    ? "Included in calculation. Click card to exclude."
                    : "Excluded from calculation. Click card to include.");
            }
        }

        /// <summary>
        /// Must be called after every change to btnAddToGroup.Enabled, because the text is chosen
        /// from that state.
        /// </summary>
        private void UpdateAddToGroupToolTip()
        {
            if (btnAddToGroup == null) return;
            var toolTip = btnAddToGroup.Enabled
                ? "Add selected element(s) to '" + _currentGroup.Name + "'."
                : "Select at least one row in the table";
            AssignToolTip(btnAddToGroup, toolTip);
        }

        /// <summary>
        /// Updates the Add to Group button enabled state.
        /// </summary>
        /// <param name="hasSelection">True when at least one table row is selected.</param>
        public void UpdateAddToGroupButtonState(bool hasSelection)
        {
            if (btnAddToGroup != null)
            {
                btnAddToGroup.Enabled = hasSelection;
                UpdateAddToGroupToolTip();
                // Clearing the flag lets Card_MouseMove show the hint again the next time the
                // pointer hovers the now-disabled button.
                if (!hasSelection)
                {
                    disabledAddBtnTooltipVisible = false;
                }
            }
        }

        /// <summary>
        /// Tracks whether the hand-shown hint for the disabled Add to Set button is on screen, so
        /// ShowHint and HideHint run once per change instead of on every mouse move.
        /// </summary>
        private bool disabledAddBtnTooltipVisible = false;
        /// <summary>
        /// Handles three things in turn: drag moves while dragging in batch mode, cancelling a
        /// pending hold when the pointer moves, and a manual hint for the disabled Add to Set
        /// button.
        /// </summary>
        private void Card_MouseMove(object sender, MouseEventArgs e)
        {
            if (_isDragging && _isBatchMode)
            {
                HandleDragMove(e);
                return;
            }

            // If timer is running and mouse moved significantly, cancel the pending drag
            if (_dragHoldTimer.Enabled && _isMouseDownOnCard)
            {
                // For example, from (10,10) to (14,13) the distance is 5.0, so the hold continues;
                // at (14,14) it is about 5.66 and the timer stops.
                double distance = Math.Sqrt(Math.Pow(e.Location.X - _mouseDownPoint.X, 2) +
                                           Math.Pow(e.Location.Y - _mouseDownPoint.Y, 2));
                if (distance > 5) // Minimum drag distance
                {
                    _dragHoldTimer.Stop();
                }
            }

            // Manual tooltip for disabled controls
            if (btnAddToGroup == null) return;
            // A disabled WinForms control receives no mouse events, so the card's own MouseMove
            // detects the hover and shows the button's tooltip by hand.
            if (btnAddToGroup.Enabled)
            {
                if (disabledAddBtnTooltipVisible)
                {
                    toolTipController.HideHint();
                    disabledAddBtnTooltipVisible = false;
                }
            }
            else
            {
                var location = e.Location;
                // Manually show the tooltip
                if (btnAddToGroup.Bounds.Contains(location))
                {
                    if (!disabledAddBtnTooltipVisible)
                    {
                        var e1 = new DevExpress.Utils.ToolTipControllerShowEventArgs();
                        e1.ToolTip = btnAddToGroup.ToolTip;
                        e1.ToolTipLocation = DevExpress.Utils.ToolTipLocation.BottomLeft;
                        // Get the screen location
                        var offset = new Point(btnAddToGroup.Left + btnAddToGroup.Width / 2, btnAddToGroup.Bottom - 10);
                        var screenLocation = btnAddToGroup.Parent.PointToScreen(offset);
                        // Show the hint
                        toolTipController.ShowHint(e1, screenLocation);
                        disabledAddBtnTooltipVisible = true;
                    }
                }
                else
                {
                    if (disabledAddBtnTooltipVisible)
                    {
                        toolTipController.HideHint();
                        disabledAddBtnTooltipVisible = false;
                    }
                }
            }
        }

        /// <summary>
        /// Hides any manual hint. A pending hold is cancelled only if no drag has started yet.
        /// </summary>
        private void Card_MouseLeave(object sender, EventArgs e)
        {
            if (disabledAddBtnTooltipVisible)
            {
                toolTipController.HideHint();
                disabledAddBtnTooltipVisible = false;
            }
            if (!_isDragging)
            {
                _dragHoldTimer.Stop();
                _isMouseDownOnCard = false;
            }
        }

        private void Card_MouseDown(object sender, MouseEventArgs e)
        {
            // Only a left press in batch mode arms the hold timer; any other press leaves the drag
            // state untouched.
            if (!_isBatchMode || e.Button != MouseButtons.Left)
                return;

            _mouseDownPoint = e.Location;
            _dragStartTime = DateTime.Now;
            _isMouseDownOnCard = true;

            // Store original colors
            _originalBackColor = this.Appearance.BackColor;

            // Start hold timer
            _dragHoldTimer.Start();
        }

        /// <summary>
        /// Releasing before the 500 ms tick cancels the drag. Releasing during a drag restores the
        /// card's look.
        /// </summary>
        private void Card_MouseUp(object sender, MouseEventArgs e)
        {
            _dragHoldTimer.Stop();

            if (_isDragging)
            {
                EndDragOperation();
            }

            _isMouseDownOnCard = false;
        }

        /// <summary>
        /// Recomputes the colors from the current selection instead of restoring a saved color.
        /// </summary>
        private void RestoreCardBackground()
        {
            UpdatePanelVisualState();
        }

        /// <summary>
        /// Updates the parent form's selected groups count label, calculate group dropdown, and optionally refreshes the grid.
        /// </summary>
        /// <param name="refresh">If true, refreshes the grid and updates the Groups column.</param>
        private void UpdateParentFormGroupsCount(bool refresh = true)
        {
            Control parent = this.Parent;
            while (parent != null && !(parent is BatchCalculationsManagerForm))
            {
                parent = parent.Parent;
            }
            if (parent is BatchCalculationsManagerForm form)
            {
                // Update the GroupsForCalculation to reflect any changes
                var updatedGroups = roomSelectionService.GetGroupsForCalculation();
                var groupNames = updatedGroups.Select(g => g.Name).ToList();

                // Update the form's calculateGroup dropdown and selected groups list
                form.GroupsForCalculation = updatedGroups;
                form.UpdateSelectedGroupsCountLabel(updatedGroups.Count, groupNames);

                // Update Calculate button enabled state
                form.btnCalculate.Enabled = updatedGroups.Any();

                if (refresh && form.Presenter != null)
                {
                    form.Presenter.RefreshView();
                    form.Presenter.UpdateRoomGroupsColumn();
                }
            }
        }

        /// <summary>
        /// On OK, only the calculation mode and display component are copied back onto the group
        /// here before saving; other changes are left to EditGroupDialog.
        /// </summary>
        private void EditGroup()
        {
            using (var dlg = new EditGroupDialog(_currentGroup, doc, roomSelectionService))
            {
                dlg.InitializeValues(_currentGroup.Name, _currentGroup.CalculationMode, _currentGroup.HR_DisplayComponent, false);
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    // Persist updated settings to storage so they survive Save action/reload.
                    _currentGroup.CalculationMode = dlg.SelectedCalculationMode;
                    _currentGroup.HR_DisplayComponent = dlg.SelectedHRDisplayComponent;

                    presenter.SaveRoomGroupsToStorage();
                    UpdateParentFormGroupsCount();
                }
            }
        }

        /// <summary>
        /// Returns the "Index" cell of each selected data row. The cast expects that cell to hold
        /// an int, and a null or other type throws.
        /// </summary>
        private List<int> GetSelectedRoomIndices()
        {
            var selectedrooms = new List<int>();
            // Card button: add every currently selected table row.
            int[] rows = gridViewRooms.GetSelectedRows();
            foreach (var handle in rows)
            {
                if (handle < 0)
                {
                    // Skip header/footer/group rows.
                    continue;
                }

                selectedrooms.Add((int)gridViewRooms.GetRowCellValue(handle, "Index"));
            }
            return selectedrooms;
        }

        private void PanelCard_Click(object sender, EventArgs e)
        {
            // Clicks that do not carry mouse data are ignored, which leaves only mouse clicks.
            if (!(e is MouseEventArgs mouseArgs)) return;
            // If the click actually landed on a button, ignore it here so only the button handler runs.
            // In batch mode every click toggles selection.
            if (!_isBatchMode)
            {
                // Outside batch mode, a click on a visible, enabled button is left to that button.
                // A click over the disabled Add to Set button still toggles the card.
                var child = GetChildAtPoint(mouseArgs.Location);
                if (child is SimpleButton hitButton)
                {
                    if (hitButton.Visible && hitButton.Enabled) return;
                }
            }

            // Flip the group's Calculate flag; the card's selection shows it.
            _currentGroup.Calculate = !_currentGroup.Calculate;
            // Selection follows the flipped flag. For example, Calculate true becomes false, the
            // card turns WhiteSmoke and the form is told the group is deselected.
            _isSelected = _currentGroup.Calculate;
            ApplySelectionVisualState(_isSelected);

            // Notify the parent form of the selection change
            var parentForm = GetParentForm();
            if (parentForm != null && _currentGroup != null)
            {
                // The form identifies the card by the group's GroupId as a string, not by its
                // name.
                parentForm.OnCardBatchSelectionChanged(_currentGroup.GroupId.ToString(), _isSelected);
            }
        }
        /// <summary>
        /// Updates the card checkbox from the group's calculation state.
        /// </summary>
        public void UpdateCheckboxState()
        {
            // Setting Checked raises the toggle's CheckedChanged handler, which writes the same
            // value back and notifies the presenter.
            if (chkCalculate != null)
            {
                chkCalculate.Checked = _currentGroup.Calculate;
                UpdateCalculateCheckboxText();
            }
        }

        /// <summary>
        /// Reapplies the visual state for the current selection.
        /// </summary>
        public void UpdatePanelVisualState()
        {
            ApplySelectionVisualState(_isSelected);
        }

        private void PanelCard_SizeChanged(object sender, EventArgs e)
        {
            UpdateLayout();
        }

        /// <summary>
        /// Worked example with Width 340 and no scrolling parent: cardWidth 324, gaps 7×4 = 28,
        /// usable 296, widths 89, 133 and 74, placed at x = 7, 103 and 243.
        /// </summary>
        private void UpdateLayout()
        {
            // 1. Determine the current width of the scroll area to set the card width
            int availableWidth = 340;
            if (this.Parent is FlowLayoutPanel flp)
            {
                // The flow panel's width, minus 12, is used only while its vertical scrollbar is
                // showing; otherwise the width stays at 340.
                availableWidth = flp.VerticalScroll.Visible ? flp.Width - 12 : 340;
            }

            // 2. Collect all visible buttons AND dropdowns marked as "resizable"
            var resizableControls = new[] { btnAddToGroup, btnSingleCalculation, btnActions }
                .Where(b => b != null && b.Visible && b.Tag != null && b.Tag.ToString() == "resizable")
                .ToList();

            // In batch mode all three buttons are hidden, so the count is 0 and this whole block
            // is skipped.
            if (resizableControls.Count > 0)
            {
                int cardWidth = Math.Max(this.Width - 16, availableWidth - 16);
                int gapTotal = 7 * (resizableControls.Count + 1);
                int usableWidth = cardWidth - gapTotal;

                // The split is 30%, 45% and the remainder, so the three widths always add up to
                // exactly usableWidth even after rounding.
                int w1 = (int)Math.Round(usableWidth * 0.30);
                int w2 = (int)Math.Round(usableWidth * 0.45);
                int w3 = usableWidth - w1 - w2;

                int currentX = 7;

                if (btnAddToGroup != null)
                {
                    btnAddToGroup.Location = new Point(currentX, 35);
                    btnAddToGroup.Size = new Size(w1, 28);
                    currentX += w1 + 7;
                }

                if (btnSingleCalculation != null)
                {
                    btnSingleCalculation.Location = new Point(currentX, 35);
                    btnSingleCalculation.Size = new Size(w2, 28);
                    currentX += w2 + 7;
                }

                if (btnActions != null)
                {
                    btnActions.Location = new Point(currentX, 35);
                    btnActions.Size = new Size(w3, 28);
                }
            }

            // 3. Precise Calculate Checkbox placement at the top
            if (chkCalculate != null)
            {
                // Calculate exact position based on current card dimensions
                chkCalculate.Location = new Point(this.Width - 100, 4);
                chkCalculate.Size = new Size(170, 20);
            }
        }

        /// <summary>
        /// Batch mode hides and disables the buttons, detaches their tooltips, uses the 80 px
        /// height and moves the summary up. Normal mode reverses all of this and lays the buttons
        /// out again. Both paths finish by repainting the selection state.
        /// </summary>
        public void SetBatchMode(bool batchMode, bool isSelected)
        {
            _isBatchMode = batchMode;
            this._isSelected = isSelected;

            if (chkBatchSelect != null)
            {
                chkBatchSelect.Visible = false;
            }

            if (batchMode)
            {
                if (btnAddToGroup != null)
                {
                    btnAddToGroup.Visible = false;
                    btnAddToGroup.Enabled = false;
                    btnAddToGroup.SendToBack();
                    btnAddToGroup.ToolTipController = null;
                }
                if (btnActions != null)
                {
                    btnActions.Visible = false;
                    btnActions.Enabled = false;
                    btnActions.SendToBack();
                    btnActions.ToolTipController = null;
                }
                if (btnSingleCalculation != null)
                {
                    btnSingleCalculation.Visible = false;
                    btnSingleCalculation.Enabled = false;
                    btnSingleCalculation.SendToBack();
                    btnSingleCalculation.ToolTipController = null;
                }
                // Changing Height raises SizeChanged, so UpdateLayout runs, but with every button
                // hidden it only repositions the checkbox.
                this.Height = CompactCardHeight;

                // RELOCATE the label to fit the smaller card size (moved up to Y = 32)
                if (lblRooms != null)
                {
                    lblRooms.Location = new Point(8, 32);
                    // 32 + 43 = 75, which keeps the summary inside the 80 px card.
                    lblRooms.Size = new Size(this.Width - 16, 43); // Fits inside the 80px tall card
                }

                ApplySelectionVisualState(isSelected);
            }
            else
            {
                this.Height = NormalCardHeight;

                // RESTORE the label placement to its original position (Y = 70)
                if (lblRooms != null)
                {
                    lblRooms.Location = new Point(8, 70);
                    // 70 + 55 = 125, which fits within the 130 px card below the button row at 35
                    // to 63.
                    lblRooms.Size = new Size(this.Width - 16, 55);
                }

                if (btnAddToGroup != null)
                {
                    btnAddToGroup.Visible = true;
                    btnAddToGroup.BringToFront();
                    btnAddToGroup.ToolTipController = toolTipController;

                    var parentForm = GetParentForm();
                    if (parentForm != null)
                    {
                        // Add to Set is enabled only if the form currently has selected rows.
                        // Without a form it is enabled.
                        btnAddToGroup.Enabled = parentForm.GetSelectedRoomIndices().Count > 0;
                    }
                    else
                    {
                        btnAddToGroup.Enabled = true;
                    }
                }
                if (btnActions != null)
                {
                    btnActions.Visible = true;
                    btnActions.Enabled = true;
                    btnActions.BringToFront();
                    btnActions.ToolTipController = toolTipController;
                }
                if (btnSingleCalculation != null)
                {
                    btnSingleCalculation.Visible = true;
                    btnSingleCalculation.Enabled = true;
                    btnSingleCalculation.BringToFront();
                    btnSingleCalculation.ToolTipController = toolTipController;
                }
                // Called explicitly because the height may already be 130, in which case no
                // SizeChanged fires, and the buttons are visible again.
                UpdateLayout();

                ApplySelectionVisualState(isSelected);
            }
        }
        /// <summary>
        /// Selected cards are LightSlateGray with no border; unselected cards are WhiteSmoke with a
        /// simple DarkGray border. Refresh repaints at once instead of waiting for the next paint.
        /// </summary>
        private void ApplySelectionVisualState(bool isSelected)
        {
            // IMPORTANT: Lock the custom colors so WinForms native rendering cannot overwrite them
            this.LookAndFeel.UseDefaultLookAndFeel = false;
            this.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;

            if (isSelected)
            {
                // Selected cards are drawn without a border.
                this.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
                this.Appearance.BackColor = Color.LightSlateGray;
            }
            else
            {
                this.Appearance.BackColor = System.Drawing.Color.WhiteSmoke;
                this.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            }
            // Ensure UI updates immediately
            this.Appearance.BorderColor = System.Drawing.Color.DarkGray;
            this.Appearance.Options.UseBorderColor = true;
            this.Appearance.Options.UseBackColor = true;
            this.Refresh();
        }

        /// <summary>
        /// Forwards chkBatchSelect's state to the form, but only in batch mode and only with a
        /// group present.
        /// </summary>
        private void OnBatchCheckboxChanged(object sender, EventArgs e)
        {
            if (!_isBatchMode) return;
            if (_currentGroup == null) return;

            var form = GetParentForm();
            if (form != null)
            {
                form.OnCardBatchSelectionChanged(_currentGroup.GroupId.ToString(), chkBatchSelect.Checked);
            }
        }

        /// <summary>
        /// Walks up the Parent chain and returns the first BatchCalculationsManagerForm, or null
        /// when the card is not hosted in one.
        /// </summary>
        private BatchCalculationsManagerForm GetParentForm()
        {
            Control parent = this.Parent;
            while (parent != null && !(parent is BatchCalculationsManagerForm))
            {
                parent = parent.Parent;
            }
            return parent as BatchCalculationsManagerForm;
        }

        #region Drag and Drop
        /// <summary>
        /// Fires once, 500 ms after a batch-mode press. It starts a drag only if the button is
        /// still down and batch mode is still on.
        /// </summary>
        private void DragHoldTimer_Tick(object sender, EventArgs e)
        {
            _dragHoldTimer.Stop();

            // Start drag if mouse is still down and we're in batch mode
            if (_isBatchMode && _isMouseDownOnCard)
            {
                StartDragOperation();
            }
        }

        /// <summary>
        /// Saves the border and padding, paints the card pale yellow with a 2 px inset and a move
        /// cursor, and then calls DoDragDrop. DoDragDrop does not return until the drop completes
        /// or is cancelled.
        /// </summary>
        private void StartDragOperation()
        {
            _isDragging = true;
            _originalBorderStyle = this.BorderStyle;
            _originalPadding = this.Padding;

            // Set visual feedback for dragging
            this.LookAndFeel.UseDefaultLookAndFeel = false;
            this.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
            Color draggingBg = Color.FromArgb(255, 255, 220);
            this.Appearance.BackColor = draggingBg;
            this.Appearance.Options.UseBackColor = true;
            // Sets both the Appearance and the WinForms BackColor so the highlight shows whichever
            // color source the painting uses.
            this.BackColor = draggingBg;
            this.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.Appearance.BorderColor = System.Drawing.Color.DarkGray;
            this.Appearance.Options.UseBorderColor = true;

            // Inset the content slightly while it is being moved.
            this.Padding = new Padding(
                _originalPadding.Left + 2,
                _originalPadding.Top + 2,
                _originalPadding.Right + 2,
                _originalPadding.Bottom + 2);

            // Set drag cursor
            this.Cursor = Cursors.SizeAll;

            // Force refresh to show visual changes immediately
            this.Refresh();

            // Enable drag and drop
            this.AllowDrop = true;

            // Start drag operation
            this.DoDragDrop(this, DragDropEffects.Move);
        }

        private void HandleDragMove(MouseEventArgs e)
        {
            // Drag move is handled at the form level
        }

        private void EndDragOperation()
        {
            ResetDragAppearance();
        }

        /// <summary>
        /// Resets the visual state while preserving the group's calculation state.
        /// </summary>
        public void ResetDragAppearance()
        {
            var dragging = _isDragging;
            if (dragging)
            {
                _isDragging = false;

                this.BorderStyle = _originalBorderStyle;
                this.Appearance.BorderColor = System.Drawing.Color.Empty;
                this.Appearance.Options.UseBorderColor = false;
                this.Padding = _originalPadding;
                // After a drag the cursor is set to Hand rather than to the cursor the card had
                // before.
                this.Cursor = Cursors.Hand;
            }
            _isMouseDownOnCard = false;
            if (_dragHoldTimer != null && _dragHoldTimer.Enabled)
            {
                _dragHoldTimer.Stop();
            }
            UpdatePanelVisualState();
        }
        #endregion

        /// <summary>
        /// The timer is stopped before disposal so no tick reaches a disposed card. An open popup
        /// is closed first. Exceptions from disposing the menu or BarManager are ignored so that
        /// base.Dispose still runs.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Dispose timer and its ticks
                if (_dragHoldTimer != null)
                {
                    _dragHoldTimer.Stop();
                    _dragHoldTimer.Dispose();
                    _dragHoldTimer = null;
                }

                // Dispose context menu and its controls
                if (actionsPopupMenu != null)
                {
                    try
                    {
                        if (actionsPopupMenu.Visible)
                        {
                            actionsPopupMenu.HidePopup();
                        }

                        actionsPopupMenu.Dispose();
                        actionsPopupMenu = null;
                    }
                    catch (Exception)
                    {

                    }
                }

                if (actionsBarManager != null)
                {
                    try
                    {
                        actionsBarManager.Dispose();
                        actionsBarManager = null;
                    }
                    catch (Exception)
                    {

                    }
                }
            }

            base.Dispose(disposing);
        }
    }
}
