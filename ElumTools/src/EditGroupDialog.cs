/*
 * Modal Windows Forms dialog that either creates a new group from a list of spatial elements or
 * edits an existing RoomGroup's name, member elements, calculation mode, display component and
 * isolation flag. Both constructors fill the name and element-name list first, then set the form
 * size, build the controls and attach validation, in that order, because each step reads what the
 * earlier ones set. Each element row reports removals and restores as row indices into
 * RemovedRoomIndices, which both the live OK-button validation and the final apply step read.
 * Clicking OK checks a changed name with ISpatialElementsService and converts the combo box
 * captions back into enum values. It then either asks the service to create the group or writes
 * the changes straight onto the edited group, and closes with DialogResult.OK.
 */
using Autodesk.Revit.DB;
using Valrefen.Helios;
using Valrefen.Revit;
using Valrefen.UI;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;

using Control = System.Windows.Forms.Control;
using Color = System.Drawing.Color;
using Point = System.Drawing.Point;
using Form = System.Windows.Forms.Form;
using Panel = System.Windows.Forms.Panel;

namespace ElumTools;

[SupportedOSPlatform("windows")]
public class EditGroupDialog : Form
{
    private ComboBox cmbHRDisplayComponent;
    private Button btnOk;
    private Button btnCancel;
    private string _groupName;
    /// <summary>
    /// Elements passed to the create constructor, and null in edit mode; indices in
    /// RemovedRoomIndices refer to positions in this list.
    /// </summary>
    private readonly List<SpatialElementInfo> rooms;
    /// <summary>
    /// Display names, one per row in the rooms panel; a row's position here is the index its remove
    /// and undo events report.
    /// </summary>
    private List<string> _roomNames;
    private CheckBox chkCalculateIsolation;
    private readonly ISpatialElementsService roomSelectionService;
    /// <summary>
    /// Set to true only by the create constructor or by InitializeValues; the edit constructor
    /// leaves it false.
    /// </summary>
    private bool _isCreateMode;
    private const int MaxGroupNameLength = 50;
    private Label lblCharacterLimit;
    private Label lblValidationMessage;

    public HR_DisplayComponent SelectedHRDisplayComponent { get; set; }

    public string NewGroupName { get; set; }

    public bool IsCreateMode => _isCreateMode;

    private TextBox txtGroupName = new TextBox();
    private Panel panelRooms = new Panel();
    private ComboBox cmbCalculationMode = new ComboBox();

    public CalculationMode SelectedCalculationMode { get; set; } = CalculationMode.Default;

    /// <summary>
    /// Row indices the user has marked as removed. The RoomRemoved handler keeps out duplicates, so
    /// subtracting this count from the name count gives the number of elements still kept.
    /// </summary>
    public List<int> RemovedRoomIndices { get; set; } = new List<int>();

    public bool CalculateEachElementInIsolation { get; set; } = false;

    /// <summary>
    /// Set only by the edit constructor; ApplyChanges writes its results straight onto this group
    /// object.
    /// </summary>
    private RoomGroup _editGroup = null;
    private Document _editDoc = null;

    /// <summary>
    /// Constructor to open the Edit Group dialog
    /// </summary>
    /// <param name="group"></param>
    /// <param name="doc"></param>
    /// <param name="roomSelectionService"></param>
    public EditGroupDialog(RoomGroup group, Document doc, ISpatialElementsService roomSelectionService)
    {
        this.Text = "Edit Group";

        _groupName = group.Name;
        // Names are read once here, and their order sets the row indices that ApplyChanges later
        // applies to BoundaryElementsId.
        _roomNames = group.GetBoundaryElements(doc).Select(x => x.Name).ToList();

        // Initialize combo box selections
        SelectedCalculationMode = group.CalculationMode;
        SelectedHRDisplayComponent = group.HR_DisplayComponent;

        // Initialize isolation checkbox state if the property exists
        if (group.GetType().GetProperty("IsIsolated") != null)
        {
            // Assigned only when reflection finds a public IsIsolated property on the group's
            // runtime type.
            CalculateEachElementInIsolation = group.IsIsolated;
        }

        _editGroup = group;
        _editDoc = doc;
        this.roomSelectionService = roomSelectionService;

        // These three calls must follow the field assignments above, because they read the name,
        // the element names and the selected enum values.
        InitializeFormProperties();
        InitializeUI();
        SetupValidation();
    }

