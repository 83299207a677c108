// Stands in for the Revit API (Autodesk.Revit.UI, .Selection, .Events, Attributes, Autodesk.Windows, UIFramework): ribbon, task dialogs and selection answered by the host's presets.
using System.Collections.ObjectModel;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Events;
using Autodesk.Revit.UI.Selection;

namespace Autodesk.Revit.Attributes
{
    public enum TransactionMode { Manual, ReadOnly }

    [AttributeUsage(AttributeTargets.Class)]
    public class TransactionAttribute : Attribute
    {
        public TransactionAttribute(TransactionMode mode) { Mode = mode; }
        public TransactionMode Mode { get; }
    }
}

namespace Autodesk.Revit.UI
{
    public enum Result { Failed = -1, Succeeded = 0, Cancelled = 1 }

    public interface IExternalApplication
    {
        Result OnStartup(UIControlledApplication application);
        Result OnShutdown(UIControlledApplication application);
    }

    public interface IExternalCommand
    {
        Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements);
    }

    public interface IExternalCommandAvailability
    {
        bool IsCommandAvailable(UIApplication applicationData, CategorySet selectedCategories);
    }

    // What the host presets to answer the user's part: picks (element ids), points and task dialog choices, taken in order.
    internal static class UIHost
    {
        internal static readonly Queue<IList<string>> Picks = new Queue<IList<string>>();
        internal static readonly Queue<XYZ> Points = new Queue<XYZ>();
        internal static readonly Queue<TaskDialogResult> Answers = new Queue<TaskDialogResult>();
        internal static Action<string> Print = Console.WriteLine;
        internal static Exception Cancel(string what) => new Exceptions.OperationCanceledException("The user cancelled " + what + ".");
    }

    public class ExternalCommandData
    {
        internal ExternalCommandData(UIApplication application) { Application = application; }
        public UIApplication Application { get; }
    }

    public class UIControlledApplication
    {
        internal UIControlledApplication(Application application) { ControlledApplication = new ControlledApplication(application); Current = this; }
        internal static UIControlledApplication Current;
        public ControlledApplication ControlledApplication { get; }
        public event EventHandler<IdlingEventArgs> Idling;
        public event EventHandler<ViewActivatedEventArgs> ViewActivated;
        internal void RaiseIdling(UIApplication app) => Idling?.Invoke(app, new IdlingEventArgs());
        internal void RaiseViewActivated(UIApplication app, View previous, View current) => ViewActivated?.Invoke(app, new ViewActivatedEventArgs(previous, current));

        public void CreateRibbonTab(string tabName)
        {
            var tabs = UIFramework.RevitRibbonControl.RibbonControl.Tabs;
            if (tabs.Any(t => t.Name == tabName)) throw new Exceptions.ArgumentException("A tab with this name exists already.");
            tabs.Add(new Autodesk.Windows.RibbonTab { Id = tabName, Name = tabName, Title = tabName });
        }

        public RibbonPanel CreateRibbonPanel(string panelName) => CreateRibbonPanel("Add-Ins", panelName);

        public RibbonPanel CreateRibbonPanel(string tabName, string panelName)
        {
            var tabs = UIFramework.RevitRibbonControl.RibbonControl.Tabs;
            var tab = tabs.FirstOrDefault(t => t.Name == tabName);
            if (tab == null)
            {
                if (tabName != "Add-Ins") throw new Exceptions.ArgumentException("No tab named " + tabName + ".");
                tabs.Add(tab = new Autodesk.Windows.RibbonTab { Id = tabName, Name = tabName, Title = tabName });
            }
            if (tab.Panels.Any(p => p.Source.Name == panelName)) throw new Exceptions.ArgumentException("A panel with this name exists already.");
            var panel = new Autodesk.Windows.RibbonPanel { Source = new Autodesk.Windows.RibbonPanelSource { Id = tab.Id + "_" + panelName, Name = panelName, Title = panelName } };
            tab.Panels.Add(panel);
            return new RibbonPanel(panel, tab.Id);
        }

    }

    public class UIApplication
    {
        internal UIApplication(Application application) { Application = application; }
        public Application Application { get; }
        public UIDocument ActiveUIDocument { get; internal set; }
        internal readonly List<RevitCommandId> Posted = new List<RevitCommandId>();
        /// <summary>
        /// The command is only recorded in Posted and printed, and it is never run; Revit runs a
        /// posted command once the add-in's API call has returned control to it.
        /// </summary>
        public void PostCommand(RevitCommandId commandId) { Posted.Add(commandId); UIHost.Print($"[Revit] command posted: {commandId.Name}"); }
        public UIDocument OpenAndActivateDocument(string fileName)
        {
            var doc = Application.Docs.FirstOrDefault(d => string.Equals(d.PathName, fileName, StringComparison.OrdinalIgnoreCase)) ?? Application.OpenDocumentFile(fileName);
            return ActiveUIDocument = new UIDocument(doc) { App = this };
        }
    }

    public class UIDocument
    {
        internal UIApplication App;
        public UIDocument(Document document) { Document = document; Selection = new Selection.Selection(document); }
        public Document Document { get; }
        public Selection.Selection Selection { get; }
        public UIApplication Application => App ?? new UIApplication(Document.Application) { ActiveUIDocument = this };
        public View ActiveView
        {
            get => Document.ActiveView;
            set
            {
                if (!value.IsGraphical() && value is not ViewSchedule) throw new Exceptions.ArgumentException("The view can't be activated.");
                var previous = Document.ActiveView;
                Document.ActiveView = value;
                UIControlledApplication.Current?.RaiseViewActivated(Application, previous, value);
            }
        }
        public View ActiveGraphicalView => Document.ActiveView != null && Document.ActiveView.IsGraphical() ? Document.ActiveView : null;
        /// <summary>
        /// Does nothing in this stub; in Revit it redraws the active view so that changes the
        /// add-in made become visible.
        /// </summary>
        public void RefreshActiveView() { }
        public void PromptForFamilyInstancePlacement(FamilySymbol familySymbol) => PromptForFamilyInstancePlacement(familySymbol, new PromptForFamilyInstancePlacementOptions());
        // Places one instance at each preset point, then ends like the user pressing Esc.
        public void PromptForFamilyInstancePlacement(FamilySymbol familySymbol, PromptForFamilyInstancePlacementOptions options)
        {
            // The options argument is ignored here. Revit uses its FaceBasedPlacementType to
            // decide whether a face-based instance goes on a face, a vertical face or the work
            // plane.
            using (var t = new Transaction(Document, "Place " + familySymbol.Name))
            {
                t.Start();
                familySymbol.Activate();
                while (UIHost.Points.Count > 0)
                {
                    var p = UIHost.Points.Dequeue();
                    // A face-based family goes onto the element face at the point, as the user's click hosts it.
                    var face = familySymbol.Family.Hosting != FamilyHostingBehavior.Face ? null : Document.Elements.Where(e => !(e is FamilyInstance))
                        .SelectMany(e => Geom.Solids(e.get_Geometry(new Options())).SelectMany(s => s.Faces)).FirstOrDefault(f => f.Project(p)?.Distance < 1e-6);
                    var fi = face != null ? Document.Create.NewFamilyInstance(face.Reference, p, XYZ.BasisX, familySymbol)
                        : Document.Create.NewFamilyInstance(p, familySymbol, DB.Structure.StructuralType.NonStructural);
                    UIHost.Print($"[Revit] placed {familySymbol.Name} ({fi.Id}) at {p}");
                }
                t.Commit();
            }
            throw UIHost.Cancel("the placement");
        }
    }

    public enum FaceBasedPlacementType { Default, PlaceOnFace, PlaceOnVerticalFace, PlaceOnWorkPlane }

    public class PromptForFamilyInstancePlacementOptions
    {
        public FaceBasedPlacementType FaceBasedPlacementType { get; set; }
    }

    /// <summary>
    /// This stub has only two members, where Revit's enum lists its many postable commands.
    /// </summary>
    public enum PostableCommand { DrawEnclosureFoundationByUnits, FilledRegion }

    public class RevitCommandId
    {
        RevitCommandId(string name) { Name = name; }
        public string Name { get; }
        /// <summary>
        /// Here the name is built as "ID_" plus the enum member's name, for example
        /// ID_FilledRegion; Revit looks up the id of its own built-in command instead.
        /// </summary>
        public static RevitCommandId LookupPostableCommandId(PostableCommand postableCommand) => new RevitCommandId("ID_" + postableCommand);
    }

    public enum TaskDialogResult { None = 0, Ok = 1, Cancel = 2, Retry = 4, Yes = 6, No = 7, Close = 8, CommandLink1 = 1001, CommandLink2 = 1002, CommandLink3 = 1003, CommandLink4 = 1004 }
    public enum TaskDialogCommandLinkId { CommandLink1 = 1001, CommandLink2 = 1002, CommandLink3 = 1003, CommandLink4 = 1004 }
    [Flags] public enum TaskDialogCommonButtons { None = 0, Ok = 1, Yes = 2, No = 4, Cancel = 8, Retry = 16, Close = 32 }
    public enum TaskDialogIcon { TaskDialogIconNone, TaskDialogIconWarning, TaskDialogIconError, TaskDialogIconInformation, TaskDialogIconShield }

    // Prints its texts and returns the host's next preset answer, else its default button (the first command link, else Ok, Yes or Close).
    public class TaskDialog : APIObject
    {
        readonly List<(TaskDialogCommandLinkId Id, string Text)> links = new List<(TaskDialogCommandLinkId, string)>();
        bool verified;
        public TaskDialog(string title) { Title = title; }
        public string Title { get; set; }
        public string MainInstruction { get; set; } = "";
        public string MainContent { get; set; } = "";
        public string FooterText { get; set; } = "";
        public string ExpandedContent { get; set; } = "";
        public string VerificationText { get; set; } = "";
        public TaskDialogIcon MainIcon { get; set; }
        public TaskDialogCommonButtons CommonButtons { get; set; }
        public TaskDialogResult DefaultButton { get; set; }
        public bool AllowCancellation { get; set; }
        public void AddCommandLink(TaskDialogCommandLinkId id, string mainContent) => AddCommandLink(id, mainContent, "");
        public void AddCommandLink(TaskDialogCommandLinkId id, string mainContent, string supportingContent) => links.Add((id, mainContent + (string.IsNullOrEmpty(supportingContent) ? "" : " - " + supportingContent)));
        /// <summary>
        /// This always gives false in the stub, since nothing ever sets verified; in Revit it tells
        /// whether the user ticked the verification check box before closing the dialog.
        /// </summary>
        public bool WasVerificationChecked() => verified;

        public TaskDialogResult Show()
        {
            UIHost.Print($"[TaskDialog] {Title}");
            foreach (var text in new[] { MainInstruction, MainContent, ExpandedContent, FooterText }.Where(t => !string.IsNullOrEmpty(t))) UIHost.Print("  " + text.Replace("\n", "\n  "));
            foreach (var (id, text) in links) UIHost.Print($"  [{id}] {text}");
            if (!string.IsNullOrEmpty(VerificationText)) UIHost.Print($"  [ ] {VerificationText}");
            var result = UIHost.Answers.Count > 0 ? UIHost.Answers.Dequeue()
                : DefaultButton != TaskDialogResult.None ? DefaultButton
                : links.Count > 0 ? (TaskDialogResult)links[0].Id
                : CommonButtons.HasFlag(TaskDialogCommonButtons.Ok) ? TaskDialogResult.Ok
                : CommonButtons.HasFlag(TaskDialogCommonButtons.Yes) ? TaskDialogResult.Yes
                : CommonButtons.HasFlag(TaskDialogCommonButtons.Close) || CommonButtons == TaskDialogCommonButtons.None ? TaskDialogResult.Close : TaskDialogResult.Cancel;
            UIHost.Print($"  -> {result}");
            return result;
        }

        public static TaskDialogResult Show(string title, string mainInstruction) => new TaskDialog(title) { MainInstruction = mainInstruction }.Show();
        public static TaskDialogResult Show(string title, string mainInstruction, TaskDialogCommonButtons buttons) => new TaskDialog(title) { MainInstruction = mainInstruction, CommonButtons = buttons }.Show();
    }

    public enum ContextualHelpType { Url, ContextId, ChmFile }

    public class ContextualHelp
    {
        public ContextualHelp(ContextualHelpType helpType, string helpPath) { HelpType = helpType; HelpPath = helpPath; }
        public ContextualHelpType HelpType { get; }
        public string HelpPath { get; }
    }

    public abstract class RibbonItemData
    {
        protected RibbonItemData(string name) { Name = name; }
        public string Name { get; }
        public string Text { get; set; }
        public string ToolTip { get; set; } = "";
        internal ContextualHelp Help;
        public void SetContextualHelp(ContextualHelp contextualHelp) => Help = contextualHelp;
        internal abstract RibbonItem Create();
    }

    public abstract class ButtonData : RibbonItemData
    {
        protected ButtonData(string name, string text) : base(name) { Text = text; }
        public object Image { get; set; }
        public object LargeImage { get; set; }
    }

    public class PushButtonData : ButtonData
    {
        public PushButtonData(string name, string text, string assemblyName, string className) : base(name, text) { AssemblyName = assemblyName; ClassName = className; }
        public string AssemblyName { get; set; }
        public string ClassName { get; set; }
        public string AvailabilityClassName { get; set; } = "";
        internal override RibbonItem Create() => new PushButton(this);
    }

    public class PulldownButtonData : ButtonData
    {
        public PulldownButtonData(string name, string text) : base(name, text) { }
        internal override RibbonItem Create() => new PulldownButton(this);
    }

    public class SplitButtonData : PulldownButtonData
    {
        public SplitButtonData(string name, string text) : base(name, text) { }
        internal override RibbonItem Create() => new SplitButton(this);
    }

    public abstract class RibbonItem
    {
        internal RibbonItem(RibbonItemData data) { Name = data.Name; ItemText = data.Text; ToolTip = data.ToolTip; Help = data.Help; }
        internal ContextualHelp Help;
        public string Name { get; }
        public string ItemText { get; set; }
        public string ToolTip { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public void SetContextualHelp(ContextualHelp contextualHelp) => Help = contextualHelp;
    }

    public class RibbonButton : RibbonItem
    {
        internal RibbonButton(ButtonData data) : base(data) { Image = data.Image; LargeImage = data.LargeImage; }
        public object Image { get; set; }
        public object LargeImage { get; set; }
    }

    public class PushButton : RibbonButton
    {
        internal PushButton(PushButtonData data) : base(data) { AssemblyName = data.AssemblyName; ClassName = data.ClassName; AvailabilityClassName = data.AvailabilityClassName; }
        public string AssemblyName { get; }
        public string ClassName { get; }
        public string AvailabilityClassName { get; set; }
    }

    public class PulldownButton : RibbonButton
    {
        internal readonly List<RibbonItem> Items = new List<RibbonItem>();
        internal PulldownButton(PulldownButtonData data) : base(data) { }
        public PushButton AddPushButton(PushButtonData buttonData) { var b = new PushButton(buttonData); Items.Add(b); return b; }
        public void AddSeparator() => Items.Add(null);
        public IList<PushButton> GetItems() => Items.OfType<PushButton>().ToList();
    }

    public class SplitButton : PulldownButton
    {
        internal SplitButton(SplitButtonData data) : base(data) { }
        PushButton current;
        public bool IsSynchronizedWithCurrentItem { get; set; } = true;
        public PushButton CurrentButton { get => current ?? GetItems().FirstOrDefault(); set => current = value; }
    }

    public class RibbonPanel
    {
        readonly Autodesk.Windows.RibbonPanel panel;
        internal RibbonPanel(Autodesk.Windows.RibbonPanel panel, string tabId) { this.panel = panel; TabId = tabId; panel.Owner = this; }
        internal string TabId { get; }
        internal readonly List<RibbonItem> Items = new List<RibbonItem>();
        internal int SlideOutIndex = -1;
        public string Name => panel.Source.Name;
        public string Title { get => panel.Source.Title; set => panel.Source.Title = value; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public RibbonItem AddItem(RibbonItemData itemData) { var i = itemData.Create(); Items.Add(i); return i; }
        public void AddSeparator() => Items.Add(null);
        public void AddSlideOut() => SlideOutIndex = Items.Count;
        /// <summary>
        /// The two or three items are just appended one after another to Items here, whereas Revit
        /// shows stacked items in one column of the panel.
        /// </summary>
        public IList<RibbonItem> AddStackedItems(RibbonItemData item1, RibbonItemData item2) => new[] { item1, item2 }.Select(AddItem).ToList();
        public IList<RibbonItem> AddStackedItems(RibbonItemData item1, RibbonItemData item2, RibbonItemData item3) => new[] { item1, item2, item3 }.Select(AddItem).ToList();
        public IList<RibbonItem> GetItems() => Items.Where(i => i != null).ToList();
    }
}

namespace Autodesk.Revit.UI.Events
{
    public class IdlingEventArgs : EventArgs { }

    public class ViewActivatedEventArgs : EventArgs
    {
        internal ViewActivatedEventArgs(View previous, View current) { PreviousActiveView = previous; CurrentActiveView = current; }
        public View PreviousActiveView { get; }
        public View CurrentActiveView { get; }
        public Document Document => CurrentActiveView?.Document;
    }
}

namespace Autodesk.Revit.UI.Selection
{
    public enum ObjectType { Nothing, Element, PointOnElement, Edge, Face, LinkedElement, Subelement }

    public interface ISelectionFilter
    {
        bool AllowElement(Element elem);
        bool AllowReference(Reference reference, XYZ position);
    }

    // Picks take the host's preset element ids in order; with none left they end like the user pressing Esc.
    public class Selection
    {
        readonly Document document;
        List<ElementId> selected = new List<ElementId>();
        internal Selection(Document document) { this.document = document; }
        public ICollection<ElementId> GetElementIds() => selected.ToList();
        /// <summary>
        /// The ids are only stored here; in Revit, setting them also changes which elements are
        /// highlighted as selected in the open views.
        /// </summary>
        public void SetElementIds(ICollection<ElementId> elementIds) => selected = elementIds.ToList();
        public Reference PickObject(ObjectType objectType) => PickObject(objectType, null, "");
        public Reference PickObject(ObjectType objectType, string statusPrompt) => PickObject(objectType, null, statusPrompt);
        public Reference PickObject(ObjectType objectType, ISelectionFilter selectionFilter) => PickObject(objectType, selectionFilter, "");
        public Reference PickObject(ObjectType objectType, ISelectionFilter selectionFilter, string statusPrompt) =>
            Pick(objectType, selectionFilter, statusPrompt).FirstOrDefault() ?? throw UIHost.Cancel("the selection");
        public IList<Reference> PickObjects(ObjectType objectType) => PickObjects(objectType, null, "");
        public IList<Reference> PickObjects(ObjectType objectType, string statusPrompt) => PickObjects(objectType, null, statusPrompt);
        public IList<Reference> PickObjects(ObjectType objectType, ISelectionFilter selectionFilter, string statusPrompt) => PickObjects(objectType, selectionFilter, statusPrompt, null);
        /// <summary>
        /// pPreSelected is ignored in this stub; in Revit those references start out already
        /// selected when the pick begins.
        /// </summary>
        public IList<Reference> PickObjects(ObjectType objectType, ISelectionFilter selectionFilter, string statusPrompt, IList<Reference> pPreSelected)
        {
            var r = Pick(objectType, selectionFilter, statusPrompt);
            return r.Count > 0 ? r : throw UIHost.Cancel("the selection");
        }

        public XYZ PickPoint(string statusPrompt)
        {
            UIHost.Print($"[Revit] {statusPrompt}");
            if (UIHost.Points.Count == 0) throw UIHost.Cancel("the point pick");
            var p = UIHost.Points.Dequeue();
            UIHost.Print($"  -> {p}");
            return p;
        }

        List<Reference> Pick(ObjectType type, ISelectionFilter filter, string prompt)
        {
            UIHost.Print($"[Revit] {prompt}");
            var result = new List<Reference>();
            if (UIHost.Picks.Count == 0) return result;
            foreach (var id in UIHost.Picks.Dequeue())
            {
                // "id" picks an element; "linkId:id" an element of a linked document
                var parts = id.Split(':');
                var e = document.GetElement(new ElementId(long.Parse(parts[0])));
                var target = e; var t = Transform.Identity;
                if (parts.Length == 2 && e is RevitLinkInstance link) { target = link.LinkDocument?.GetElement(new ElementId(long.Parse(parts[1]))); t = link.GetTransform(); }
                if (target == null || (filter != null && !filter.AllowElement(e))) continue;
                // Revit returns the face and point the user clicked on. Here the face whose normal
                // at UV (0,0) has the largest Z is taken instead, moved through the link's
                // transform when the element comes from a linked document. The point is then the
                // centroid of that face's first loop, or the element's location point when it has
                // no solid face.
                var face = (Face)Geom.Solids(target.get_Geometry(new Options())).SelectMany(s => s.Faces).OrderByDescending(f => f.ComputeNormal(UV.Zero).Z).FirstOrDefault()?.Transformed(t);
                var point = face == null ? (target.Location as LocationPoint)?.Point : Geom.Centroid(face.Loops[0]);
                if (type != ObjectType.Element && face == null) continue;
                var reference = target != e ? new Reference(e, face, point, target.Id) : type == ObjectType.Element ? new Reference(e) : new Reference(e, face, point);
                if (filter != null && type != ObjectType.Element && !filter.AllowReference(reference, point)) continue;
                result.Add(reference);
                UIHost.Print($"  -> {target.Name} ({id})");
            }
            return result;
        }
    }
}

namespace Autodesk.Windows
{
    public class RibbonControl { public ObservableCollection<RibbonTab> Tabs { get; } = new ObservableCollection<RibbonTab>(); }

    public class RibbonTab
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public string Title { get; set; }
        public bool IsVisible { get; set; } = true;
        public ObservableCollection<RibbonPanel> Panels { get; } = new ObservableCollection<RibbonPanel>();
    }

    public class RibbonPanel
    {
        public RibbonPanelSource Source { get; set; }
        internal Revit.UI.RibbonPanel Owner;
    }

    public class RibbonPanelSource
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public string Title { get; set; }
    }
}

namespace UIFramework
{
    public static class RevitRibbonControl
    {
        public static Autodesk.Windows.RibbonControl RibbonControl { get; } = new Autodesk.Windows.RibbonControl();
    }
}
