// Stands in for DevExpress: banded grid views (DevExpress.XtraGrid.Views.BandedGrid); bands order and show the columns of the plain grid.
using System.ComponentModel;
using System.Drawing;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
{
    public enum BandedGridHitTest { None, Row, RowCell, RowIndicator, Column, Band }

    public class BandedGridHitInfo : GridHitInfo
    {
        public new BandedGridHitTest HitTest { get; internal set; }
    }
}

namespace DevExpress.XtraGrid.Views.BandedGrid
{
    public class BandedGridColumn : GridColumn
    {
        public int RowIndex { get; set; }
        public int RowCount { get; set; } = 1;
    }

    public class OptionsBand { public bool FixedWidth { get; set; } }

    public class GridBandColumnCollection : ItemCollection<BandedGridColumn>
    {
        readonly GridBand band;
        internal GridBandColumnCollection(GridBand band) { this.band = band; }
        protected override void InsertItem(int index, BandedGridColumn item) { base.InsertItem(index, item); band.View?.LayoutChanged(); }
    }

    public class GridBand : Component
    {
        bool visible = true;
        int visibleIndex = -1;

        public GridBand() { Columns = new GridBandColumnCollection(this); }

        internal BandedGridView View { get; set; }
        public string Name { get; set; }
        public string Caption { get; set; }
        public int Width { get; set; }
        public int MinWidth { get; set; }
        public GridBandColumnCollection Columns { get; }
        public AppearanceObject AppearanceHeader { get; } = new();
        public OptionsBand OptionsBand { get; } = new();
        public bool Visible { get => visible; set { visible = value; View?.LayoutChanged(); } }
        public int VisibleIndex { get => visibleIndex; set { visibleIndex = value; View?.LayoutChanged(); } }
    }

    public class GridBandCollection : ItemCollection<GridBand>
    {
        readonly BandedGridView view;
        internal GridBandCollection(BandedGridView view) { this.view = view; }
        protected override void InsertItem(int index, GridBand item) { item.View = view; base.InsertItem(index, item); view.LayoutChanged(); }
    }

    public class BandedGridView : GridView
    {
        public BandedGridView() { Bands = new GridBandCollection(this); }

        public GridBandCollection Bands { get; }

        protected override IEnumerable<GridColumn> OrderedVisibleColumns() => Bands.Count == 0 ? base.OrderedVisibleColumns() :
            Bands.Where(b => b.Visible).OrderBy(b => b.VisibleIndex < 0 ? int.MaxValue : b.VisibleIndex).SelectMany(b => b.Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex)).Cast<GridColumn>();

        public new ViewInfo.BandedGridHitInfo CalcHitInfo(Point point)
        {
            var hit = base.CalcHitInfo(point);
            var name = hit.HitTest.ToString();
            var info = new ViewInfo.BandedGridHitInfo { RowHandle = hit.RowHandle, Column = hit.Column,
                HitTest = Enum.IsDefined(typeof(ViewInfo.BandedGridHitTest), name) ? (ViewInfo.BandedGridHitTest)Enum.Parse(typeof(ViewInfo.BandedGridHitTest), name) : default };
            ((GridHitInfo)info).HitTest = hit.HitTest;
            return info;
        }
    }

    public class AdvBandedGridView : BandedGridView { }
}
