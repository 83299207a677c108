// Stands in for DevExpress: appearance, tool tips and shared enums (DevExpress.Utils, .LookAndFeel, .Data) as plain WinForms-based classes.
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace DevExpress.Data
{
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
    public class SelectionChangedEventArgs : EventArgs { }
    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);
    public class GroupRowInfo
    {
        public object GroupValue { get; set; }
        internal XtraGrid.Columns.GridColumn Column { get; set; }
        internal int Level { get; set; }
    }
}

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Flat, UltraFlat, Style3D, Office2003, Skin }

    public class UserLookAndFeel
    {
        public string SkinName { get; set; }
        /// <summary>
        /// These values are only stored. Nothing in this stub paints a skin or style from them,
        /// unlike DevExpress.
        /// </summary>
        public bool UseDefaultLookAndFeel { get; set; } = true;
        public LookAndFeelStyle Style { get; set; } = LookAndFeelStyle.Skin;
    }
}

namespace DevExpress.Utils
{
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum WordWrap { Default, Wrap, NoWrap }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum DefaultBoolean { True, False, Default }
    public enum ToolTipAnchor { Default, Object, Cursor }
    public enum ToolTipLocation { Default, BottomLeft, BottomRight, BottomCenter, TopLeft, TopRight, TopCenter, LeftTop, LeftBottom, RightTop, RightBottom }
    public enum ToolTipType { Default, Standard, SuperTip, Flyout }
    public enum ContextItemVisibility { Auto, Visible, Hidden }
    public enum ContextItemPanel { Center, Top, Bottom, Left, Right }
    public enum ContextItemPosition { Near, Center, Far }
    public enum EditorShowMode { Default, MouseDown, MouseUp, Click, MouseDownFocused }

    public class TextOptions
    {
        public HorzAlignment HAlignment { get; set; }
        public VertAlignment VAlignment { get; set; }
        public WordWrap WordWrap { get; set; }
    }

    public class AppearanceOptions
    {
        public bool UseBackColor { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseBorderColor { get; set; }
        public bool UseFont { get; set; }
        public bool UseTextOptions { get; set; }
    }

    public class AppearanceObject
    {
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Color ForeColor { get; set; }
        public Color ForeColor2 { get; set; }
        public Color BorderColor { get; set; }
        public Font Font { get; set; } = Control.DefaultFont;
        public FontStyle FontStyleDelta { get; set; }
        public LinearGradientMode GradientMode { get; set; }
        public AppearanceOptions Options { get; } = new();
        public TextOptions TextOptions { get; } = new();
    }

    public class SerializableAppearanceObject : AppearanceObject { }

    public class KeyShortcut
    {
        /// <summary>
        /// The key is dropped and nothing is stored, unlike DevExpress, whose shortcut keeps its
        /// key.
        /// </summary>
        public KeyShortcut(Keys key) { }
    }

    public class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = "";

        public string Format(object value) => value is IFormattable f && FormatType != FormatType.None && !string.IsNullOrEmpty(FormatString)
            ? (FormatString.Contains("{") ? string.Format(FormatString, value) : f.ToString(FormatString, null))
            : value?.ToString() ?? "";
    }

    public class ToolTipTitleItem
    {
        public string Text { get; set; }
        public Font Font { get; set; } = Control.DefaultFont;
        public Image Image { get; set; }
    }

    public class SuperToolTip
    {
        public List<ToolTipTitleItem> Items { get; } = new();
        public int MaxWidth { get; set; }
        public Padding Padding { get; set; }
        /// <summary>
        /// A super tip is shown as plain text, with each item's text on its own line. Item fonts,
        /// images and MaxWidth are ignored, whereas DevExpress draws them.
        /// </summary>
        public override string ToString() => string.Join(Environment.NewLine, Items.Select(i => i.Text));
    }

    public class ToolTipControllerShowEventArgs : EventArgs
    {
        public string ToolTip { get; set; }
        public ToolTipLocation ToolTipLocation { get; set; }
        public ToolTipType ToolTipType { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public bool AutoHide { get; set; } = true;
    }

    public class ToolTipControlInfo
    {
        public ToolTipControlInfo(object obj, string text) { Object = obj; Text = text; }
        public object Object { get; }
        public string Text { get; }
        public ToolTipType ToolTipType { get; set; }
    }

