// The example host: does Revit's part over the Revit API stand-in (loads an add-in manifest, starts the application, opens a model, runs commands, shuts down).
using System.Reflection;
using System.Xml.Linq;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

namespace RevitHost
{
    static class Program
    {
        const string Usage = "RevitHost --addin <file.addin> [--model <file.model.json>] [--view <id|name>] [--pick <id,id,...>]... [--point <x,y,z>]... [--answer <TaskDialogResult>]... [--command <ClassName>]...";

        [STAThread]
        static int Main(string[] args)
        {
            string addin = null, model = null, view = null;
            var commands = new List<string>();
            for (int i = 0; i < args.Length; i++)
            {
                string Next() => i + 1 < args.Length ? args[++i] : throw new ArgumentException("Missing value after " + args[i]);
                switch (args[i])
                {
                    case "--addin": addin = Next(); break;
                    case "--model": model = Next(); break;
                    case "--view": view = Next(); break;
                    case "--command": commands.Add(Next()); break;
                    case "--pick": UIHost.Picks.Enqueue(Next().Split(',')); break;
                    case "--point": var p = Next().Split(',').Select(double.Parse).ToArray(); UIHost.Points.Enqueue(new XYZ(p[0], p[1], p[2])); break;
                    case "--answer": UIHost.Answers.Enqueue((TaskDialogResult)Enum.Parse(typeof(TaskDialogResult), Next())); break;
                    default: Console.Error.WriteLine(Usage); return 2;
                }
            }
            if (addin == null) { Console.Error.WriteLine(Usage); return 2; }

            var app = new Application();
            var uiControlled = new UIControlledApplication(app);
            var uiApp = new UIApplication(app);
            var applications = new List<IExternalApplication>();
            var manifestCommands = new List<(string Assembly, string ClassName, string Name)>();

            // The manifest: <RevitAddIns><AddIn Type="Application|Command"><Assembly/><FullClassName/>...</AddIn></RevitAddIns>
            var folder = Path.GetDirectoryName(Path.GetFullPath(addin));
            // Only this one manifest file is read; Revit reads every .addin file it finds in its
            // add-in folders.
            foreach (var entry in XDocument.Load(addin).Root.Elements("AddIn"))
            {
                var assembly = Path.Combine(folder, ((string)entry.Element("Assembly")).Trim());
                var className = ((string)entry.Element("FullClassName")).Trim();
                if ((string)entry.Attribute("Type") == "Command") { manifestCommands.Add((assembly, className, (string)entry.Element("Text") ?? className)); continue; }
                Console.WriteLine($"[Revit] loading {className} from {assembly}");
                IExternalApplication application;
                try { application = (IExternalApplication)Activator.CreateInstance(Assembly.LoadFrom(assembly).GetType(className, true)); }
                catch (Exception e) { Console.WriteLine($"[Revit] can't load the add-in: {e.GetType().Name}: {e.Message}"); continue; }
                applications.Add(application);
                Console.WriteLine($"[Revit] OnStartup: {Run(() => application.OnStartup(uiControlled))}");
            }
            PrintRibbon(manifestCommands);

            if (model != null)
            {
                var doc = app.OpenDocumentFile(model);
                uiApp.ActiveUIDocument = new UIDocument(doc) { App = uiApp };
                if (view != null) doc.ActiveView = doc.Elements.OfType<View>().FirstOrDefault(v => v.Id.Value.ToString() == view || v.Name == view) ?? throw new ArgumentException("No view " + view);
                Console.WriteLine($"[Revit] opened {doc.Title}: {doc.Elements.Count} elements, active view {doc.ActiveView?.Name}");
                uiControlled.RaiseViewActivated(uiApp, null, doc.ActiveView);
                // Idling is raised once here and once after each command, while Revit raises it
                // again and again whenever it is idle.
                uiControlled.RaiseIdling(uiApp);
            }

            // Commands run in the order given on the command line and are found by class name; in
            // Revit the user starts each one from the ribbon or from External Tools.
            foreach (var name in commands)
            {
                Console.WriteLine($"[Revit] command {name}");
                var (assembly, className, availability) = FindCommand(name, manifestCommands);
                if (className == null) { Console.WriteLine("  not found on the ribbon or in the manifest"); continue; }
                var types = Assembly.LoadFrom(assembly);
                if (!string.IsNullOrEmpty(availability))
                {
                    var check = (IExternalCommandAvailability)Activator.CreateInstance(types.GetType(availability, true));
                    // The category set passed here is always empty, whereas Revit passes the
                    // categories of the elements selected at that moment.
                    if (!check.IsCommandAvailable(uiApp, new CategorySet())) { Console.WriteLine("  not available"); continue; }
                }
                else if (uiApp.ActiveUIDocument == null) { Console.WriteLine("  not available without a document"); continue; }
                var command = (IExternalCommand)Activator.CreateInstance(types.GetType(className, true));
                string message = "";
                var result = Run(() => command.Execute(new ExternalCommandData(uiApp), ref message, new ElementSet()));
                Console.WriteLine($"  Result: {result}" + (string.IsNullOrEmpty(message) ? "" : $", message: {message}"));
                uiControlled.RaiseIdling(uiApp);
            }

            // Every open document is closed without saving and without asking; Revit asks about
            // unsaved changes when it exits.
            foreach (var doc in app.Documents.ToList()) doc.Close(false);
            foreach (var application in applications)
                Console.WriteLine($"[Revit] OnShutdown: {Run(() => application.OnShutdown(uiControlled))}");
            return 0;
        }

