using System.Drawing;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Text;
using System.Windows.Forms;
using Newtonsoft.Json;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Graphics.OpenGL;
using Valrefen.Helios;
using Valrefen.HeliosViewer;
using Valrefen.Licensing;
using Valrefen.Licensing.Stubs;
using Valrefen.UI;
using Valrefen.WeatherData;
using Xunit;
using Globals = Valrefen.HeliosViewer.Globals;

namespace ValrefenHeliosViewer.Tests;

/// <summary>
/// The viewer's jobs, run as Globals.Main runs them: its command line is parsed and each job starts
/// from the step that follows the licence check, on environments written by the project's own writers.
/// </summary>
public class ViewerTests
{
    private const BindingFlags Hidden = BindingFlags.NonPublic | BindingFlags.Static;

    private static void Set(string name, object value) => typeof(Globals).GetField(name, Hidden).SetValue(null, value);

    private static object Get(string name) => typeof(Globals).GetField(name, Hidden).GetValue(null);

    private static object Run(string name) => typeof(Globals).GetMethod(name, Hidden).Invoke(null, null);

    private static object Field(object owner, string name) => owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);

    private static string Folder() => Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;

    private static void Save<T>(T data, string filePath, Mode mode = Mode.JsonDotNetJson) =>
        Assert.True(new ValrefenDataContractSerializer<T> { SerializationMode = mode }.SaveFile(new Version(1, 0, 0, 0), data, filePath));

    /// <summary>
    /// An office 12 x 8 ft, written as the add-in's export writes it: the world with its luminaires,
    /// calc points on the workplane (facing up) and on a wall; returns the world (.wld).
    /// </summary>
    private static string Office(int luminaires = 6)
    {
        var folder = Folder();
        var world = new HeliosWorld { Name = "Office" };
        for (var i = 0; i < luminaires; i++)
        {
            var luminaire = new HeliosEntity { GroupId = "Troffer", IsLuminaire = true, FileData = "ENTITY Troffer" };
            luminaire.SetTransform(new Vector3(1, 1, 1), new Vector3(0, 0, 0), new Vector3(2 + 4 * (i % 3), 2 + 4 * (i / 3), 3.5));
            world.Entities.Add(luminaire);
        }
        var worldFilePath = Path.Combine(folder, "Office.wld");
        Assert.True(world.WriteWorldFiles(worldFilePath));
        var wall = Enumerable.Range(1, 5).Select(i => new Vector3(2 * i, 0, 1.5)).ToList();
        var definitions = new DefinitionGroup(new Definition[]
        {
            new SimpleDefinition("Workplane", "workplane", null, Metric.Illuminance, new SimpleGeometry(new Region3(new Surface3(Polygon3.CreateRectangle(11, 7, new Vector3(6, 4, 0.8))))), new SimpleOptions(new RegionOptions(new Vector2(1, 1)))),
            new SimpleDefinition("Wall", "wall", null, Metric.Illuminance, new SimpleGeometry(wall, wall.Select(_ => Vector3.UnitY)), new SimpleOptions(new PointOptions()))
        });
        Save(definitions, Path.Combine(folder, HeliosStandalone.CalcPointsDefinitionsFileName));
        Save(new SeriesGroup(definitions.Definitions), Path.Combine(folder, HeliosStandalone.CalcPointsSeriesFileName));
        return worldFilePath;
    }

    private static readonly Type XplatUI = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI");

    /// <summary>
    /// Input as the X server brings it, through the program's message loop: a key or a wheel notch to
    /// the window with the focus, a click to the deepest visible window under a point of a control.
    /// </summary>
    private static void Post(object window, int message, int wParam, int lParam)
    {
        var msg = typeof(Control).Assembly.GetType("System.Windows.Forms.Msg");
        XplatUI.GetMethod("PostMessage", Hidden, null, new[] { typeof(IntPtr), msg, typeof(IntPtr), typeof(IntPtr) }, null).Invoke(null, new[] { window, Enum.ToObject(msg, message), (IntPtr)wParam, (IntPtr)lParam });
    }

    private static void Press(Keys key) => Post(XplatUI.GetMethod("GetFocus", Hidden).Invoke(null, null), 0x100, (int)key, 0);

    /// <summary>A key's release; the loop made its character from its press.</summary>
    private static void Release(Keys key) => Post(XplatUI.GetMethod("GetFocus", Hidden).Invoke(null, null), 0x101, (int)key, 0);

    private static void Wheel(int delta) => Post(XplatUI.GetMethod("GetFocus", Hidden).Invoke(null, null), 0x20A, delta << 16, 0);

    private static void Click(Control control, Point point)
    {
        for (Control child; (child = control.GetChildAtPoint(point, GetChildAtPointSkip.Invisible)) is not null; control = child)
            point = child.PointToClient(control.PointToScreen(point));
        // The pointer moves over the point first: a tool strip finds the item under it that way.
        Post(control.Handle, 0x200, 0, point.Y << 16 | point.X);
        Post(control.Handle, 0x201, 1, point.Y << 16 | point.X);
        Post(control.Handle, 0x202, 0, point.Y << 16 | point.X);
    }

    /// <summary>
    /// Main up to the licence check (command line, product, settings, file system), then the steps
    /// that follow it, up to the program's run.
    /// </summary>
    private static void Main(params string[] arguments)
    {
        CommandLineTests.HandleCommandLine(arguments);
        Run("InitializeProductAndVersion");
        Run("LoadHeliosViewerSettings");
        Run("InitializeSettings");
        Run("InitializeHelios");
        Run("InitializeOpenGL");
    }

    /// <summary>
    /// Runs the program's mode while the user's steps play on its UI thread, one a tick; when they
    /// end (or after half a minute) the open forms are closed, as the user closes them, until the
    /// mode returns.
    /// </summary>
    private static void RunProgram(IEnumerable<object> user)
    {
        ExceptionDispatchInfo failure = null;
        var done = false;
        var steps = user.GetEnumerator();
        var deadline = DateTime.UtcNow.AddSeconds(30);
        using var timer = new System.Windows.Forms.Timer { Interval = 50 };
        timer.Tick += (sender, e) =>
        {
            timer.Stop();
            if (steps is null) return;
            try
            {
                if (!done && DateTime.UtcNow > deadline) throw new TimeoutException("The user's steps did not end.");
                done = done || !steps.MoveNext();
            }
            catch (Exception ex)
            {
                failure = ExceptionDispatchInfo.Capture(ex);
                done = true;
            }
            if (done) Application.OpenForms.Cast<Form>().LastOrDefault()?.Close();
            timer.Start();
        };
        timer.Start();
        Run("RunProgram");
        steps = null;
        failure?.Throw();
    }

    /// <summary>
    /// Main's steps and the program's run on the command line handed over, in the worker's domain.
    /// </summary>
    private class Worker : MarshalByRefObject
    {
        public void Run(object arguments)
        {
            Main((string[])arguments);
            ViewerTests.Run("RunProgram");
        }
    }

    private static T Open<T>() where T : Form => Application.OpenForms.OfType<T>().FirstOrDefault();

    /// <summary>
    /// The value labels the viewer draws, those of its latest calc-points renderer.
    /// </summary>
    private static string[] Labels(Renderer scene)
    {
        object Of(Renderer renderer, string name) => typeof(Renderer).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(renderer);
        var points = ((List<Renderer>)Of(scene, "Renderers")).Last(x => x.Name == "Calc Points Renderer");
        return ((List<TextCell>)Of(points, "TextCells")).Select(x => x.Text).ToArray();
    }

    private static IEnumerable<string> Texts(Control parent) => parent.Controls.Cast<Control>().SelectMany(x => new[] { x.Text }.Concat(Texts(x)));

    [Fact]
    public void RefusedLicence_StopsTheRunWithInvalidLicense()
    {
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        var url = $"http://127.0.0.1:{((IPEndPoint)probe.LocalEndpoint).Port}/";
        probe.Stop();
        Environment.SetEnvironmentVariable("VALREFEN_LICENSE_SERVER", url);
        using var server = new RefusingLicenseServer(url);
        Set("ProgramMode", Globals.Mode.HiddenCalculation);
        Set("HeliosViewerSettings", new HeliosViewerSettings { License = new License(LicensedProduct.HeliosBatchCalc, new Version(1, 0, 0, 0), RenewalMode.ProcessOrMachine, "Valrefen.HeliosViewer") });
        string message = null;

        // The message is a modal dialog: read it and close it from its own message loop.
        void Close(object sender, EventArgs e)
        {
            var form = Application.OpenForms.Cast<Form>().LastOrDefault();
            if (form is null) return;
            Application.Idle -= Close;
            message = form.Text + ": " + string.Join(" ", Texts(form));
            form.Close();
        }
        Application.Idle += Close;

        Assert.False((bool)Run("InitializeLicense"));
        Assert.StartsWith("Invalid License", message);
        Assert.Contains("HiddenCalculation cannot be used without a valid license.", message);
    }

    [Fact]
    public void HiddenCalculation_SavesASolutionThatReadsBackWithItsCalcPointResults()
    {
        var world = Office();
        Main(world, "ProgramMode=HiddenCalculation");

        Run("RunProgram");

        static IEnumerable<string> Values(ResultGroup results) => results.Results.Select(x => $"{x.SeriesId} {x.Metric}: {string.Join(" ", x.Values)}");
        var calculated = ((HeliosStandalone)Get("Helios")).CalcPointsResults;
        var solution = new HeliosStandalone { EnableOpenGL = false };
        Assert.True(solution.OpenOrLoadEnvironment(Path.ChangeExtension(world, ".rsf"), true));
        Assert.Equal(CalculationProgressState.Complete, solution.Calculation.ProgressState);
        Assert.Equal(Values(calculated), Values(solution.CalcPointsResults));
        Assert.All(solution.CalcPointsSeries.Series, x => Assert.Contains(solution.CalcPointsResults.Results, r => r.SeriesId == x.Id && r.Values.Length == x.CalcPointsCount));
        solution.CloseEnvironment();
    }

    [Fact]
    public void CalculationViewer_CalculatesShowsTheValuesSummaryAndRaytrace_AndReopensItsFolder()
    {
        var world = Office();
        Main(world, "ProgramMode=CalculationViewer");
        var helios = (HeliosStandalone)Get("Helios");
        string[] labels = null, direct = null, interreflected = null;
        string summary = null;
        RaytraceViewerForm raytrace = null;
        ToolStripDropDown calcPoints = null;
        var progressShown = true;

        IEnumerable<object> User()
        {
            while (helios.Calculation.ControlState != CalculationControlState.Complete) yield return null;
            var viewer = Open<HeliosViewerForm>().HeliosViewer1;
            labels = Labels(viewer.Viewer.ViewRenderer.Renderer);
            progressShown = viewer.Viewer.ProgressVisible || viewer.Viewer.ProgressTotalVisible;
            // The user picks direct illuminance in Calculation Points > Metric.
            viewer.btnCalculationPoints.ShowDropDown();
            viewer.mnuCalcPointsMetric.ComboBox.ComboBox.SelectedItem = Metric.DirectIlluminance;
            viewer.btnCalculationPoints.HideDropDown();
            calcPoints = viewer.btnCalculationPoints.DropDown;
            yield return null;
            direct = Labels(viewer.Viewer.ViewRenderer.Renderer);
            // Then interreflected illuminance: the labels of every calc-points renderer the view draws.
            viewer.btnCalculationPoints.ShowDropDown();
            viewer.mnuCalcPointsMetric.ComboBox.ComboBox.SelectedItem = Metric.InterreflectedIlluminance;
            viewer.btnCalculationPoints.HideDropDown();
            yield return null;
            interreflected = ((List<Renderer>)Field(viewer.Viewer.ViewRenderer.Renderer, "Renderers")).Where(x => x.Name == "Calc Points Renderer").SelectMany(x => (List<TextCell>)Field(x, "TextCells")).Select(x => x.Text).ToArray();
            viewer.mnuCalculate.ShowDropDown();
            viewer.BeginInvoke((Action)viewer.btnCalculationSummary.PerformClick);
            SettingsForm<CalculationSummary> form;
            while ((form = Open<SettingsForm<CalculationSummary>>()) is null) yield return null;
            summary = form.Text;
            form.Close();
            viewer.mnuCalculate.HideDropDown();
            viewer.mnuRaytrace.PerformButtonClick();
            while ((raytrace = Open<RaytraceViewerForm>()) is null || !raytrace.btnSave.Enabled) yield return null;
            viewer.mnuRaytrace.HideDropDown();
        }
        RunProgram(User());
        // Mono disposes no drop-down with its item: the one the user opened is disposed here, while the
        // display is open, not by a finalizer after it has closed.
        calcPoints.Dispose();

        Assert.Equal(helios.CalcPointsSeries.Series.Sum(x => x.CalcPointsCount), labels.Length);
        Assert.DoesNotContain("?", labels);
        // The labels then show the direct illuminance results, and then the interreflected ones alone.
        IEnumerable<double> Results(Metric metric) => helios.CalcPointsResults.Results.Where(x => x.Metric == metric).SelectMany(x => x.Values);
        IEnumerable<double> Shown(string[] shown) => shown.Select(x => x == NumericExtensions.ExactlyZeroSymbol ? 0 : double.Parse(x));
        Assert.Equal(Results(Metric.DirectIlluminance), Shown(direct));
        Assert.Equal(Results(Metric.InterreflectedIlluminance), Shown(interreflected));
        Assert.False(progressShown);
        Assert.Equal("Calculation Summary", summary);
        Assert.NotNull(raytrace);

        // The solution in its folder again, as Open Rendering opens it (no calculation, nothing
        // saved), with the display the viewer saved there on closing. In Display Options the user
        // picks a custom colour temperature, types 4000 and ends it with Return, types an exposure
        // and closes the drop-down; then checks Interior in illuminance and in luminance (twice),
        // picks Grayscale and Pseudocolor, opening the drop-down by its arrow after each, and checks
        // Custom among the colour mode's maximums (each in its row), types a custom maximum, ends it
        // with Return and closes that drop-down with Escape: the display, the scales' items and the
        // view take each, and Escape closes a drop-down after Return in a box of it, also in a combo
        // box of Calculation Points; then a click on the view and the wheel zoom the view and leave
        // the metric as it is.
        Main(Path.ChangeExtension(world, ".rsf"), "ProgramMode=CalculationViewer", "AutoCalc=False", "AutoSave=False");
        double[] display = null;
        bool[] open = null;
        object[] metrics = null;
        var zoomed = false;
        var maximumsInTheirItems = false;
        object[] interior = null;
        bool[] illuminance = null;
        bool[] colors = null;
        var opened = new List<ToolStripDropDown>();
        IEnumerable<object> Reopen()
        {
            while (Open<HeliosViewerForm>()?.HeliosViewer1 is not { Initialized: true } || !((HeliosStandalone)Get("Helios")).EnvironmentInitialized) yield return null;
            var viewer = Open<HeliosViewerForm>().HeliosViewer1;
            labels = Labels(viewer.Viewer.ViewRenderer.Renderer);
            viewer.Viewer.mnuDisplayOptions.ShowDropDown();
            TextBox Box(ToolStripItem item) => ((ValrefenToolStripNumericTextbox)item).Textbox.Controls.OfType<TextBox>().Single();
            ((ValrefenToolStripComboBox)viewer.Viewer.mnuDisplayOptions.DropDownItems[viewer.mnuColorTemperatureMode.Name]).ComboBox.ComboBox.SelectedItem = ColorTemperatureMode.Custom;
            var box = Box(viewer.Viewer.mnuDisplayOptions.DropDownItems[viewer.mnuColorTemperature.Name]);
            box.Focus();
            box.Text = "4000";
            Press(Keys.Enter);
            yield return null;
            box = Box(viewer.Viewer.mnuDisplayOptions.DropDownItems[viewer.mnuExposure.Name]);
            box.Focus();
            box.Text = "2.5";
            viewer.Viewer.mnuDisplayOptions.HideDropDown();
            yield return null;
            viewer.btnColorMode.ShowDropDown();
            maximumsInTheirItems = new[] { viewer.mnuDefault, viewer.mnuCustomMaximum, viewer.mnuInteriorMaximum, viewer.mnuExteriorMaximum }.All(x => x.Bounds.Contains(x.Control.Bounds));
            // Illuminance, then a click on the left of the interior maximum's item, where its label is;
            // then Luminance, its interior maximum and the custom one.
            void Pick(ToolStripItem item)
            {
                var bounds = (item as ToolStripControlHost)?.Control.Bounds ?? item.Bounds;
                Click(viewer.btnColorMode.DropDown, bounds.Location + new Size(8, bounds.Height / 2));
            }
            Pick(viewer.mnuIlluminance);
            yield return null;
            viewer.btnColorMode.ShowDropDown();
            Pick(viewer.mnuInteriorMaximum);
            yield return null;
            illuminance = new[] { viewer.Display.ApplyDefaultMaximumIlluminance, viewer.Display.ApplyInteriorMaximumIlluminance, viewer.Display.ApplyExteriorMaximumIlluminance, viewer.Display.ApplyCustomMaximumIlluminance, viewer.Display.ApplyDefaultMaximumLuminance };
            Pick(viewer.mnuLuminance);
            yield return null;
            viewer.btnColorMode.ShowDropDown();
            Pick(viewer.mnuInteriorMaximum);
            yield return null;
            // A second click keeps the chosen maximum checked.
            Pick(viewer.mnuInteriorMaximum);
            yield return null;
            interior = new object[] { viewer.Display.ApplyDefaultMaximumLuminance, viewer.Display.ApplyInteriorMaximumLuminance, viewer.Display.ApplyExteriorMaximumLuminance, viewer.Display.ApplyCustomMaximumLuminance, Math.Round(ValrefenUnitConversion.ToCandelaPerSquareMeter(Wrapper("MaximumDisplayLuminance")) - viewer.Display.InteriorMaximumLuminance, 3), Box(viewer.mnuInteriorMaximum).ReadOnly, viewer.mnuInteriorMaximum.Textbox.LabelChecked };
            // Grayscale enables the scales; then a click on the arrow, where the button drawn with its
            // new text has it, opens the drop-down, Pseudocolor is picked and the arrow opens it again.
            Pick(viewer.mnuGrayscale);
            yield return null;
            var grayscale = new[] { viewer.Display.Grayscale, viewer.mnuShowLinearScale.Enabled, false, false };
            var button = viewer.btnColorMode;
            void ClickAt(int x) => Click(button.Owner, new Point(x, button.Bounds.Top + button.Bounds.Height / 2));
            void OpenByArrow() => ClickAt(button.Bounds.Right - button.DropDownButtonWidth / 2);
            // Two clicks on the button's left part switch the colour off, then on again as Grayscale.
            ClickAt(button.Bounds.Left + 8);
            yield return null;
            grayscale[2] = !viewer.Display.FalseColor;
            ClickAt(button.Bounds.Left + 8);
            yield return null;
            grayscale[3] = viewer.Display.Grayscale;
            OpenByArrow();
            yield return null;
            var arrowOpens = button.DropDown.Visible;
            Pick(viewer.mnuPseudocolor);
            yield return null;
            OpenByArrow();
            yield return null;
            colors = grayscale.Concat(new[] { arrowOpens, viewer.Display.Pseudocolor, button.DropDown.Visible }).ToArray();
            Pick(viewer.mnuCustomMaximum);
            yield return null;
            // The pointer over the item selects it; the user clicks into its box.
            viewer.mnuCustomMaximum.Select();
            box = Box(viewer.mnuCustomMaximum);
            box.Focus();
            box.Text = "420";
            Press(Keys.Enter);
            yield return null;
            Press(Keys.Escape);
            yield return null;
            // And Return in the Calculation Points' metric, then Escape.
            viewer.btnCalculationPoints.ShowDropDown();
            viewer.mnuCalcPointsMetric.Select();
            viewer.mnuCalcPointsMetric.ComboBox.ComboBox.Focus();
            Press(Keys.Enter);
            yield return null;
            Press(Keys.Escape);
            yield return null;
            var camera = viewer.Viewer.Viewpoint.Camera.Position;
            metrics = new[] { viewer.mnuCalcPointsMetric.ComboBox.ComboBox.SelectedItem, null };
            Click(viewer.Viewer, new Point(viewer.Viewer.Width / 2, viewer.Viewer.Height / 2));
            yield return null;
            Wheel(120);
            yield return null;
            metrics[1] = viewer.mnuCalcPointsMetric.ComboBox.ComboBox.SelectedItem;
            zoomed = viewer.Viewer.Viewpoint.Camera.Position != camera;
            open = new[] { viewer.btnColorMode.DropDown.Visible, viewer.btnCalculationPoints.DropDown.Visible };
            double Wrapper(string name) => (double)typeof(Valrefen.Helios.Helios.HeliosWrapper).GetProperty(name, Hidden).GetValue(null);
            display = new[] { viewer.Display.ColorTemperature, Wrapper("DisplayCorelatedColorTemperature"), viewer.Display.Exposure, Wrapper("DisplayExposure"), viewer.Display.MaximumLuminance, Math.Round(ValrefenUnitConversion.ToCandelaPerSquareMeter(Wrapper("MaximumDisplayLuminance")), 6) };
            opened.AddRange(new[] { viewer.Viewer.mnuDisplayOptions.DropDown, viewer.btnColorMode.DropDown, viewer.btnCalculationPoints.DropDown });
        }
        RunProgram(Reopen());
        // As above, the drop-downs the user opened are disposed while the display is open.
        opened.ForEach(x => x.Dispose());
        Assert.Equal(helios.CalcPointsSeries.Series.Sum(x => x.CalcPointsCount), labels.Length);
        Assert.DoesNotContain("?", labels);
        Assert.Equal(new[] { 4000, 4000, 2.5, 2.5, 420, 420 }, display);
        Assert.True(maximumsInTheirItems);
        // Interior became the maximum mode of illuminance alone, then of luminance, the engine's scale
        // spans it and its value stays read-only.
        Assert.Equal(new[] { false, true, false, false, true }, illuminance);
        Assert.Equal(new object[] { false, true, false, false, 0.0, true, true }, interior);
        Assert.Equal(new[] { true, true, true, true, true, true, true }, colors);
        Assert.Equal(new[] { false, false }, open);
        Assert.Equal(metrics[0], metrics[1]);
        Assert.True(zoomed);

        // The environment again, with daylight on under a Perez sky and not calculated: the user picks
        // a general, overcast sky in Calculate > Daylighting, OKs the form and calculates.
        var calculation = new HeliosCalculationSettings();
        calculation.Daylighting.DaylightEnabled = true;
        calculation.Daylighting.PerezSky = true;
        Save(calculation, Path.Combine(Path.GetDirectoryName(world), HeliosStandalone.CalculationSettingsFileName), Mode.DataContractSerializerXml);
        // The program shows errors in a dialog; here they are listed.
        var errors = new List<string>();
        ValrefenExceptionSettings.ShowCallback = x => errors.Add(x.ExceptionString);
        Main(world, "ProgramMode=CalculationViewer", "AutoCalc=False", "AutoSave=False");
        helios = (HeliosStandalone)Get("Helios");
        var sky = HR_DaylightSkyCondition.NotApplicable;
        bool[] enabled = null;
        IEnumerable<object> Daylight()
        {
            while (Open<HeliosViewerForm>()?.HeliosViewer1 is not { Initialized: true } || !helios.EnvironmentInitialized) yield return null;
            var viewer = Open<HeliosViewerForm>().HeliosViewer1;
            viewer.mnuCalculate.ShowDropDown();
            viewer.BeginInvoke((Action)viewer.btnDaylighting.PerformClick);
            DaylightParametersForm form;
            while ((form = Open<DaylightParametersForm>()) is null || !form.Visible) yield return null;
            // General Sky enables the sky type and disables the Perez controls.
            form.optGeneralSky.PerformClick();
            enabled = new[] { form.pnlGeneralSky.Enabled, form.pnlPerezSky.Enabled };
            form.cbxGeneralSkyCondition.SelectedItem = HR_DaylightSkyCondition.Overcast;
            form.btnOK.PerformClick();
            while (Field(viewer, "ChildForm") is not null) yield return null;
            viewer.mnuCalculate.HideDropDown();
            viewer.btnCalculate.PerformClick();
            while (helios.Calculation.ControlState != CalculationControlState.Complete) yield return null;
            sky = helios.Daylighting.CalculateSkyCondition;
        }
        RunProgram(Daylight());
        ValrefenExceptionSettings.ShowCallback = null;
        Assert.Empty(errors);
        Assert.Equal(new[] { true, false }, enabled);
        Assert.Equal(HR_DaylightSkyCondition.Overcast, sky);
    }

    [Fact]
    public void CalculationViewer_WithAnEmptyDisplayFile_StillOpensTheEnvironment()
    {
        var world = Office(1);
        File.WriteAllText(Path.Combine(Path.GetDirectoryName(world), "DisplayInfo.settings"), "");
        Main(world, "ProgramMode=CalculationViewer", "AutoCalc=False", "AutoSave=False");

        IEnumerable<object> User()
        {
            while (Open<HeliosViewerForm>()?.HeliosViewer1 is not { Initialized: true } || !((HeliosStandalone)Get("Helios")).EnvironmentInitialized) yield return null;
        }
        RunProgram(User());
    }

    [Fact]
    public void CalculationViewer_DaylightingIsEnabledInItsFormAndSaved()
    {
        Main(Office(1), "ProgramMode=CalculationViewer", "AutoCalc=False", "AutoSave=False");
        var helios = (HeliosStandalone)Get("Helios");
        var skyEnabled = false;

        // Calculate > Daylighting, a click on Enable Daylighting, which enables the sky's options, then OK.
        IEnumerable<object> User()
        {
            while (Open<HeliosViewerForm>()?.HeliosViewer1 is not { Initialized: true } || !helios.EnvironmentInitialized) yield return null;
            var viewer = Open<HeliosViewerForm>().HeliosViewer1;
            viewer.mnuCalculate.ShowDropDown();
            viewer.BeginInvoke((Action)viewer.btnDaylighting.PerformClick);
            DaylightParametersForm form;
            while ((form = Open<DaylightParametersForm>()) is null || !form.Visible) yield return null;
            Click(form.chkEnableDaylighting, new Point(5, 5));
            yield return null;
            skyEnabled = form.grpSkyCondition.Enabled;
            form.btnOK.PerformClick();
            while (Field(viewer, "ChildForm") is not null) yield return null;
            viewer.mnuCalculate.HideDropDown();
        }
        RunProgram(User());

        Assert.True(skyEnabled);
        Assert.True(helios.CalculationSettings.Daylighting.DaylightEnabled);
    }

    [Fact]
    public void LayoutAssistant_ReadsTheSavedAssistantAndEstimatesTheLayoutsOfItsTarget()
    {
        var world = Office(1);
        // As the add-in's layout assistant writes it: the sample luminaire, the room's layout and the
        // criteria it starts with; the boundary and the luminaire's outline are flattened onto z = 0.
        Region3 Rectangle(double length, double width) => new Region3(new Surface3(Polygon3.CreateRectangle(length, width, new Vector3(6, 4, 0))));
        var info = new LuminaireLayoutAssistantInfo(Path.ChangeExtension(world, ".env"), "Troffer_0.ent", "luminaire", new LuminaireLayoutAssistantLuminaireDefinition(40, new[] { new Color4(1, 0.9, 0.8) }, true), new[] { "workplane" }, null, false);
        var layout = new RegionLayout(Rectangle(12, 8), Rectangle(0.6, 1.2), new Vector3(6, 4, 3.5), 0, null, new Criterion(6, CriterionMode.Target, StatisticType.Count, Metric.Quantity, Units.Unitless),
            new RectangularLayout(Vector2.Origin, Vector2.Origin, false, false, null, Vector2.Origin, Vector2.Origin, false, false, 0, CriterionMode.MaximumInclusive, null), 0, 0, 0, null, StaggerSpacing.None, RegionLayoutCalculationDepth.High);
        Save(new LuminaireLayoutAssistant(info, new LuminaireLayoutAssistantCriteria(Metric.Illuminance), layout), Path.ChangeExtension(world, ".layoutassistant"));
        Main(world, "ProgramMode=LayoutAssistant");
        string calculated = null, powerDensity = null, history = null;
        string[] labels = null;
        double count = 0, shown = 0, picked = 0, selectedCount = 0;
        Vector2 spacing = null, shownSpacing = null;
        var layoutOpen = false;
        bool[] ticked = null, pickedTicked = null;
        (System.Drawing.Bitmap Image, Viewport Viewport, Viewpoint Viewpoint, Renderer Renderer) frame = default, fitted = default;
        RegionLayoutResult selected = null;
        string Text(ValrefenNumericTextbox box) => box.Controls.OfType<TextBox>().Single().Text;

        // The user reads the calculated average beside the viewer's values and its power density beside
        // the history list's, then types a target of 50 in the display units (footcandles) and reads the
        // spacing of the layout it selects in the Layout group, which the form opens beside Specify.
        // Lengths and power density show in feet and W/ft², as the layout holds them.
        IEnumerable<object> User()
        {
            HeliosLayoutAssistantForm form;
            while ((form = Open<HeliosLayoutAssistantForm>()) is null || !form.Enabled || !(bool)Field(form, "Initialized")) yield return null;
            var view = form.LayoutViewer.ViewRenderer;
            view.AfterDraw += (sender, e) => frame = (((CanvasOpenGL)Field(form.LayoutViewer, "Canvas")).ReadImageFromBackBuffer(), view.Viewport, view.Viewpoint, view.Renderer);
            calculated = Text(form.txtCalculatedAverage);
            count = form.txtCalculatedLuminaireCount.Value;
            labels = Labels(form.HeliosViewer1.Viewer.ViewRenderer.Renderer);
            powerDensity = Text(form.txtCalculatedLightingPowerDensity);
            var list = form.cbxHistory.Controls.OfType<ComboBox>().Single();
            list.DroppedDown = true;
            history = list.GetItemText(list.Items[0]);
            list.DroppedDown = false;
            form.txtDesiredAverage.Controls.OfType<TextBox>().Single().Text = "50";
            while (((LuminaireLayoutAssistant)Field(form, "Assistant")).Criteria.Type != LuminaireLayoutAssistantCriterionType.Primary) yield return null;
            shown = form.txtEstimatedLuminaireCount0.Value;
            ticked = new[] { form.chkEstimatedLayout0.Checked, form.chkEstimatedLayout1.Checked, form.chkEstimatedLayout2.Checked };
            spacing = ((LuminaireLayoutAssistant)Field(form, "Assistant")).SelectedResult.Layout.RectangularLayout.Final.Spacing;
            shownSpacing = new Vector2(double.Parse(Text(form.txtSpacingX)), double.Parse(Text(form.txtSpacingY)));
            layoutOpen = form.txtSpacingX.Visible && form.txtDesiredAverage.Visible;
            // The Layout tab's preview as drawn with the selected layout.
            selected = ((LuminaireLayoutAssistant)Field(form, "Assistant")).SelectedResult.Layout;
            while (frame.Renderer != view.Renderer) yield return null;
            // The user zooms in with the wheel, and the layout is drawn closer.
            fitted = frame;
            var canvas = (CanvasOpenGL)Field(form.LayoutViewer, "Canvas");
            typeof(Control).GetMethod("OnMouseWheel", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(canvas, new object[] { new MouseEventArgs(MouseButtons.None, 0, canvas.Width / 2, canvas.Height / 2, 120) });
            while (frame.Image == fitted.Image) yield return null;
            // The user ticks the second estimate's box: it stays ticked, alone, and its layout is the selected one.
            form.chkEstimatedLayout1.Checked = true;
            pickedTicked = new[] { form.chkEstimatedLayout0.Checked, form.chkEstimatedLayout1.Checked, form.chkEstimatedLayout2.Checked };
            picked = form.txtEstimatedLuminaireCount1.Value;
            selectedCount = ((LuminaireLayoutAssistant)Field(form, "Assistant")).SelectedResult.LuminaireCount;
        }
        RunProgram(User());

        Assert.Equal(6, count);
        Assert.Contains(calculated, labels);
        Assert.Equal(Math.Round(50 / (double.Parse(calculated) / count)), shown);
        Assert.Equal(new[] { true, false, false }, ticked);
        Assert.Equal(new[] { false, true, false }, pickedTicked);
        Assert.Equal(picked, selectedCount);
        Assert.Equal(count * 40 / (12 * 8), double.Parse(powerDensity), 2);
        Assert.Contains($"    {count * 40 / (12 * 8)} W/ft²", history);
        Assert.True(layoutOpen);
        Assert.Equal(spacing.X, shownSpacing.X, 3);
        Assert.Equal(spacing.Y, shownSpacing.Y, 3);
        Vector2 Pixel((System.Drawing.Bitmap Image, Viewport Viewport, Viewpoint Viewpoint, Renderer Renderer) drawn, Vector3 point) =>
            drawn.Viewport.CalculateViewportPosition(point, Transform3.CalculateViewProjectionMatrix(drawn.Viewport, drawn.Viewpoint, Vector2.Origin));
        // A valid cell shows its green over the boundary's grey, a quarter inside its corner (clear of
        // its edges and its arrow); the whole layout, its label below the boundary included, is in view.
        // Zoomed in, the same cell's spot shows its green further out from the canvas's centre.
        var cell = selected.ValidItems.Select(x => x.Geometry.BoundingBox).OrderBy(x => (x.Center - layout.Boundary.BoundingBox.Center).Magnitude()).First();
        var spot = cell.Minimum + (cell.Maximum - cell.Minimum) / 4;
        foreach (var drawn in new[] { fitted, frame })
        {
            var at = Pixel(drawn, spot);
            var color = drawn.Image.GetPixel((int)at.X, (int)at.Y);
            Assert.True(color.G > color.R + 20 && color.G > color.B + 20, $"{color} at {at}");
        }
        Assert.All(fitted.Renderer.BoundingBox.Nodes().Select(x => Pixel(fitted, x)), x => Assert.True(x.X > -2 && x.Y > -2 && x.X < fitted.Viewport.Size.X + 2 && x.Y < fitted.Viewport.Size.Y + 2, $"{x} in {fitted.Viewport.Size}"));
        Assert.True((Pixel(frame, spot) - frame.Viewport.Size / 2).Magnitude() > (Pixel(fitted, spot) - fitted.Viewport.Size / 2).Magnitude());
    }

    [Fact]
    public void LayoutAssistant_WithoutASavedAssistant_CalculatesTheTestLayoutOnTheEnvironment()
    {
        Main(Office(1), "ProgramMode=LayoutAssistant");
        LuminaireLayoutAssistant assistant = null;

        IEnumerable<object> User()
        {
            HeliosLayoutAssistantForm form;
            while ((form = Open<HeliosLayoutAssistantForm>()) is null || !form.Enabled || !(bool)Field(form, "Initialized")) yield return null;
            assistant = (LuminaireLayoutAssistant)Field(form, "Assistant");
        }
        RunProgram(User());

        Assert.True(assistant.CalculatedResult.IsCalculated);
        Assert.NotEqual(0, assistant.CalculatedResult.LuminaireCount);
        Assert.NotEqual(0, assistant.CalculatedResult.Result);
    }

    [Fact]
    public void CalculationExplorer_ListsTheBatch_AndARowShowsItsWorkersCompletion()
    {
        // As the add-in's batch export writes it: each environment with its task, and their list.
        var batch = new Dictionary<string, string>();
        foreach (var name in new[] { "Office 1", "Office 2" })
        {
            batch[name] = Office();
            Save(new CalculationTask("calc " + name, "Illuminance", "Project X", batch[name], Path.GetDirectoryName(batch[name])), Path.ChangeExtension(batch[name], ".task"), Mode.DataContractSerializerXml);
        }
        var list = Path.Combine(Folder(), "batch.json");
        File.WriteAllText(list, JsonConvert.SerializeObject(batch));
        Main(batch["Office 1"], "ProgramMode=CalculationExplorer", $"EnvironmentFilePathsJsonFile={list}");
        string title = null;
        IList<IHeliosCalculationBatchRow> rows = null;
        var exported = 0;
        string maxParallel = null;
        var labelClear = false;
        var closing = new System.Diagnostics.Stopwatch();
        string warning = null;

        IEnumerable<object> User()
        {
            HeliosCalculationManager manager;
            while ((manager = Open<HeliosCalculationManager>()) is null) yield return null;
            title = manager.Text;
            // Its value, and its label ends before the field.
            maxParallel = manager.SpinEditMaxConcurrent.Controls.OfType<NumericUpDown>().Single().Text;
            labelClear = manager.LabelMaxConcurrent.Right <= manager.SpinEditMaxConcurrent.Left;
            rows = ((BatchCalculationPresenter)Field(manager, "__presenter")).Model.Rows;
            // Workers as the manager starts them (hidden, reporting to the manager's listener), the
            // first without export, the second with Auto Export: each in a domain of its own, as in
            // a process of its own, where exiting ends its own run only.
            manager.CalculationProgressListener.CalculationCompleted += (sender, e) => exported++;
            manager.CalculationProgressListener.StartListening("Project X");
            foreach (var (row, export) in new[] { (0, false), (1, true) })
            {
                var domain = AppDomain.CreateDomain(rows[row].Name, null, AppDomain.CurrentDomain.SetupInformation);
                var worker = new Thread(((Worker)domain.CreateInstanceAndUnwrap(typeof(Worker).Assembly.FullName, typeof(Worker).FullName)).Run);
                worker.Start(new[] { batch[rows[row].Name], "ProgramMode=HiddenCalculation", "AutoExit=True", $"AutoFinalize={export}", "ProgressCommunicationEnabled=True", "SingleThreadedCalcPoints=True" });
                while (worker.IsAlive || rows[row].CalculationProgress is not ['✓' or '⚠', ..]) yield return null;
            }
            // The user goes Home to the rows' boxes, ticks the first by Space and unticks it by Space again, goes Down,
            // ticks the second and presses Calculate Selected: it runs that row, already completed, so it only says so.
            var ticked = new List<int[]>();
            foreach (var key in new[] { Keys.Home, Keys.Space, Keys.Space, Keys.Down, Keys.Space })
            {
                Press(key);
                yield return null;
                Release(key);
                yield return null;
                if (key == Keys.Space) ticked.Add(manager.GridViewBatch.GetSelectedRows().Select(h => rows.IndexOf((IHeliosCalculationBatchRow)manager.GridViewBatch.GetRow(h))).ToArray());
            }
            Assert.Equal([[0], [], [1]], ticked);
            Click(manager.ButtonCalculateSelected, new Point(5, 5));
            Form box;
            while ((box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Text == "Warning")) is null) yield return null;
            warning = (string)Field(box, "msgbox_text");
            box.Close();
            // The user closes while a worker's progress message arrives and the UI thread is busy.
            var posted = Task.Run(() => new CalculationProgressSender().SendProgressUpdateAsync(batch[rows[0].Name], 1, 2, "Calculating"));
            Assert.True(posted.Wait(TimeSpan.FromSeconds(10)));
            Thread.Sleep(500);
            closing.Start();
            manager.Close();
            closing.Stop();
        }
        RunProgram(User());

        Assert.Equal("4", maxParallel);
        Assert.True(labelClear);
        Assert.True(closing.Elapsed < TimeSpan.FromSeconds(5), $"Closing took {closing.Elapsed}.");
        Assert.Equal("Calculation Manager - Project X", title);
        Assert.Equal(batch.Keys, rows.Select(x => x.Name));
        Assert.StartsWith("⚠", rows[0].CalculationProgress);
        Assert.StartsWith("✓", rows[1].CalculationProgress);
        // Only the worker with export reports a completion with export.
        Assert.Equal(1, exported);
        Assert.Equal($"The following 1 calculation(s) are already completed and will be skipped:\r\n\r\n  • {rows[1].Name}\r\n\r\nNo calculations will be performed.", warning);
    }

    [Fact]
    public void ModelChangeListener_RaisesTheEventThePostNames()
    {
        var listener = new ModelChangeHttpListener();
        var blocked = new TaskCompletionSource<ModelChangeEventArgs>();
        listener.ModelChangedBlocked += (sender, e) => blocked.TrySetResult(e);
        listener.StartListening("Example");
        try
        {
            using var client = new HttpClient();
            var posted = client.PostAsync("http://localhost:9876/model-changed", new StringContent("{\"EventType\":\"ModelChangedBlocked\",\"DocumentId\":\"doc-1\"}", Encoding.UTF8, "application/json")).Result;
            var other = client.GetAsync("http://localhost:9876/model-changed").Result;

            Assert.Equal(HttpStatusCode.OK, posted.StatusCode);
            Assert.True(blocked.Task.Wait(TimeSpan.FromSeconds(10)));
            Assert.Equal("doc-1", blocked.Task.Result.DocumentId);
            Assert.Equal(HttpStatusCode.NotFound, other.StatusCode);
        }
        finally
        {
            listener.StopListening();
        }
    }

    [Fact]
    public void AnnualDaylight_LoadsTheCalcPointsAsMeters_AndCalculatesEachWeatherRecord()
    {
        var world = Office();
        var folder = Path.GetDirectoryName(world);
        // Two days of weather, a record at half past each hour (so a new view's sample, 21 December
        // 11:30, is one), loaded into the site and weather databases as the station manager loads a file.
        var weather = new StringBuilder("LOCATION,Testville,TS,USA,TMY3,724940,40.000,-75.000,-5.0,10.0\nDESIGN CONDITIONS,0\nTYPICAL/EXTREME PERIODS,0\nGROUND TEMPERATURES,0\nHOLIDAYS/DAYLIGHT SAVINGS,No,0,0,0\nCOMMENTS 1,Test\nCOMMENTS 2,Two days\nDATA PERIODS,1,1,Data,Sunday, 12/21,12/22\n");
        foreach (var hour in Enumerable.Range(0, 48))
        {
            var sun = Math.Max(0, 700 - 100 * Math.Abs(hour % 24 + 1 - 13));
            weather.Append($"1999,12,{21 + hour / 24},{hour % 24 + 1},30,?9?9?9?9E0?9?9?9?9*9?9?9?9?9?9?9?9?9?9*_*9*9*9?9?9,20.0,10.1,70,101300,0,0,330,{sun},{sun / 2},{sun / 3},0,0,0,0,200,2.0,0,0,16.1,77777,9,999999999,0,0.1,0,88,0.0,0.0,0.0\n");
        }
        File.WriteAllText(Path.Combine(folder, "Testville.epw"), weather.ToString());
        var settings = new HeliosViewerSettings { SiteDatabaseFilePath = Path.Combine(folder, "Sites.db"), WeatherDatabaseFilePath = Path.Combine(folder, "Weather.db") };
        var database = new WeatherDatabase(settings.SiteDatabaseFilePath, settings.WeatherDatabaseFilePath) { Verbose = false };
        Assert.Equal(DbTransactionStatus.Ok, database.LoadEnergyPlusWeatherFile(Path.Combine(folder, "Testville.epw"), null));
        var records = database.GetStation(724940, true).ValidOrderedDaylightingWeatherData.Count;
        var calculation = new HeliosCalculationSettings();
        calculation.Daylighting.DaylightEnabled = true;
        calculation.Daylighting.AnnualDaylightEnabled = true;
        calculation.Daylighting.PerezWeatherStation = database.GetStation(724940, false);
        database.CloseConnection();
        Save(calculation, Path.Combine(folder, HeliosStandalone.CalculationSettingsFileName), Mode.DataContractSerializerXml);
        Save(settings, Path.Combine(folder, "Settings.settings"), Mode.DataContractSerializerXml);
        Main(world, "ProgramMode=AnnualDaylight", $"HeliosViewerSettingsPath={Path.Combine(folder, "Settings.settings")}");
        var helios = (HeliosStandalone)Get("Helios");

        // RunProgram opens the form (its window, on whose thread the calculation reports), whose
        // licence check comes first once it is shown; then it opens the environment. The user adds
        // a view, which shows the annual meters at its sample, and calculates with the viewer's command.
        using var form = new AnnualDaylightForm(helios, (string)Get("CommandFilePath"), (HeliosViewerSettings)Get("HeliosViewerSettings"));
        _ = form.Handle;
        form.OpenEnvironment();
        var view = form.AddView();
        var sample = form.Data.ViewSettings[view].DisplaySettings.Sample;
        Calculate(form);
        Assert.Equal(CalculationControlState.Complete, helios.Calculation.ControlState);
        Assert.Equal(helios.CalcPointsSeries.Series.Length, helios.AnnualDaylightCalcPointsSeries.Series.Length);
        Assert.Equal(records, helios.AnnualDaylightElementMeterResults.Samples.Length);
        var annual = helios.AnnualDaylightElementMeterResults.GetResults(sample).Where(x => x?.Metric == Metric.Illuminance).SelectMany(x => x.ConvertToDisplayUnits(form.HeliosViewer1.Display.IlluminanceUnits).Values);
        Assert.Equal(annual.Select(x => Math.Round(x)), Labels(form.HeliosViewer1.Viewer.ViewRenderer.Renderer).Select(x => Math.Round(double.Parse(x))));
        Assert.Contains(Metric.BasicDaylightAutonomy, (IEnumerable<Metric>)form.HeliosViewer1.mnuCalcPointsMetric.ComboBox.ComboBox.DataSource);

        // The user closes the form, which keeps the view, and opens the environment again as a new
        // run of the program: the view is selected with no error shown (the program shows errors in
        // a dialog, here they are listed), and after Calculate the view's annual values are drawn.
        form.Close();
        Main(world, "ProgramMode=AnnualDaylight", $"HeliosViewerSettingsPath={Path.Combine(folder, "Settings.settings")}");
        helios = (HeliosStandalone)Get("Helios");
        var errors = new List<string>();
        ValrefenExceptionSettings.ShowCallback = x => errors.Add(x.ExceptionString);
        using var reopened = new AnnualDaylightForm(helios, (string)Get("CommandFilePath"), (HeliosViewerSettings)Get("HeliosViewerSettings"));
        _ = reopened.Handle;
        reopened.OpenEnvironment();
        ValrefenExceptionSettings.ShowCallback = null;
        Assert.Empty(errors);
        Assert.Equal(view, reopened.lstViews.SelectedItem);
        Calculate(reopened);
        annual = helios.AnnualDaylightElementMeterResults.GetResults(sample).Where(x => x?.Metric == Metric.Illuminance).SelectMany(x => x.ConvertToDisplayUnits(reopened.HeliosViewer1.Display.IlluminanceUnits).Values);
        Assert.Equal(annual.Select(x => Math.Round(x)), Labels(reopened.HeliosViewer1.Viewer.ViewRenderer.Renderer).Select(x => Math.Round(double.Parse(x))));

        void Calculate(AnnualDaylightForm viewer)
        {
            viewer.HeliosViewer1.btnCalculate.PerformClick();
            var deadline = DateTime.UtcNow.AddSeconds(20);
            while (DateTime.UtcNow < deadline && helios.Calculation.ControlState != CalculationControlState.Complete)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
        }
    }

    [Fact]
    public void AnnualDaylight_KeepsNamedViewsAndImportsThoseOfAnotherEnvironment()
    {
        Run("InitializeOpenGL");
        var first = Office();
        using (var form = new AnnualDaylightForm(new HeliosStandalone(), first, new HeliosViewerSettings()))
        {
            form.RenameView(form.AddView(), "Entrance");
            form.AddView();
            new ValrefenDataContractSerializer<AnnualDaylightData> { SerializationMode = Mode.JsonDotNetJson }.SaveFile(new Version(1, 0, 0, 0), form.Data, form.DataFilePath);
        }

        using var other = new AnnualDaylightForm(new HeliosStandalone(), Office(), new HeliosViewerSettings());
        other.AddView();
        other.ImportSettings(Path.Combine(Path.GetDirectoryName(first), "AnnualDaylightData.settings"), true, false);

        Assert.Equal(new[] { "Entrance", "View 1", "View 2" }, other.Data.ViewSettings.Keys.OrderBy(x => x));
    }
}
