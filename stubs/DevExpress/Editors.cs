// Stands in for DevExpress: editors (DevExpress.XtraEditors and its Controls/Repository namespaces) over plain WinForms controls.
using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Ellipsis, Close, Right, Left, Up, Down, OK, Plus, Minus, Undo, Redo, Search, Clear, Separator, Delete, Combo, SpinUp, SpinDown, SpinRight, SpinLeft, DropDown, Glyph }
    public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum ProgressViewStyle { Solid, Broken }
    public enum CheckBoxStyle { Default, Custom, SvgToggle1 }
    public enum CheckStyles { Standard, Radio, UserDefined }

    public class EditorButtonImageOptions { public Image Image { get; set; } }

    public class EditorButton
    {
        public EditorButton() : this(ButtonPredefines.Ellipsis) { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft, EditorButtonImageOptions imageOptions, KeyShortcut shortcut,
            AppearanceObject appearance, AppearanceObject appearanceHovered, AppearanceObject appearancePressed, AppearanceObject appearanceDisabled, string toolTip, object tag, SuperToolTip superTip, ToolTipAnchor toolTipAnchor)
        {
            Kind = kind; Caption = caption; Width = width; Enabled = enabled; Visible = visible; ImageOptions = imageOptions; ToolTip = toolTip; Tag = tag;
        }

        public ButtonPredefines Kind { get; set; }
        public string Caption { get; set; } = "";
        public int Width { get; set; } = -1;
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public string ToolTip { get; set; } = "";
        public object Tag { get; set; }
        public EditorButtonImageOptions ImageOptions { get; set; } = new();
        public int Index { get; internal set; }
    }

    public class EditorButtonCollection : Collection<EditorButton>
    {
        public void AddRange(EditorButton[] buttons) { foreach (var b in buttons) Add(b); }
        protected override void InsertItem(int index, EditorButton item) { base.InsertItem(index, item); Renumber(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); Renumber(); }
        void Renumber() { for (int i = 0; i < Count; i++) this[i].Index = i; }
    }

    public class ButtonPressedEventArgs : EventArgs
    {
        public ButtonPressedEventArgs(EditorButton button) { Button = button; }
        public EditorButton Button { get; }
    }

    public delegate void ButtonPressedEventHandler(object sender, ButtonPressedEventArgs e);

    public class ImageComboBoxItem
    {
        public ImageComboBoxItem() { }
        public ImageComboBoxItem(string description, object value, int imageIndex) { Description = description; Value = value; ImageIndex = imageIndex; }
        public string Description { get; set; }
        public object Value { get; set; }
        public int ImageIndex { get; set; } = -1;
        public override string ToString() => Description ?? Value?.ToString() ?? "";
    }

    public class ImageComboBoxItemCollection : Collection<ImageComboBoxItem>
    {
        public void AddEnum(Type enumType) { foreach (var v in Enum.GetValues(enumType)) Add(new ImageComboBoxItem(v.ToString(), v, -1)); }
    }

    public class LookUpColumnInfo
    {
        public LookUpColumnInfo(string fieldName, string caption, int width, FormatType formatType, string formatString, bool visible, HorzAlignment alignment, ColumnSortOrder sortOrder, DefaultBoolean allowSort)
        {
            FieldName = fieldName; Caption = caption; Width = width; Visible = visible;
        }

        public string FieldName { get; }
        public string Caption { get; }
        public int Width { get; }
        public bool Visible { get; }
    }

    public class LookUpColumnInfoCollection : Collection<LookUpColumnInfo>
    {
        public void AddRange(LookUpColumnInfo[] columns) { foreach (var c in columns) Add(c); }
    }

    public class CustomDisplayTextEventArgs : EventArgs
    {
        public CustomDisplayTextEventArgs(object value, string displayText) { Value = value; DisplayText = displayText; }
        public object Value { get; }
        public string DisplayText { get; set; }
    }

    public delegate void CustomDisplayTextEventHandler(object sender, CustomDisplayTextEventArgs e);

    public class BaseContainerValidateEditorEventArgs : CancelEventArgs
    {
        public BaseContainerValidateEditorEventArgs(object value) { Value = value; }
        public object Value { get; set; }
        public bool Valid { get; set; } = true;
        public string ErrorText { get; set; }
    }

    public delegate void BaseContainerValidateEditorEventHandler(object sender, BaseContainerValidateEditorEventArgs e);
}

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItem : Component, ISupportInitialize
    {
        public string Name { get; set; }
        public bool AutoHeight { get; set; } = true;
        public bool ReadOnly { get; set; }
        public string NullText { get; set; } = "";
        public AppearanceObject Appearance { get; } = new();
        public UserLookAndFeel LookAndFeel { get; } = new();
        public FormatInfo DisplayFormat { get; } = new();
        public FormatInfo EditFormat { get; } = new();
        public BorderStyles BorderStyle { get; set; }

        public event EventHandler EditValueChanged;
        public event MouseEventHandler MouseUp;
        public event CustomDisplayTextEventHandler CustomDisplayText;

        internal void RaiseEditValueChanged(BaseEdit editor) => EditValueChanged?.Invoke(editor, EventArgs.Empty);
        internal void RaiseMouseUp(BaseEdit editor, MouseEventArgs e) => MouseUp?.Invoke(editor, e);

        protected internal virtual BaseEdit CreateEditor() => new TextEdit(new RepositoryItemTextEdit());

        internal virtual string GetDisplayText(object sender, object value)
        {
            var text = DisplayFormat.Format(value);
            if (CustomDisplayText is null) return text;
            var args = new CustomDisplayTextEventArgs(value, text);
            CustomDisplayText(sender, args);
            return args.DisplayText;
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        public MaskProperties Mask { get; } = new();
        public string NullValuePrompt { get; set; }
        public bool NullValuePromptShowForEmptyValue { get; set; }
        protected internal override BaseEdit CreateEditor() => new TextEdit(this);
    }

    public class MaskProperties
    {
        public string EditMask { get; set; }
        public bool UseMaskAsDisplayFormat { get; set; }
    }

    public class RepositoryItemMemoEdit : RepositoryItemTextEdit
    {
        protected internal override BaseEdit CreateEditor() => new MemoEdit(this);
    }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public EditorButtonCollection Buttons { get; } = new();
        public TextEditStyles TextEditStyle { get; set; }
        public event ButtonPressedEventHandler ButtonClick;
        public event ButtonPressedEventHandler ButtonPressed;

        internal void RaiseButtonClick(BaseEdit editor, EditorButton button)
        {
            var args = new ButtonPressedEventArgs(button);
            ButtonPressed?.Invoke(editor, args);
            ButtonClick?.Invoke(editor, args);
        }

        protected internal override BaseEdit CreateEditor() => new ButtonEdit(this);
    }

    public class RepositoryItemPopupContainerEdit : RepositoryItemButtonEdit
    {
        protected internal override BaseEdit CreateEditor() => new PopupContainerEdit(this);
    }

    public class RepositoryItemComboBox : RepositoryItemButtonEdit { }

    public class RepositoryItemColorPickEdit : RepositoryItemButtonEdit
    {
        public Color AutomaticColor { get; set; }
    }

    public class RepositoryItemRadioGroup : RepositoryItem { }

    public class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        public decimal Increment { get; set; } = 1;
        public decimal MinValue { get; set; }
        public decimal MaxValue { get; set; }
        public bool IsFloatValue { get; set; } = true;
        public int EditValueChangedDelay { get; set; }
        protected internal override BaseEdit CreateEditor() => new SpinEdit(this);
    }

    public class CheckEditImageOptions
    {
        public Image ImageChecked { get; set; }
        public Image ImageUnchecked { get; set; }
        public Image ImageGrayed { get; set; }
    }

    public class CheckBoxOptions
    {
        public CheckBoxStyle Style { get; set; }
        public Color SvgColorChecked { get; set; }
        public Size SvgImageSize { get; set; }
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        public string Caption { get; set; } = "";
        public CheckEditImageOptions ImageOptions { get; } = new();
        public CheckBoxOptions CheckBoxOptions { get; } = new();
        public CheckStyles CheckStyle { get; set; }
        public object DisplayValueChecked { get; set; }
        public object DisplayValueUnchecked { get; set; }
        public object DisplayValueGrayed { get; set; }
        public bool AllowFocused { get; set; } = true;
        public HorzAlignment GlyphAlignment { get; set; }
        protected internal override BaseEdit CreateEditor() => new CheckEdit(this);
    }

    public class RepositoryItemImageComboBox : RepositoryItemButtonEdit
    {
        public ImageComboBoxItemCollection Items { get; } = new();
        public object SmallImages { get; set; }
        public int DropDownRows { get; set; } = 7;
        public HorzAlignment GlyphAlignment { get; set; }
        protected internal override BaseEdit CreateEditor() => new ImageComboBoxEdit(this);

        internal override string GetDisplayText(object sender, object value) =>
            Items.FirstOrDefault(i => Equals(i.Value, value))?.Description ?? base.GetDisplayText(sender, value);
    }

    public class RepositoryItemLookUpEdit : RepositoryItemButtonEdit
    {
        public object DataSource { get; set; }
        public LookUpColumnInfoCollection Columns { get; } = new();
        public int PopupWidth { get; set; }
        public AppearanceObject AppearanceDropDownHeader { get; } = new();
    }

    public class RepositoryItemProgressBar : RepositoryItem
    {
        public ProgressViewStyle ProgressViewStyle { get; set; }
        public bool ShowTitle { get; set; }
        public int Step { get; set; } = 10;
        public int Minimum { get; set; }
        public int Maximum { get; set; } = 100;
        public Color StartColor { get; set; }
        public Color EndColor { get; set; }
    }

    public class RepositoryItemMarqueeProgressBar : RepositoryItemProgressBar
    {
        public ProgressAnimationMode ProgressAnimationMode { get; set; }
    }

    public class RepositoryItemCollection : Collection<RepositoryItem>
    {
        public void AddRange(RepositoryItem[] items) { foreach (var i in items) Add(i); }
    }
}