    // Constructor for Create Mode
    public EditGroupDialog(List<SpatialElementInfo> rooms, ISpatialElementsService roomSelectionService)
    {
        // Set before InitializeFormProperties, which picks the form height from this flag.
        _isCreateMode = true;
        this.Text = "Create Set";

        _groupName = "";
        _roomNames = rooms.Select(i => i.Name).ToList();

        InitializeFormProperties();
        InitializeUI();
        SetupValidation();
        // Stored after the UI is built; only ApplyChanges reads this list, so the order does not
        // affect the layout.
        this.rooms = rooms;
        this.roomSelectionService = roomSelectionService;
    }

    private void InitializeFormProperties()
    {
        this.FormBorderStyle = FormBorderStyle.FixedDialog;
        this.StartPosition = FormStartPosition.CenterScreen;
        this.Width = 400;
        // Only create mode with a null or empty list gets the short 150-pixel form with no rooms
        // panel; every other case, including edit mode, gets 410.
        this.Height = _isCreateMode && (_roomNames == null || _roomNames.Count == 0) ? 150 : 410;
        this.MinimizeBox = false;
        this.MaximizeBox = false;
        this.ShowInTaskbar = false;
    }

    private void InitializeUI()
    {
        // Group Name Input
        txtGroupName = new TextBox { 
            Text = _groupName, 
            Font = new Font(this.Font, FontStyle.Bold),
            Location = new Point(16, 16), 
            Width = 320,
            MaxLength = MaxGroupNameLength
        };
        Controls.Add(txtGroupName);
        // Group name label
        var lblNameCount = new Label
        {
            Text = "Group Name:",
            Location = new Point(16, txtGroupName.Top - 18),
            AutoSize = true
        };
        Controls.Add(lblNameCount);
        // Add character limit indicator
        lblCharacterLimit = new Label
        {
            Text = $"0/{MaxGroupNameLength}",
            Location = new Point(this.txtGroupName.Right - 60, txtGroupName.Top - 18),
            AutoSize = true,
            ForeColor = System.Drawing.Color.Gray
        };

        cmbCalculationMode = new ComboBox
        {
            DropDownStyle = ComboBoxStyle.DropDownList,
            Location = new Point(16, this.txtGroupName.Bottom + 8),
            Width = 180
        };
        // Lists the CalculationMode names except None, showing Default as General Use;
        // OkButton_Click reverses that caption before parsing the enum.
        cmbCalculationMode.Items.AddRange(
            Enum.GetNames(typeof(CalculationMode))
                .Where(n => n != "None")
                .Select(x => x == "Default" ? "General Use" : x)
                .ToArray()
        );
        // Starts on the first listed mode, because the group's stored mode is not applied here;
        // InitializeValues can select it afterwards.
        cmbCalculationMode.SelectedIndex = 0;
        Controls.Add(cmbCalculationMode);

        var lblCalcMode = new Label
        {
            Text = "Calculation Mode:",
            Location = new Point(210, txtGroupName.Bottom + 12),
            AutoSize = true
        };
        Controls.Add(lblCalcMode);

        // Display Component ComboBox
        cmbHRDisplayComponent = new ComboBox
        {
            DropDownStyle = ComboBoxStyle.DropDownList,
            Location = new Point(16, cmbCalculationMode.Bottom + 8),
            Width = 180
        };
        // Three enum names get friendly captions. The same mapping is repeated just below, in
        // OkButton_Click and in InitializeValues, so all four must change together.
        cmbHRDisplayComponent.Items.AddRange(
            Enum.GetNames(typeof(HR_DisplayComponent))
            .Select(n =>
            {
                if (n == "Composite") return "Automatic";
                if (n == "Interreflected") return "Global Illumination";
                if (n == "Direct") return "Direct Only";
                return n;
            })
            .ToArray());
            
        // Turns the current value into its caption so SelectedItem can match a list entry; for
        // example Interreflected becomes "Global Illumination".
        string hrDisplayComponent = SelectedHRDisplayComponent.ToString() == "Composite" ? "Automatic" : 
                                   SelectedHRDisplayComponent.ToString() == "Interreflected" ? "Global Illumination" : 
                                   SelectedHRDisplayComponent.ToString() == "Direct" ? "Direct Only" : 
                                   SelectedHRDisplayComponent.ToString();
        cmbHRDisplayComponent.SelectedItem = hrDisplayComponent;
        Controls.Add(cmbHRDisplayComponent);

        var lblDisplayComponent = new Label
        {
            Text = "Display Component:",
            Location = new Point(210, cmbCalculationMode.Bottom + 12),
            AutoSize = true
        };
        Controls.Add(lblDisplayComponent);

        // Checkbox calculate each element in isolation
        chkCalculateIsolation = new CheckBox
        {
            Text = "Perform a separate calculation for each area",
            Location = new Point(16, cmbHRDisplayComponent.Bottom + 12),
            AutoSize = true,
            Checked = CalculateEachElementInIsolation
        };
        Controls.Add(chkCalculateIsolation);

        // Calculate panelRooms location based on chkCalculateIsolation
        int panelRoomsY = chkCalculateIsolation.Bottom + 8;

        // Rooms List with remove buttons and undo (only if rooms exist)
        if (_roomNames != null && _roomNames.Count > 0)
        {
            // Rows are 32 pixels high and 34 apart, so in this 160-pixel scrolling panel any list
            // of more than four rows scrolls.
            panelRooms = new Panel
            {
                Location = new Point(16, panelRoomsY),
                Width = 350,
                Height = 160,
                AutoScroll = true,
                BorderStyle = BorderStyle.FixedSingle
            };
            Controls.Add(panelRooms);
            PopulateRoomsPanel();
        }

        // Calculate button positions based on what's shown
        int buttonY = this.panelRooms != null ? this.panelRooms.Bottom + 16 : panelRoomsY + 16;

        // OK Button
        btnOk = new Button
        {
            Text = "OK",
            Width = 80,
            Location = new Point(180, buttonY),
            Enabled = !string.IsNullOrWhiteSpace(_groupName)
        };

        // Cancel Button
        btnCancel = new Button
        {
            Text = "Cancel",
            Width = 80,
            Location = new Point(270, buttonY)
        };

        // Event Handlers
        btnOk.Click += OkButton_Click;
        // Cancel only sets DialogResult, which closes the modal dialog without calling
        // ApplyChanges, so nothing reaches the group or the service.
        btnCancel.Click += (sender, e) => { DialogResult = DialogResult.Cancel; };

        // OK starts enabled only when the starting name is non-blank, so create mode opens with it
        // disabled until the validation handlers run.
        Controls.Add(btnOk);
        Controls.Add(btnCancel);

        // Add validation message label
        lblValidationMessage = new Label
        {
            Text = "",
            Location = new Point(16, buttonY + 25),
            Width = 350,
            Height = 30,
            ForeColor = Color.Red,
            Font = new Font(this.Font.FontFamily, this.Font.Size, System.Drawing.FontStyle.Regular),
            Visible = false
        };
        // Hidden until UpdateValidationMessage has a message to show.
        Controls.Add(lblValidationMessage);

        // Add label that specifies that maximum number of characters is 50
        lblCharacterLimit = new Label
        {
            Text = "Max 50 characters.",
            Location = new Point(340, this.txtGroupName.Top),
            AutoSize = true,
            ForeColor = Color.Gray
        };
        // This label replaces the one assigned earlier in the method and is the one added to the
        // form; the TextChanged handler overwrites its text with the n/50 counter.
        Controls.Add(lblCharacterLimit);
    }

