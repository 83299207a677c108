// Stands in for DevExpress: menus, docking, accordion navigation, tabs and the property grid (DevExpress.XtraBars, .XtraTab, .XtraVerticalGrid) over WinForms.
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraBars
{
    /// <summary>
    /// Form is only stored here. Unlike DevExpress, this stub creates no bars or menus on the form,
    /// and the manager does not track its items.
    /// </summary>
    public class BarManager : Component
    {
        public Control Form { get; set; }
    }

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item) { Item = item; }
        public BarItem Item { get; }
    }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class BarItem : Component
    {
        public string Caption { get; set; }
        public event ItemClickEventHandler ItemClick;
        internal void PerformClick() => ItemClick?.Invoke(this, new ItemClickEventArgs(this));
    }

    public class BarButtonItem : BarItem
    {
        public BarButtonItem(BarManager manager, string caption) { Manager = manager; Caption = caption; }
        public BarManager Manager { get; }
    }

    public class PopupMenu : Component
    {
        readonly ContextMenuStrip menu = new();

        public BarManager Manager { get; set; }
        public bool Visible => menu.Visible;

        public void AddItem(BarItem item) => menu.Items.Add(item.Caption, null, (s, e) => item.PerformClick());
        public void AddItems(BarItem[] items) { foreach (var item in items) AddItem(item); }
        internal void ShowPopup(Point screenLocation) => menu.Show(screenLocation);
        public void HidePopup() => menu.Close();

        protected override void Dispose(bool disposing)
        {
            if (disposing) menu.Dispose();
            base.Dispose(disposing);
        }
    }
}

namespace DevExpress.XtraBars.Docking
{
    /// <summary>
    /// This is an empty panel. Unlike the DevExpress dock panel, it cannot float, dock against
    /// other panels or auto-hide.
    /// </summary>
    public class DockPanel : Panel { }
}

namespace DevExpress.XtraBars.Navigation
{
    public enum ElementStyle { Group, Item }
    public enum ExpandElementMode { Single, Multiple }
    public enum ActiveGroupDisplayMode { Default, GroupHeaderAndContent, OnlyGroupContent }
    public enum HeaderElementType { Text, Image, HeaderControl, ContextButtons }

    public class AccordionAppearances
    {
        public AppearanceObject AccordionControl { get; } = new();
        public AccordionGroupAppearances Group { get; } = new();
        public AccordionGroupAppearances Item { get; } = new();
    }

    public class AccordionGroupAppearances
    {
        public AppearanceObject Normal { get; } = new();
        public AppearanceObject Hovered { get; } = new();
        public AppearanceObject Pressed { get; } = new();
    }

    public class AccordionOptionsFooter { public ActiveGroupDisplayMode ActiveGroupDisplayMode { get; set; } }

    public class HeaderElementInfo
    {
        public HeaderElementInfo(HeaderElementType type) { Type = type; }
        public HeaderElementType Type { get; }
    }

    public class ContextItemAlignmentOptions
    {
        public ContextItemPanel Panel { get; set; }
        public ContextItemPosition Position { get; set; }
    }

    public class ContextItemImageOptions { public Image Image { get; set; } }
    public class ContextItemImageOptionsCollection { public ContextItemImageOptions ItemNormal { get; } = new(); }

    public class AccordionContextButton : ContextItem
    {
        public Guid Id { get; set; }
        public ContextItemAlignmentOptions AlignmentOptions { get; } = new();
        public ContextItemImageOptionsCollection ImageOptionsCollection { get; } = new();
        public string ToolTip { get; set; }
        internal Button Control { get; set; }
    }

    public class AccordionControlElementCollection : Collection<AccordionControlElement>
    {
        readonly Action changed;
        internal AccordionControlElementCollection(Action changed) { this.changed = changed; }
        public void AddRange(AccordionControlElement[] elements) { foreach (var e in elements) Add(e); }
        protected override void InsertItem(int index, AccordionControlElement item) { base.InsertItem(index, item); changed(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); changed(); }
    }

    public class AccordionControlElement : Component
    {
        bool expanded, visible = true, headerVisible = true;
        string text;