    public class ToolTipControllerGetActiveObjectInfoEventArgs : EventArgs
    {
        public ToolTipControllerGetActiveObjectInfoEventArgs(Control control) { SelectedControl = control; }
        public Control SelectedControl { get; }
        public ToolTipControlInfo Info { get; set; }
    }

    public delegate void ToolTipControllerGetActiveObjectInfoEventHandler(object sender, ToolTipControllerGetActiveObjectInfoEventArgs e);

    public class ToolTipController : Component
    {
        readonly ToolTip tip = new();
        Control shownOn;

        public ToolTipController() { }
        public ToolTipController(IContainer container) { container.Add(this); }

        /// <summary>
        /// This is stored but ignored, so tips show their tags as plain text. DevExpress renders
        /// the HTML markup when this is on.
        /// </summary>
        public bool AllowHtmlText { get; set; }
        public event ToolTipControllerGetActiveObjectInfoEventHandler GetActiveObjectInfo;

        internal void SetToolTip(Control control, string text)
        {
            tip.SetToolTip(control, text);
            if (GetActiveObjectInfo is null) return;
            // A control is hooked only if a GetActiveObjectInfo handler was already attached when
            // this runs. Of the returned info, only Text is used, and its ToolTipType is ignored.
            control.MouseMove -= OnMouseMove;
            control.MouseMove += OnMouseMove;
        }

        void OnMouseMove(object sender, MouseEventArgs e)
        {
            var control = (Control)sender;
            var args = new ToolTipControllerGetActiveObjectInfoEventArgs(control);
            GetActiveObjectInfo?.Invoke(this, args);
            if (args.Info is not null && tip.GetToolTip(control) != args.Info.Text) tip.SetToolTip(control, args.Info.Text);
        }

        public void ShowHint(ToolTipControllerShowEventArgs args, Point screenLocation)
        {
            // The tip is shown over the active form, so nothing appears when no form of the
            // application is active. DevExpress shows the hint at the screen point without needing
            // a form.
            var form = Form.ActiveForm;
            if (form is null) return;
            HideHint();
            shownOn = form;
            tip.Show(args.SuperTip?.ToString() ?? args.ToolTip ?? "", form, form.PointToClient(screenLocation));
        }

        public void HideHint()
        {
            if (shownOn is not null) tip.Hide(shownOn);
            shownOn = null;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) tip.Dispose();
            base.Dispose(disposing);
        }
    }

    public class ContextItem
    {
        public string Name { get; set; }
        public ContextItemVisibility Visibility { get; set; }
    }

    public class ContextItemClickEventArgs : EventArgs
    {
        public ContextItemClickEventArgs(ContextItem item) { Item = item; }
        public ContextItem Item { get; }
    }

    public delegate void ContextItemClickEventHandler(object sender, ContextItemClickEventArgs e);
}

namespace DevExpress.Utils.Drawing
{
    public enum ObjectState { Normal, Hot, Pressed, Disabled, Selected }
    public enum ProgressAnimationMode { Default, Cycle, PingPong }

    public class DrawElementInfo { public bool Visible { get; set; } = true; }

    public class ObjectInfoArgs
    {
        public ObjectInfoArgs() { }
        public ObjectInfoArgs(GraphicsCache cache, Rectangle bounds, ObjectState state) { Cache = cache; Bounds = bounds; State = state; }
        public GraphicsCache Cache { get; set; }
        public Rectangle Bounds { get; set; }
        public ObjectState State { get; set; }
        public Graphics Graphics { get => Cache?.Graphics; set => Cache = new GraphicsCache(value); }
    }

    public class HeaderObjectInfoArgs : ObjectInfoArgs
    {
        public List<DrawElementInfo> InnerElements { get; } = new();
        public string Caption { get; set; }
        public void Assign(ObjectInfoArgs info) { Bounds = info.Bounds; Cache = info.Cache; State = info.State; }
    }

    public class GraphicsCache
    {
        public GraphicsCache(Graphics graphics) { Graphics = graphics; }
        public Graphics Graphics { get; }
    }
}

namespace DevExpress.Utils.Extensions
{
    public static class CollectionExtensions
    {
        /// <summary>Replaces the first item that matches with the given item, or adds it when none matches.</summary>
        public static void AddOrReplace<T>(this IList<T> list, Func<T, bool> match, T item)
        {
            for (int i = 0; i < list.Count; i++)
            {
                if (!match(list[i])) continue;
                list[i] = item;
                return;
            }
            list.Add(item);
        }
    }
}
