// Stands in for the Revit API (Autodesk.Revit.DB views, sheets, schedules, printing and PDF export): plain data holders.
using System.Collections;

namespace Autodesk.Revit.DB
{
    public enum ViewType { Undefined, FloorPlan, CeilingPlan, Elevation, ThreeD, Schedule, DrawingSheet, ProjectBrowser, Report, DraftingView, Legend, SystemBrowser, EngineeringPlan, AreaPlan, Section, Detail, CostReport, LoadsReport, PresureLossReport, ColumnSchedule, PanelSchedule, Walkthrough, Rendering, SystemsAnalysisReport, Internal }

    public class View : Element
    {
        internal readonly Dictionary<long, OverrideGraphicSettings> Overrides = new Dictionary<long, OverrideGraphicSettings>();
        internal ElementId GenLevelId = ElementId.InvalidElementId;
        ElementId template = ElementId.InvalidElementId, analysisStyle = ElementId.InvalidElementId;
        public ViewType ViewType { get; internal set; }
        public bool IsTemplate { get; internal set; }
        public ElementId ViewTemplateId { get => template; set { var old = template; template = value; Document.Changed(this, () => template = old); } }
        public ElementId AnalysisDisplayStyleId { get => analysisStyle; set { var old = analysisStyle; analysisStyle = value; Document.Changed(this, () => analysisStyle = old); } }
        public Level GenLevel => Document.GetElement(GenLevelId) as Level;
        public SketchPlane SketchPlane { get; set; }
        public XYZ ViewDirection { get; internal set; } = -XYZ.BasisZ;
        public XYZ UpDirection { get; internal set; } = XYZ.BasisY;
        public XYZ RightDirection { get; internal set; } = XYZ.BasisX;
        public XYZ Origin { get; internal set; } = XYZ.Zero;
        public int Scale { get; set; } = 100;
        /// <summary>
        /// Always InvalidElementId in this stub, so no view reports a primary view, while Revit
        /// returns the primary view's id for a dependent view.
        /// </summary>
        public ElementId GetPrimaryViewId() => ElementId.InvalidElementId;
        public bool IsGraphical() => ViewType != ViewType.ProjectBrowser && ViewType != ViewType.SystemBrowser && ViewType != ViewType.Schedule && ViewType != ViewType.Internal && ViewType != ViewType.Undefined;
        public void SetDefaultWorkPlane() { SketchPlane = SketchPlane.Create(Document, Plane.CreateByNormalAndOrigin(-ViewDirection, Origin)); }
        /// <summary>
        /// Stores the overrides with no transaction check and records no change for undo, while
        /// Revit needs an open transaction to set element overrides.
        /// </summary>
        public void SetElementOverrides(ElementId elementId, OverrideGraphicSettings overrideGraphicSettings) => Overrides[elementId.Value] = overrideGraphicSettings;
        public bool GetCategoryHidden(ElementId categoryId) => Document.Settings.Categories.Find(categoryId.Value)?.HiddenIn.Contains(Id.Value) ?? false;
        public void SetCategoryHidden(ElementId categoryId, bool hide) => Document.Settings.Categories.Find(categoryId.Value)?.set_Visible(this, !hide);
        // What a view shows: its own view-specific elements and the model elements with geometry (rooms in plans only),
        // unless hidden in it or of a category hidden in it.
        internal bool Shows(Element e)
        {
            if (e.Category == null || e is View || e is ElementType || e.IsHidden(this) || !e.Category.get_Visible(this)) return false;
            if (e.OwnerViewId != ElementId.InvalidElementId) return e.OwnerViewId == Id;
            return e.Geometry.Count > 0 || e is Instance || (e is SpatialElement && this is ViewPlan);
        }
    }

    public class View3D : View
    {
        public bool IsPerspective { get; internal set; }
        public static View3D CreateIsometric(Document document, ElementId viewFamilyTypeId)
        {
            var v = new View3D { ViewType = ViewType.ThreeD, Name = "{3D}", ViewDirection = new XYZ(-1, 1, -1).Normalize(), TypeId = viewFamilyTypeId };
            v.RightDirection = new XYZ(1, 1, 0).Normalize(); v.UpDirection = v.RightDirection.CrossProduct(v.ViewDirection).Normalize();
            return document.AddElement(v, BuiltInCategory.OST_Views);
        }
    }