        public AccordionControlElement() { Elements = new(() => Owner?.LayoutElements()); }

        internal AccordionControl Owner { get; set; }
        internal Button Header { get; set; }
        public string Name { get; set; }
        /// <summary>
        /// Style is ignored here: groups and items get the same flat header button. DevExpress
        /// draws groups and items differently.
        /// </summary>
        public ElementStyle Style { get; set; }
        public AccordionContentContainer ContentContainer { get; set; }
        public AccordionControlElementCollection Elements { get; }
        public List<AccordionContextButton> ContextButtons { get; } = new();
        /// <summary>
        /// The layout keeps this list but never reads it, and always shows text with the context
        /// buttons at the right. In DevExpress, the template sets which parts a header shows and in
        /// what order.
        /// </summary>
        public List<HeaderElementInfo> HeaderTemplate { get; } = new();
        public string Text { get => text; set { text = value; if (Header is not null) Header.Text = value; } }
        public bool Expanded { get => expanded; set { if (expanded == value) return; expanded = value; Owner?.OnExpandedChanged(this); } }
        public bool Visible { get => visible; set { visible = value; Owner?.LayoutElements(); } }
        public bool HeaderVisible { get => headerVisible; set { headerVisible = value; Owner?.LayoutElements(); } }
    }

    public class AccordionContentContainer : Panel
    {
        public AppearanceObject Appearance { get; } = new();
    }

    public class ExpandStateChangedEventArgs : EventArgs
    {
        public ExpandStateChangedEventArgs(AccordionControlElement element) { Element = element; }
        public AccordionControlElement Element { get; }
    }

    public delegate void ExpandStateChangedEventHandler(object sender, ExpandStateChangedEventArgs e);

    public class AccordionControlContextButtonCustomizeEventArgs : EventArgs
    {
        public AccordionControlContextButtonCustomizeEventArgs(ContextItem item) { ContextItem = item; }
        public ContextItem ContextItem { get; }
    }

    public delegate void AccordionControlContextButtonCustomizeEventHandler(object sender, AccordionControlContextButtonCustomizeEventArgs e);

    public class AccordionControl : Panel, ISupportInitialize
    {
        int updating;

        public AccordionControl() { AutoScroll = true; Elements = new(LayoutElements); }

        public AccordionControlElementCollection Elements { get; }
        /// <summary>
        /// Appearance, LookAndFeel, DistanceBetweenRootGroups and AllowHtmlText are only stored,
        /// because this stub's layout never reads them. DevExpress uses them for drawing and
        /// spacing.
        /// </summary>
        public AccordionAppearances Appearance { get; } = new();
        public UserLookAndFeel LookAndFeel { get; } = new();
        public AccordionOptionsFooter OptionsFooter { get; } = new();
        public ExpandElementMode ExpandElementMode { get; set; } = ExpandElementMode.Single;
        public int DistanceBetweenRootGroups { get; set; }
        public bool AllowHtmlText { get; set; }

        public event ExpandStateChangedEventHandler ExpandStateChanged;
        public event ContextItemClickEventHandler ContextButtonClick;
        public event AccordionControlContextButtonCustomizeEventHandler ContextButtonCustomize;

        public void BeginUpdate() => updating++;
        public void EndUpdate() { if (--updating <= 0) { updating = 0; LayoutElements(); } }
        public void BeginInit() => BeginUpdate();
        public void EndInit() => EndUpdate();

        internal void OnExpandedChanged(AccordionControlElement element)
        {
            ExpandStateChanged?.Invoke(this, new ExpandStateChangedEventArgs(element));
            LayoutElements();
        }

        AccordionControlElement Parent(AccordionControlElement element) => All(Elements).FirstOrDefault(e => e.Elements.Contains(element));

        static IEnumerable<AccordionControlElement> All(IEnumerable<AccordionControlElement> elements) => elements.SelectMany(e => new[] { e }.Concat(All(e.Elements)));

        protected override void OnResize(EventArgs eventargs) { base.OnResize(eventargs); LayoutElements(); }