    /// <summary>
    /// Must run after InitializeUI, because it subscribes to the text box created there;
    /// subscribing earlier would attach to the text box that InitializeUI replaces.
    /// </summary>
    private void SetupValidation()
    {
        // Real-time validation and character counter
        txtGroupName.TextChanged += (sender, e) =>
        {
            // Calculate current visible rooms count
            int visibleCount = _roomNames.Count - RemovedRoomIndices.Count;
            int nameLength = txtGroupName.Text.Length;

            // Check validation conditions
            bool hasValidName = !string.IsNullOrWhiteSpace(txtGroupName.Text.Trim());
            // A group needs at least two remaining elements.
            bool hasMinimumRooms = visibleCount >= 2;
            bool withinCharLimit = nameLength <= MaxGroupNameLength;

            // Enable/disable OK button
            btnOk.Enabled = hasValidName && hasMinimumRooms && withinCharLimit;

            // Update character counter with color coding
            lblCharacterLimit.Text = $"{nameLength}/{MaxGroupNameLength}";
            // Colour bands: 50 or more is red, 45 to 49 is orange (so 47 shows "47/50" in orange),
            // and anything shorter is gray.
            if (nameLength >= MaxGroupNameLength)
            {
                lblCharacterLimit.ForeColor = Color.Red;
            }
            else if (nameLength >= 45)
            {
                lblCharacterLimit.ForeColor = Color.Orange;
            }
            else
            {
                lblCharacterLimit.ForeColor = Color.Gray;
            }

            // Update validation message
            UpdateValidationMessage(visibleCount, nameLength);
        };

        // Prevent typing more than 50 characters
        txtGroupName.KeyPress += (sender, e) =>
        {
            // Blocks printable keys once the box holds 50 characters, while control characters
            // such as Backspace still pass so the text can be shortened.
            if (txtGroupName.Text.Length >= MaxGroupNameLength && !char.IsControl(e.KeyChar))
            {
                e.Handled = true;
            }
        };
    }