    public enum HorizontalAlignmentStyle { Left, Center, Right }

    public enum PlanViewPlane { TopClipPlane, CutPlane, BottomClipPlane, UnderlayBottom, ViewDepthPlane }

    public class PlanViewRange
    {
        internal readonly Dictionary<PlanViewPlane, double> Offsets = new Dictionary<PlanViewPlane, double> { [PlanViewPlane.TopClipPlane] = 7.5, [PlanViewPlane.CutPlane] = 4, [PlanViewPlane.BottomClipPlane] = 0, [PlanViewPlane.ViewDepthPlane] = 0 };
        internal ElementId Level = ElementId.InvalidElementId;
        public double GetOffset(PlanViewPlane planViewPlane) => Offsets.TryGetValue(planViewPlane, out var d) ? d : 0;
    }

    public class ViewPlan : View
    {
        internal PlanViewRange Range = new PlanViewRange();
        public PlanViewRange GetViewRange() => Range;
    }

    public class ViewDrafting : View
    {
        public static ViewDrafting Create(Document document, ElementId viewFamilyTypeId) =>
            document.AddElement(new ViewDrafting { ViewType = ViewType.DraftingView, Name = "Drafting View", TypeId = viewFamilyTypeId }, BuiltInCategory.OST_Views);
    }

    public class ViewSheet : View
    {
        internal List<ElementId> Placed = new List<ElementId>();
        public string SheetNumber { get; set; } = "";
        public ISet<ElementId> GetAllPlacedViews() => new HashSet<ElementId>(Placed);
    }

    public enum ScheduleFieldType { Instance, ElementType, Count, ViewBased, Formula, Percentage, Room, FromRoom, ToRoom, ProjectInfo, Material, MaterialQuantity, RevitLinkInstance, RevitLinkType, StructuralMaterial, Space, Analytical }

    public class ScheduleField
    {
        public string ColumnHeading { get; set; } = "";
        public ElementId ParameterId { get; internal set; } = ElementId.InvalidElementId;
        public ScheduleFieldType FieldType { get; internal set; }
        public bool IsHidden { get; set; }
        /// <summary>
        /// Returns the column heading here, while Revit's GetName gives the field's own name, which
        /// stays the same when the heading is edited.
        /// </summary>
        public string GetName() => ColumnHeading;
    }

    public class ScheduleFilter { }

    public class ScheduleDefinition
    {
        internal readonly List<ScheduleField> Fields = new List<ScheduleField>();
        public int GetFieldCount() => Fields.Count;
        public ScheduleField GetField(int index) => Fields[index];
        /// <summary>
        /// Any field type and parameter id are accepted here, while Revit throws for a field that
        /// cannot be added to the schedule.
        /// </summary>
        public ScheduleField AddField(ScheduleFieldType fieldType, ElementId parameterId)
        {
            var field = new ScheduleField { FieldType = fieldType, ParameterId = parameterId };
            Fields.Add(field);
            return field;
        }
    }

    public class ViewSchedule : View
    {
        public ScheduleDefinition Definition { get; } = new ScheduleDefinition();
        public ElementId CategoryId { get; private set; } = ElementId.InvalidElementId;
        public static ViewSchedule CreateSchedule(Document document, ElementId categoryId) =>
            document.AddElement(new ViewSchedule { ViewType = ViewType.Schedule, Name = "Schedule", CategoryId = categoryId }, BuiltInCategory.OST_Views);
    }