        internal void LayoutElements()
        {
            if (updating > 0) return;
            SuspendLayout();
            foreach (var control in Controls.OfType<Control>().ToList()) control.Visible = false;
            int y = AutoScrollPosition.Y;
            foreach (var element in Elements) Place(element, 0, ref y);
            ResumeLayout();
        }

        void Place(AccordionControlElement element, int indent, ref int y)
        {
            element.Owner = this;
            if (!element.Visible) return;
            if (element.HeaderVisible)
            {
                if (element.Header is null)
                {
                    element.Header = new Button { Text = element.Text, TextAlign = ContentAlignment.MiddleLeft, FlatStyle = FlatStyle.Flat, Height = 26 };
                    element.Header.Click += (s, e) => OnHeaderClick(element);
                    Controls.Add(element.Header);
                }
                element.Header.SetBounds(indent, y, ClientSize.Width - indent, element.Header.Height);
                element.Header.Visible = true;
                int right = ClientSize.Width;
                foreach (var button in element.ContextButtons)
                {
                    ContextButtonCustomize?.Invoke(this, new AccordionControlContextButtonCustomizeEventArgs(button));
                    if (button.Visibility == ContextItemVisibility.Hidden) continue;
                    if (button.Control is null)
                    {
                        button.Control = new Button { Image = button.ImageOptionsCollection.ItemNormal.Image, Text = button.ImageOptionsCollection.ItemNormal.Image is null ? "…" : "", FlatStyle = FlatStyle.Flat };
                        button.Control.Click += (s, e) => ContextButtonClick?.Invoke(this, new ContextItemClickEventArgs(button));
                        new ToolTip().SetToolTip(button.Control, button.ToolTip);
                        Controls.Add(button.Control);
                    }
                    right -= element.Header.Height;
                    button.Control.SetBounds(right, y, element.Header.Height, element.Header.Height);
                    button.Control.Visible = true;
                    button.Control.BringToFront();
                }
                y += element.Header.Height;
            }
            if (!element.Expanded && element.HeaderVisible) return;
            foreach (var child in element.Elements) Place(child, indent + 12, ref y);
            if (element.ContentContainer is { } content)
            {
                if (content.Parent != this) Controls.Add(content);
                content.SetBounds(indent, y, ClientSize.Width - indent, content.Height);
                content.Visible = true;
                y += content.Height;
            }
        }

        // Single mode applies to the user's clicks: code may open several elements, as the forms' designers do.
        void OnHeaderClick(AccordionControlElement element)
        {
            element.Expanded = !element.Expanded;
            if (element.Expanded && ExpandElementMode == ExpandElementMode.Single)
                foreach (var sibling in (Parent(element)?.Elements ?? Elements).Where(e => e != element && e.Expanded)) sibling.Expanded = false;
        }

        public override void Refresh() { LayoutElements(); base.Refresh(); }
    }
}

namespace DevExpress.XtraTab
{
    public class XtraTabPageImageOptions { public Image Image { get; set; } }

    public class XtraTabPage : TabPage
    {
        TabControl owner;
        bool visible = true;

        public XtraTabPageImageOptions ImageOptions { get; } = new();
        public bool PageEnabled { get => Enabled; set => Enabled = value; }

        public bool PageVisible
        {
            get => visible;
            set
            {
                visible = value;
                owner ??= Parent as TabControl;
                if (owner is null) return;
                // Hiding removes the page from TabPages, and showing adds it back at the end, so
                // the order and indices of pages change. DevExpress keeps a hidden page in the
                // collection and only hides its tab.
                if (!value) owner.TabPages.Remove(this);
                else if (!owner.TabPages.Contains(this)) owner.TabPages.Add(this);
            }
        }
    }