    /// <summary>
    /// An over-long name takes priority over the element-count message, and the label hides only
    /// when both checks pass. A blank name disables OK but shows no message.
    /// </summary>
    private void UpdateValidationMessage(int remainingCount, int nameLength)
    {
        if (nameLength > MaxGroupNameLength)
        {
            lblValidationMessage.Text = $"Group name cannot exceed {MaxGroupNameLength} characters.";
            lblValidationMessage.Visible = true;
        }
        else if (remainingCount < 2)
        {
            lblValidationMessage.Text = "A group must contain at least 2 elements.";
            lblValidationMessage.Visible = true;
        }
        else
        {
            lblValidationMessage.Visible = false;
        }
    }

    private void PopulateRoomsPanel()
    {
        // InitializeUI calls this only after creating and adding the panel.
        if (panelRooms == null) return;

        // Clearing first keeps repeated calls from stacking duplicate rows.
        panelRooms.Controls.Clear();
        for (int i = 0; i < _roomNames.Count; i++)
        {
            var row = new RoomRowControl(i, _roomNames[i]);
            // The Contains check stores each index at most once, so the removed count stays a
            // correct subtraction.
            row.RoomRemoved += (int index) =>
            {
                if (!RemovedRoomIndices.Contains(index))
                    RemovedRoomIndices.Add(index);
                // Auto-validate minimum elements after removal
                ValidateMinimumElements();
            };
            row.RoomRestored += (int index) =>
            {
                RemovedRoomIndices.Remove(index);
                // Auto-validate minimum elements after restoration
                ValidateMinimumElements();
            };
            // Row i sits at y = i × 34, leaving a 2-pixel gap; for example the fourth row (i = 3)
            // is at y = 102.
            row.Location = new Point(0, i * 34);
            panelRooms.Controls.Add(row);
        }
    }

    /// <summary>
    /// Applies the same rules as the TextChanged handler after a row is removed or restored, so OK
    /// reflects the new element count without the name being edited; the character counter is left
    /// as it is.
    /// </summary>
    private void ValidateMinimumElements()
    {
        int visible = _roomNames.Count - RemovedRoomIndices.Count;
        int nameLength = txtGroupName.Text.Length;

        if (visible < 2)
        {
            btnOk.Enabled = false;
        }
        else
        {
            bool hasValidName = !string.IsNullOrWhiteSpace(txtGroupName.Text.Trim());
            bool withinCharLimit = nameLength <= MaxGroupNameLength;
            btnOk.Enabled = hasValidName && withinCharLimit;
        }

        UpdateValidationMessage(visible, nameLength);
    }

    private void ApplyChanges()
    {
        if (IsCreateMode)
        {
            // Keep only the rooms that were not marked for removal
            var selectedRooms = rooms.Where((room, index) => !RemovedRoomIndices.Contains(index)).ToList();

            // Remove rooms that were marked for removal
            foreach (int index in RemovedRoomIndices.OrderByDescending(x => x))
            {
                _roomNames.RemoveAt(index);
            }

            // Create the group with the selected rooms
            roomSelectionService.CreateGroup(txtGroupName.Text, selectedRooms, this.SelectedCalculationMode, this.SelectedHRDisplayComponent, CalculateEachElementInIsolation);
        }
        else if (_editGroup is not null)
        {
            // Update group name if it has changed
            if (NewGroupName != _editGroup.Name && !string.IsNullOrEmpty(NewGroupName))
            {
                roomSelectionService.EditGroupName(_editGroup.Name, NewGroupName);
            }

            // Remove rooms that were marked for removal
            foreach (int index in RemovedRoomIndices.OrderByDescending(x => x))
            {
                // The row index is applied directly as a position in BoundaryElementsId, and
                // out-of-range positions are skipped.
                if (index >= 0 && index < _editGroup.BoundaryElementsId.Count)
                {
                    long elementIdToRemove = _editGroup.BoundaryElementsId[index];
                    // List.Remove deletes the first entry equal to this id value.
                    _editGroup.BoundaryElementsId.Remove(elementIdToRemove);
                }
            }

            // Update calculation mode and display component
            _editGroup.CalculationMode = this.SelectedCalculationMode;
            _editGroup.HR_DisplayComponent = this.SelectedHRDisplayComponent;

            // Update isolation flag if it exists
            if (_editGroup.GetType().GetProperty("IsIsolated") != null)
            {
                _editGroup.IsIsolated = CalculateEachElementInIsolation;
            }
        }
    }