    public class ViewSet : IEnumerable<View>
    {
        readonly List<View> items = new List<View>();
        public int Size => items.Count;
        public bool IsEmpty => items.Count == 0;
        public bool Insert(View view) { if (items.Contains(view)) return false; items.Add(view); return true; }
        public bool Contains(View view) => items.Contains(view);
        public IEnumerator<View> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class OverrideGraphicSettings
    {
        internal readonly Dictionary<string, object> Values = new Dictionary<string, object>();
        OverrideGraphicSettings Put(string key, object value) { Values[key] = value; return this; }
        public OverrideGraphicSettings SetCutBackgroundPatternColor(Color color) => Put("CutBackgroundPatternColor", color);
        public OverrideGraphicSettings SetCutBackgroundPatternId(ElementId id) => Put("CutBackgroundPatternId", id);
        public OverrideGraphicSettings SetCutForegroundPatternColor(Color color) => Put("CutForegroundPatternColor", color);
        public OverrideGraphicSettings SetCutForegroundPatternId(ElementId id) => Put("CutForegroundPatternId", id);
        public OverrideGraphicSettings SetCutLineColor(Color color) => Put("CutLineColor", color);
        public OverrideGraphicSettings SetProjectionLineColor(Color color) => Put("ProjectionLineColor", color);
        public OverrideGraphicSettings SetSurfaceBackgroundPatternColor(Color color) => Put("SurfaceBackgroundPatternColor", color);
        public OverrideGraphicSettings SetSurfaceBackgroundPatternId(ElementId id) => Put("SurfaceBackgroundPatternId", id);
        public OverrideGraphicSettings SetSurfaceForegroundPatternColor(Color color) => Put("SurfaceForegroundPatternColor", color);
        public OverrideGraphicSettings SetSurfaceForegroundPatternId(ElementId id) => Put("SurfaceForegroundPatternId", id);
    }

    public enum PrintRange { Current, Visible, Select }

    public class ViewSheetSet : Element { public ViewSet Views { get; set; } = new ViewSet(); }

    public class ViewSheetSetting
    {
        public ViewSheetSet InSession { get; } = new ViewSheetSet { Name = "<In-session>" };
        public ViewSheetSet CurrentViewSheetSet { get; set; }
        internal ViewSheetSetting() { CurrentViewSheetSet = InSession; }
        /// <summary>
        /// The new set is not added to the document here, while Revit saves it as a named view
        /// sheet set element in the project.
        /// </summary>
        public bool SaveAs(string newName) { CurrentViewSheetSet = new ViewSheetSet { Name = newName, Views = CurrentViewSheetSet.Views }; return true; }
    }

    public class PrintManager
    {
        public ViewSheetSetting ViewSheetSetting { get; } = new ViewSheetSetting();
        public PrintRange PrintRange { get; set; }
    }

    public enum ColorDepthType { BlackLine, GrayScale, Color }
    public enum PDFExportQualityType { DPI72, DPI144, DPI300, DPI600, DPI1200, DPI2400, DPI4000 }
    public enum RasterQualityType { Low, Medium, High, Presentation }
    public enum PageOrientationType { Portrait, Landscape, Auto }
    public enum PaperPlacementType { Center, LowerLeft, Margins }
    public enum ZoomType { FitToPage, Zoom }

    public enum ExportPaperFormat { Default, Letter, Legal, Tabloid, A4, A3, A2, A1, A0 }

    public class PDFExportOptions
    {
        public string FileName { get; set; } = "";
        public bool AlwaysUseRaster { get; set; }
        public ColorDepthType ColorDepth { get; set; } = ColorDepthType.Color;
        public bool Combine { get; set; }
        public PDFExportQualityType ExportQuality { get; set; } = PDFExportQualityType.DPI300;
        public bool HideCropBoundaries { get; set; }
        public bool HideReferencePlane { get; set; }
        public bool HideScopeBoxes { get; set; }
        public bool HideUnreferencedViewTags { get; set; }
        public bool MaskCoincidentLines { get; set; }
        public double OriginOffsetX { get; set; }
        public double OriginOffsetY { get; set; }
        public ExportPaperFormat PaperFormat { get; set; } = ExportPaperFormat.Default;
        public PageOrientationType PaperOrientation { get; set; }
        public PaperPlacementType PaperPlacement { get; set; }
        public RasterQualityType RasterQuality { get; set; }
        public bool ReplaceHalftoneWithThinLines { get; set; }
        public bool StopOnError { get; set; }
        public bool ViewLinksInBlue { get; set; }
        public int ZoomPercentage { get; set; } = 100;
        public ZoomType ZoomType { get; set; }
    }
}