    public class XtraTabControl : TabControl, ISupportInitialize
    {
        public XtraTabPage SelectedTabPage { get => SelectedTab as XtraTabPage; set => SelectedTab = value; }
        /// <summary>
        /// Both calls are empty here, so designer code between them takes effect at once instead of
        /// being deferred as in DevExpress.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraVerticalGrid
{
    public enum PropertySort { NoSort, Alphabetical, Categorized, CategorizedAlphabetical }

    public class PGridAppearanceCollection
    {
        public AppearanceObject Empty { get; } = new();
        public AppearanceObject ModifiedRow { get; } = new();
        public AppearanceObject ModifiedRecordValue { get; } = new();
        public AppearanceObject ReadOnlyRow { get; } = new();
        public AppearanceObject ReadOnlyRecordValue { get; } = new();
        public AppearanceObject RecordValue { get; } = new();
    }

    public class PGridOptionsView
    {
        public bool ShowRootCategories { get; set; } = true;
        public DefaultBoolean AllowReadOnlyRowAppearance { get; set; }
        public int LevelIndent { get; set; }
    }

    public class PGridOptionsBehavior
    {
        readonly PropertyGrid grid;
        internal PGridOptionsBehavior(PropertyGrid grid) { this.grid = grid; }
        /// <summary>
        /// This is stored but never applied, so the grid stays editable when it is false. In
        /// DevExpress, false makes the cells read-only.
        /// </summary>
        public bool Editable { get; set; } = true;
        public PropertySort PropertySort
        {
            get => grid.PropertySort == System.Windows.Forms.PropertySort.NoSort ? PropertySort.NoSort : (PropertySort)(int)grid.PropertySort;
            set => grid.PropertySort = (System.Windows.Forms.PropertySort)(int)value;
        }
    }

    public class PropertyGridControl : PropertyGrid, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        object selected;
        readonly HashSet<string> hidden = new();

        public PropertyGridControl()
        {
            OptionsBehavior = new(this);
            PropertyValueChanged += (s, e) => CellValueChanged?.Invoke(this, new Events.CellValueChangedEventArgs(e.ChangedItem?.PropertyDescriptor?.Name, e.ChangedItem?.Value));
        }

        public PGridAppearanceCollection Appearance { get; } = new();
        public PGridOptionsView OptionsView { get; } = new();
        public PGridOptionsBehavior OptionsBehavior { get; }
        public UserLookAndFeel LookAndFeel { get; } = new();
        public RepositoryItemCollection RepositoryItems { get; } = new();
        public Rows.DefaultEditorCollection DefaultEditors { get; } = new();
        public int RecordWidth { get; set; }
        public int RowHeaderWidth { get; set; }
        public event Events.CellValueChangedEventHandler CellValueChanged;

        public new object SelectedObject
        {
            get => selected;
            set { selected = value; hidden.Clear(); Show(); }
        }

        /// <summary>
        /// Each read builds a new flat collection, so adding or removing rows on it changes nothing
        /// in the grid, unlike DevExpress. Only a row's Visible setter reaches the grid, and it
        /// works by hiding the property through the filter descriptor.
        /// </summary>
        public Rows.VGridRows Rows => new(selected is null ? new List<Rows.BaseRow>() :
            TypeDescriptor.GetProperties(selected).Cast<PropertyDescriptor>().Where(p => p.IsBrowsable)
                .Select(p => new Rows.BaseRow(p.Name, !hidden.Contains(p.Name), visible => { if (visible) hidden.Remove(p.Name); else hidden.Add(p.Name); Show(); })).ToList());

        public IEnumerable<Rows.BaseRow> VisibleRows => Rows.Where(r => r.Visible).ToList();

        void Show() => base.SelectedObject = selected is null ? null : hidden.Count == 0 ? selected : new Filter(selected, hidden);

        /// <summary>
        /// This only repaints the grid. Unlike DevExpress, it fits no widths to the content.
        /// </summary>
        public void BestFit() => Refresh();
        public void ExpandAllRows() => ExpandAllGridItems();

        protected override void Dispose(bool disposing)
        {
            if (disposing) DefaultEditors.Clear();
            base.Dispose(disposing);
        }

        class Filter : CustomTypeDescriptor
        {
            readonly object target;
            readonly HashSet<string> hidden;
            public Filter(object target, HashSet<string> hidden) : base(TypeDescriptor.GetProvider(target).GetTypeDescriptor(target)) { this.target = target; this.hidden = hidden; }
            public override PropertyDescriptorCollection GetProperties(Attribute[] attributes) => new(base.GetProperties(attributes).Cast<PropertyDescriptor>().Where(p => !hidden.Contains(p.Name)).ToArray());
            public override PropertyDescriptorCollection GetProperties() => GetProperties(null);
            public override object GetPropertyOwner(PropertyDescriptor pd) => target;
        }
    }