    private void OkButton_Click(object sender, EventArgs e)
    {
        string groupName = txtGroupName.Text.Trim();

        // Only a changed name is checked with the service, so keeping the existing name in edit
        // mode skips the check; a null original name counts as empty.
        if ((_groupName ?? "") != groupName)
        {
            if (!roomSelectionService.CheckIfNameIsValid(groupName))
            {
                MessageBox.Show("Group name is not valid or already exists.", "Invalid Name", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                // On failure nothing is applied and the dialog stays open, with OK disabled until
                // the next text or row change runs validation again.
                btnOk.Enabled = false;
                return;
            }
        }

        // Clear color and enable button
        txtGroupName.BackColor = System.Drawing.Color.White;
        btnOk.Enabled = true;

        // Set flags
        this.NewGroupName = txtGroupName.Text.Trim();
        
        string? s = cmbCalculationMode.SelectedItem.ToString();
        // Reverses the General Use caption; every other item is already an enum name.
        if (s == "General Use")
        {
            s = "Default";
        }
        else
        {
            s = cmbCalculationMode.SelectedItem.ToString();
        }
        // Enum.Parse throws on a string that is not a member name, and the items come from
        // Enum.GetNames, so they match.
        this.SelectedCalculationMode = (CalculationMode)Enum.Parse(typeof(CalculationMode), s);

        string selectedDisplay = cmbHRDisplayComponent.SelectedItem.ToString();
        if (selectedDisplay == "Automatic")
        {
            this.SelectedHRDisplayComponent = HR_DisplayComponent.Composite;
        }
        else if (selectedDisplay == "Global Illumination")
        {
            this.SelectedHRDisplayComponent = HR_DisplayComponent.Interreflected;
        }
        else if (selectedDisplay == "Direct Only")
        {
            this.SelectedHRDisplayComponent = HR_DisplayComponent.Direct;
        }
        else
        {
            // Names without a friendly caption parse directly.
            this.SelectedHRDisplayComponent = (HR_DisplayComponent)Enum.Parse(typeof(HR_DisplayComponent), selectedDisplay);
        }
        
        this.CalculateEachElementInIsolation = chkCalculateIsolation.Checked;

        // ApplyChanges runs before DialogResult is set, so the group or the service is already
        // updated when the caller sees OK.
        ApplyChanges();
        DialogResult = DialogResult.OK;
    }

    /// <summary>
    /// Method to initialize values from RoomGroup or other sources
    /// </summary>
    public void InitializeValues(string groupName, CalculationMode calcMode, HR_DisplayComponent hrDisplay, bool isCreateMode)
    {
        // Changing the flag here does not resize or rebuild the form, whose height was fixed
        // during construction.
        this._isCreateMode = isCreateMode;
        // When the text differs, setting it raises the TextChanged handler from SetupValidation,
        // which refreshes the OK state, counter and message.
        txtGroupName.Text = groupName;
        // Default maps to its General Use caption, just as in InitializeUI.
        cmbCalculationMode.SelectedItem = calcMode == CalculationMode.Default ? "General Use" : calcMode.ToString();
        string displayComponent = hrDisplay switch
        {
            HR_DisplayComponent.Composite => "Automatic",
            HR_DisplayComponent.Interreflected => "Global Illumination",
            HR_DisplayComponent.Direct => "Direct Only",
            _ => hrDisplay.ToString()
        };
        cmbHRDisplayComponent.SelectedItem = displayComponent;
    }
}