        delegate Result Call();

        // Revit reports an exception that escapes an add-in as a failure.
        static Result Run(Call call)
        {
            try { return call(); }
            catch (Exception e)
            {
                Console.WriteLine($"  exception: {e.GetType().Name}: {e.Message}");
                return Result.Failed;
            }
        }

        static (string Assembly, string ClassName, string Availability) FindCommand(string name, List<(string Assembly, string ClassName, string Name)> manifestCommands)
        {
            bool Match(string className) => className == name || className.EndsWith("." + name);
            var button = RibbonPanels().SelectMany(p => p.Items).SelectMany(i => i is PulldownButton d ? d.Items.Prepend(i) : new[] { i })
                .OfType<PushButton>().FirstOrDefault(b => Match(b.ClassName));
            if (button != null) return (button.AssemblyName, button.ClassName, button.AvailabilityClassName);
            var entry = manifestCommands.FirstOrDefault(c => Match(c.ClassName));
            return (entry.Assembly, entry.ClassName, null);
        }

        static IEnumerable<RibbonPanel> RibbonPanels() =>
            UIFramework.RevitRibbonControl.RibbonControl.Tabs.SelectMany(t => t.Panels).Select(p => p.Owner).Where(p => p != null);

        static void PrintRibbon(List<(string Assembly, string ClassName, string Name)> manifestCommands)
        {
            Console.WriteLine("[Revit] ribbon:");
            foreach (var tab in UIFramework.RevitRibbonControl.RibbonControl.Tabs)
            {
                Console.WriteLine($"  Tab {tab.Title}" + (tab.IsVisible ? "" : " (hidden)"));
                foreach (var panel in tab.Panels.Where(p => p.Owner != null).Select(p => p.Owner))
                {
                    Console.WriteLine($"    Panel {panel.Title}" + (panel.Visible ? "" : " (hidden)"));
                    for (int i = 0; i < panel.Items.Count; i++)
                    {
                        if (i == panel.SlideOutIndex) Console.WriteLine("      (slide-out)");
                        PrintItem(panel.Items[i], "      ");
                    }
                }
            }
            foreach (var c in manifestCommands) Console.WriteLine($"  External Tools: {c.Name} -> {c.ClassName}");
        }

        static void PrintItem(RibbonItem item, string indent)
        {
            if (item == null) { Console.WriteLine(indent + "---"); return; }
            var text = (item.ItemText ?? item.Name).Replace("\r", "").Replace("\n", " ") + (item.Visible ? "" : " (hidden)");
            if (item is PushButton b) Console.WriteLine($"{indent}[{text}] -> {b.ClassName}");
            else if (item is PulldownButton d)
            {
                Console.WriteLine($"{indent}{(item is SplitButton ? "Split" : "Pulldown")} [{text}]");
                foreach (var sub in d.Items) PrintItem(sub, indent + "  ");
            }
        }
    }
}