    public class PropertyDescriptionControl : Control
    {
        public PropertyGridControl PropertyGrid { get; set; }
    }
}

namespace DevExpress.XtraVerticalGrid.Events
{
    public class CellValueChangedEventArgs : EventArgs
    {
        public CellValueChangedEventArgs(string fieldName, object value) { FieldName = fieldName; Value = value; }
        public string FieldName { get; }
        public object Value { get; }
    }

    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);
}

namespace DevExpress.XtraVerticalGrid.Rows
{
    public class RowProperties
    {
        internal RowProperties(string fieldName) { FieldName = fieldName; }
        public string FieldName { get; }
    }

    public class BaseRow
    {
        readonly Action<bool> setVisible;
        bool visible;
        internal BaseRow(string fieldName, bool visible, Action<bool> setVisible) { Properties = new(fieldName); this.visible = visible; this.setVisible = setVisible; }
        public RowProperties Properties { get; }
        public bool Visible { get => visible; set { visible = value; setVisible(value); } }
    }

    public class VGridRows : System.Collections.ObjectModel.Collection<BaseRow>
    {
        internal VGridRows(IList<BaseRow> rows) : base(rows) { }
    }

    public class DefaultEditor
    {
        public DefaultEditor(Type editingType, RepositoryItem editor) { EditingType = editingType; Editor = editor; }
        public Type EditingType { get; }
        public RepositoryItem Editor { get; }
        internal TypeDescriptionProvider Provider;
    }

    /// <summary>
    /// While its grid lives, a row whose type has a button editor shows that editor's "…" button (a modal editor of the type),
    /// whose press raises the editor's ButtonClick; the row then shows the value the handler left.
    /// </summary>
    public class DefaultEditorCollection : Collection<DefaultEditor>
    {
        public void AddRange(DefaultEditor[] editors) { foreach (var e in editors) Add(e); }

        protected override void InsertItem(int index, DefaultEditor item)
        {
            base.InsertItem(index, item);
            // The provider is registered for the type across the whole process. While it is in
            // place, every PropertyGrid that shows that type gets the button, not only this grid
            // as in DevExpress.
            if (item.Editor is RepositoryItemButtonEdit button) TypeDescriptor.AddProvider(item.Provider = new ButtonEditorProvider(item.EditingType, button), item.EditingType);
        }

        protected override void ClearItems()
        {
            // Mono's property descriptors keep the editor they found until the type is refreshed.
            foreach (var e in this.Where(e => e.Provider != null)) { TypeDescriptor.RemoveProvider(e.Provider, e.EditingType); TypeDescriptor.Refresh(e.EditingType); }
            base.ClearItems();
        }

        class ButtonEditorProvider(Type type, RepositoryItemButtonEdit button) : TypeDescriptionProvider(TypeDescriptor.GetProvider(type))
        {
            public override ICustomTypeDescriptor GetTypeDescriptor(Type objectType, object instance) => new Descriptor(base.GetTypeDescriptor(objectType, instance), new Editor(button));
        }

        class Descriptor(ICustomTypeDescriptor parent, UITypeEditor editor) : CustomTypeDescriptor(parent)
        {
            public override object GetEditor(Type editorBaseType) => editorBaseType == typeof(UITypeEditor) ? editor : base.GetEditor(editorBaseType);
        }

        class Editor(RepositoryItemButtonEdit button) : UITypeEditor
        {
            public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) => UITypeEditorEditStyle.Modal;

            public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
            {
                // This always raises the editor's first button. The result is read back from the
                // property, so a handler changes the row only by writing the property on the
                // instance.
                button.RaiseButtonClick(null, button.Buttons[0]);
                return context.PropertyDescriptor.GetValue(context.Instance);
            }
        }
    }
}