namespace DevExpress.XtraEditors.ViewInfo
{
    public class BaseEditViewInfo { public object EditValue { get; set; } }
    public class CheckEditViewInfo : BaseEditViewInfo { }
}

namespace DevExpress.XtraEditors.Container
{
    public class EditorContainer : UserControl
    {
        public RepositoryItemCollection RepositoryItems { get; } = new();
    }
}

namespace DevExpress.XtraEditors
{
    public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }
    public enum DropDownArrowStyle { Default, Show, SplitButton, Hide, ShowVertical }

    public class BaseControl : Control
    {
        ToolTipController toolTipController;
        string toolTip;

        public UserLookAndFeel LookAndFeel { get; } = new();
        public string ToolTip { get => toolTip; set { toolTip = value; toolTipController?.SetToolTip(this, value); } }
        public ToolTipController ToolTipController { get => toolTipController; set { toolTipController = value; value?.SetToolTip(this, toolTip); } }
    }

    public class LabelControl : BaseControl
    {
        public LabelControl() { AutoSize = true; }
        public AppearanceObject Appearance { get; } = new();
        public LabelAutoSizeMode AutoSizeMode { get; set; } = LabelAutoSizeMode.Default;
        public bool AllowHtmlString { get; set; }

        public override bool AutoSize { get => base.AutoSize && AutoSizeMode != LabelAutoSizeMode.None; set => base.AutoSize = value; }
        public override Size GetPreferredSize(Size proposedSize) => TextRenderer.MeasureText(Text, Font) + new Size(2, 2);

        // An auto-sized label keeps its measured size when the form scales to its font; only its place scales.
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified) => base.ScaleControl(factor, AutoSize ? specified & BoundsSpecified.Location : specified);

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (AutoSize) Size = GetPreferredSize(Size.Empty);
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var flags = TextFormatFlags.WordBreak | (Appearance.TextOptions.HAlignment == HorzAlignment.Center ? TextFormatFlags.HorizontalCenter : 0);
            TextRenderer.DrawText(e.Graphics, Text, Appearance.Options.UseFont ? Appearance.Font : Font, ClientRectangle, ForeColor, flags);
            base.OnPaint(e);
        }
    }

    public class SimpleButton : Button
    {
        ToolTipController toolTipController;
        string toolTip;

        public UserLookAndFeel LookAndFeel { get; } = new();
        public AppearanceObject Appearance { get; } = new();
        public string ToolTipTitle { get; set; }
        public string ToolTip { get => toolTip; set { toolTip = value; toolTipController?.SetToolTip(this, value); } }
        public ToolTipController ToolTipController { get => toolTipController; set { toolTipController = value; value?.SetToolTip(this, toolTip); } }
    }

    public class DropDownButton : SimpleButton
    {
        public DropDownArrowStyle DropDownArrowStyle { get; set; }
        public object DropDownControl { get; set; }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (DropDownControl is XtraBars.PopupMenu menu) menu.ShowPopup(PointToScreen(new Point(0, Height)));
        }
    }

    public class CheckButton : CheckBox
    {
        public CheckButton() { Appearance = System.Windows.Forms.Appearance.Button; }
        public UserLookAndFeel LookAndFeel { get; } = new();
        public int GroupIndex { get; set; } = -1;

        protected override void OnCheckedChanged(EventArgs e)
        {
            if (Checked && GroupIndex >= 0 && Parent is not null)
                foreach (var other in Parent.Controls.OfType<CheckButton>().Where(b => b != this && b.GroupIndex == GroupIndex)) other.Checked = false;
            base.OnCheckedChanged(e);
        }
    }

    public class PanelControl : Panel
    {
        public AppearanceObject Appearance { get; } = new();
        public UserLookAndFeel LookAndFeel { get; } = new();
        public BorderStyles BorderStyle { get; set; }
    }

    public class SeparatorControl : Control, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public Color LineColor { get; set; } = SystemColors.ControlDark;
        public int LineThickness { get; set; } = 1;

        protected override void OnPaint(PaintEventArgs e)
        {
            using var pen = new Pen(LineColor, LineThickness);
            e.Graphics.DrawLine(pen, Padding.Left, Height / 2, Width - Padding.Right, Height / 2);
        }
    }

    public static class XtraMessageBox
    {
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => MessageBox.Show(text, caption, buttons, icon);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) => MessageBox.Show(text, caption, buttons, icon, defaultButton);
    }

    public class BaseEdit : BaseControl
    {
        object editValue;
        bool showing;

        protected BaseEdit(RepositoryItem properties) { Item = properties; Size = new Size(100, 20); }

        internal RepositoryItem Item { get; set; }
        public object OldEditValue { get; internal set; }
        internal bool InplaceReadOnly { get; set; }
        internal Control Inner { get; private set; }

        public event EventHandler EditValueChanged;

        public virtual object EditValue
        {
            get => editValue;
            set
            {
                if (Equals(editValue, value)) return;
                editValue = value;
                showing = true;
                try { ShowValue(value); } finally { showing = false; }
                EditValueChanged?.Invoke(this, EventArgs.Empty);
                Item.RaiseEditValueChanged(this);
            }
        }

        internal void SetInitialValue(object value)
        {
            editValue = OldEditValue = value;
            showing = true;
            try { ShowValue(value); } finally { showing = false; }
        }

        protected void SetValueFromInner(object value) { if (!showing) EditValue = value; }
        protected virtual void ShowValue(object value) { }
        public virtual void SelectAll() { }
        // A key typed while the whole text is selected.
        internal virtual void Type(char key) { }

        protected T Host<T>(T inner) where T : Control
        {
            Inner = inner;
            inner.Dock = DockStyle.Fill;
            inner.MouseUp += (s, e) => { OnMouseUp(e); Item.RaiseMouseUp(this, e); };
            inner.Click += (s, e) => OnClick(e);
            Controls.Add(inner);
            return inner;
        }

        // Enter and Escape go to the editor's KeyDown, where a grid's cell editor takes them, before the grid or the form.
        protected override bool ProcessDialogKey(Keys keyData)
        {
            var e = new KeyEventArgs(keyData);
            if (keyData is Keys.Enter or Keys.Escape) OnKeyDown(e);
            return e.Handled || base.ProcessDialogKey(keyData);
        }
    }

    public class TextEdit : BaseEdit
    {
        protected readonly TextBox Box;

        public TextEdit() : this(new RepositoryItemTextEdit()) { }
        protected internal TextEdit(RepositoryItemTextEdit properties) : base(properties)
        {
            Box = Host(new TextBox());
            Box.TextChanged += (s, e) => { if (Box.Text != (EditValue?.ToString() ?? "")) SetValueFromInner(Box.Text); };
        }

        public RepositoryItemTextEdit Properties => (RepositoryItemTextEdit)Item;
        public override string Text { get => Box.Text; set => Box.Text = value; }
        protected override void ShowValue(object value) { Box.ReadOnly = Properties.ReadOnly || InplaceReadOnly; Box.Text = Item.EditFormat.Format(value); }
        public override void SelectAll() => Box.SelectAll();
        internal override void Type(char key) { if (!Box.ReadOnly) Box.SelectedText = key.ToString(); }
    }

    public class MemoEdit : TextEdit
    {
        public MemoEdit() : this(new RepositoryItemMemoEdit()) { }
        protected internal MemoEdit(RepositoryItemMemoEdit properties) : base(properties) { Box.Multiline = true; Box.ScrollBars = ScrollBars.Vertical; }
        public new RepositoryItemMemoEdit Properties => (RepositoryItemMemoEdit)Item;
    }

    public class ButtonEdit : TextEdit
    {
        public ButtonEdit() : this(new RepositoryItemButtonEdit()) { }

        protected internal ButtonEdit(RepositoryItemButtonEdit properties) : base(properties)
        {
            foreach (var button in properties.Buttons.Where(b => b.Visible))
            {
                var control = new Button { Dock = DockStyle.Right, Text = button.Caption == "" ? (button.Kind == ButtonPredefines.Combo ? "▼" : "…") : button.Caption, Enabled = button.Enabled, Image = button.ImageOptions?.Image };
                control.Width = button.Width > 0 ? button.Width : 22;
                control.Click += (s, e) => properties.RaiseButtonClick(this, button);
                new ToolTip().SetToolTip(control, button.ToolTip);
                Controls.Add(control);
            }
            Box.BringToFront();
            Box.ReadOnly = properties.TextEditStyle != TextEditStyles.Standard;
            Box.Visible = properties.TextEditStyle != TextEditStyles.HideTextEditor;
        }

        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)Item;
    }

    public class PopupContainerEdit : ButtonEdit
    {
        public PopupContainerEdit() : this(new RepositoryItemPopupContainerEdit()) { }
        protected internal PopupContainerEdit(RepositoryItemPopupContainerEdit properties) : base(properties) { }
        public new RepositoryItemPopupContainerEdit Properties => (RepositoryItemPopupContainerEdit)Item;
        // Custom display text is for an editor not focused, unless its text editor is disabled: what is typed stays as typed.
        protected override void ShowValue(object value) { base.ShowValue(value); if (!ContainsFocus || Properties.TextEditStyle == TextEditStyles.DisableTextEditor) Box.Text = Item.GetDisplayText(this, value); }
    }

    public class SpinEdit : BaseEdit
    {
        readonly NumericUpDown spin;

        public SpinEdit() : this(new RepositoryItemSpinEdit()) { }

        protected internal SpinEdit(RepositoryItemSpinEdit properties) : base(properties)
        {
            spin = Host(new NumericUpDown { Minimum = decimal.MinValue, Maximum = decimal.MaxValue, DecimalPlaces = 4 });
            spin.ValueChanged += (s, e) => SetValueFromInner(spin.Value);
        }

        public RepositoryItemSpinEdit Properties => (RepositoryItemSpinEdit)Item;
        public decimal Value { get => spin.Value; set => EditValue = value; }
        // Reading the box's value takes the text typed into it.
        public override object EditValue { get { _ = spin.Value; return base.EditValue; } set => base.EditValue = value; }

        protected override void ShowValue(object value)
        {
            var p = Properties;
            spin.Increment = p.Increment;
            if (p.MinValue != 0 || p.MaxValue != 0) { spin.Minimum = p.MinValue; spin.Maximum = p.MaxValue; }
            spin.DecimalPlaces = p.IsFloatValue ? 4 : 0;
            spin.Value = Math.Min(spin.Maximum, Math.Max(spin.Minimum, Convert.ToDecimal(value ?? 0m)));
        }

        public override void SelectAll() => spin.Select(0, spin.Text.Length);
        internal override void Type(char key) { spin.Text = key.ToString(); spin.Select(1, 0); }

        // A designer sets EditValue before the range and decimals; all are set once the handle is made.
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); SetInitialValue(EditValue); }
    }

    public class CheckEdit : BaseEdit
    {
        readonly CheckBox box;

        public CheckEdit() : this(new RepositoryItemCheckEdit()) { }

        protected internal CheckEdit(RepositoryItemCheckEdit properties) : base(properties)
        {
            box = Host(new CheckBox { Text = properties.Caption });
            box.CheckedChanged += (s, e) => { SetValueFromInner(box.Checked); OnCheckedChanged(); };
            EditValue = false;
        }

        public RepositoryItemCheckEdit Properties => (RepositoryItemCheckEdit)Item;
        public event EventHandler CheckedChanged;
        public bool Checked { get => box.Checked; set => EditValue = value; }
        public override string Text { get => box.Text; set => box.Text = value; }
        protected override void ShowValue(object value) { box.Checked = value is true; box.Text = Properties.Caption == "" ? box.Text : Properties.Caption; }
        void OnCheckedChanged() => CheckedChanged?.Invoke(this, EventArgs.Empty);
    }

    public class ImageComboBoxEdit : BaseEdit
    {
        readonly ComboBox combo;

        public ImageComboBoxEdit() : this(new RepositoryItemImageComboBox()) { }

        protected internal ImageComboBoxEdit(RepositoryItemImageComboBox properties) : base(properties)
        {
            combo = Host(new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            combo.Items.AddRange(properties.Items.ToArray());
            combo.SelectedIndexChanged += (s, e) => SetValueFromInner((combo.SelectedItem as ImageComboBoxItem)?.Value);
        }

        public RepositoryItemImageComboBox Properties => (RepositoryItemImageComboBox)Item;
        protected override void ShowValue(object value) => combo.SelectedItem = Properties.Items.FirstOrDefault(i => Equals(i.Value, value));
    }

    public class LookUpEdit : BaseEdit
    {
        readonly ComboBox combo;

        public LookUpEdit() : base(new RepositoryItemLookUpEdit())
        {
            combo = Host(new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            combo.Format += (s, e) => e.Value = string.Join("  ", Properties.Columns.Where(c => c.Visible).Select(c => TypeDescriptor.GetProperties(e.ListItem).Find(c.FieldName, true)?.GetValue(e.ListItem)));
            combo.DropDown += (s, e) =>
            {
                combo.Items.Clear();
                if (Properties.DataSource is IEnumerable items) foreach (var item in items) combo.Items.Add(item);
                combo.DropDownWidth = Math.Max(Width, Properties.PopupWidth);
                combo.SelectedItem = EditValue;
            };
            combo.SelectionChangeCommitted += (s, e) => EditValue = combo.SelectedItem;
        }

        public RepositoryItemLookUpEdit Properties => (RepositoryItemLookUpEdit)Item;

        protected override void ShowValue(object value)
        {
            if (value is not null && !combo.Items.Contains(value)) combo.Items.Add(value);
            combo.SelectedItem = value;
            if (value is null) combo.Text = Properties.NullText;
        }
    }

    public class ProgressBarControl : BaseEdit
    {
        public ProgressBarControl() : this(new RepositoryItemProgressBar()) { }
        protected ProgressBarControl(RepositoryItemProgressBar properties) : base(properties) { SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true); }

        public RepositoryItemProgressBar Properties => (RepositoryItemProgressBar)Item;
        public int Position { get => Convert.ToInt32(EditValue ?? 0); set => EditValue = value; }
        protected override void ShowValue(object value) => Invalidate();

        protected override void OnPaint(PaintEventArgs e)
        {
            var p = Properties;
            e.Graphics.Clear(BackColor);
            double fraction = p.Maximum > p.Minimum ? Math.Max(0, Math.Min(1, (Convert.ToDouble(EditValue ?? 0) - p.Minimum) / (p.Maximum - p.Minimum))) : 0;
            var color = p.StartColor.IsEmpty ? SystemColors.Highlight : p.StartColor;
            using (var brush = new SolidBrush(color)) e.Graphics.FillRectangle(brush, 1, 1, (int)((Width - 2) * fraction), Height - 2);
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
            if (p.ShowTitle) TextRenderer.DrawText(e.Graphics, p.DisplayFormat.Format(EditValue ?? 0), Font, ClientRectangle, ForeColor);
            base.OnPaint(e);
        }
    }

    public class MarqueeProgressBarControl : BaseEdit
    {
        public MarqueeProgressBarControl() : base(new RepositoryItemMarqueeProgressBar()) { Host(new ProgressBar { Style = ProgressBarStyle.Marquee }); }
        public RepositoryItemMarqueeProgressBar Properties => (RepositoryItemMarqueeProgressBar)Item;
    }
}
