/*
 * Shows and edits one light source's photometry inside a luminaire control: it binds the view
 * model's lamp, lumen, efficiency, size and light loss values to text boxes, fills the controls
 * that are not data-bound, draws a 3D view of the luminaire and its sources, and renders a polar
 * plot image. Button, combo box and checkbox handlers change the view model through dialogs, then
 * call UpdateViewer, UpdatePolarPlot or UpdateNonDataBoundControls to redraw. Most steps first
 * check ViewModel.SourceDefinitionExists and do nothing without a source definition. Photometry
 * can be handed to PhotometricToolbox.Open by writing IES text into files in the temp folder.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.Versioning;
using System.Windows.Forms;
using Valrefen.Core;
using Valrefen.Core.Photometry;
using Valrefen.Graphics;
using Valrefen.Graphics.OpenGL;
using Valrefen.Graphics.Photometry;
using Valrefen.Helios;
using Valrefen.Licensing;
using Valrefen.UI;
using Valrefen.UI.My.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using DevExpress.XtraVerticalGrid;

namespace Valrefen.Revit
{
    [DesignerGenerated()]
    [SupportedOSPlatform("windows")]
    public partial class PhotometricDataViewer : UserControl
    {

        /// <summary>
        /// Binds each display control to its view model property when a source definition exists;
        /// with none, no binding is added. Windows Forms throws if the same control property is
        /// bound twice, so this should run only once per control set. Most bindings push on every
        /// property change; the description and the text overrides use OnValidation, so they commit
        /// only when the control validates.
        /// </summary>
        private void AddReadOnlyDataBindings()
        {
            if (ViewModel.SourceDefinitionExists)
            {
                txtPhotometricFilename.DataBindings.Add((TextBox x) => x.Text, ViewModel, (PhotometricDataViewerViewModel x) => x.PhotometricFileName, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);
                txtDescription.DataBindings.Add((TextBox x) => x.Text, ViewModel, (PhotometricDataViewerViewModel x) => x.Description, dataSourceUpdateMode: DataSourceUpdateMode.OnValidation);
                
                txtOriginalLampCount.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.OriginalLampCount, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);
                txtOriginalLampLumens.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.OriginalLampLumens, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);
                txtOriginalLuminaireWatts.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.OriginalInputWatts, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);
                txtOriginalBallastFactor.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.OriginalBallastFactor, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);
                txtOriginalTotalLampLumens.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.OriginalTotalLampLumens, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);
                txtOriginalLuminaireLumens.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.OriginalLuminaireLumens, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);
                txtOriginalEfficiency.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.OriginalEfficiency, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);

                txtCustomTotalLampLumens.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.TotalLampLumens, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);
                txtCustomLuminaireLumens.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.LuminaireLumens, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);
                txtCustomEfficiency.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.Efficiency, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);

                // These four lumen boxes all share one AbsolutePhotometryTextOverride value, so a
                // single view model property sets the override text on all of them at once.
                txtOriginalLampLumens.DataBindings.Add((ValrefenNumericTextbox x) => x.TextOverride, ViewModel, (PhotometricDataViewerViewModel x) => x.AbsolutePhotometryTextOverride, dataSourceUpdateMode: DataSourceUpdateMode.OnValidation);
                txtOriginalTotalLampLumens.DataBindings.Add((ValrefenNumericTextbox x) => x.TextOverride, ViewModel, (PhotometricDataViewerViewModel x) => x.AbsolutePhotometryTextOverride, dataSourceUpdateMode: DataSourceUpdateMode.OnValidation);
                txtCustomLampLumens.DataBindings.Add((ValrefenNumericTextbox x) => x.TextOverride, ViewModel, (PhotometricDataViewerViewModel x) => x.AbsolutePhotometryTextOverride, dataSourceUpdateMode: DataSourceUpdateMode.OnValidation);
                txtCustomTotalLampLumens.DataBindings.Add((ValrefenNumericTextbox x) => x.TextOverride, ViewModel, (PhotometricDataViewerViewModel x) => x.AbsolutePhotometryTextOverride, dataSourceUpdateMode: DataSourceUpdateMode.OnValidation);

                txtOriginalLuminousLength.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.OriginalLuminousLength, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);
                txtOriginalLuminousWidth.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.OriginalLuminousWidth, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);
                txtOriginalLuminousHeight.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.OriginalLuminousHeight, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged);

                // The button caption is the total light loss factor, formatted to two decimals;
                // for example 0.8467 shows as "0.85".
                btnSpecifyLLF.DataBindings.Add((Button x) => x.Text, ViewModel, (PhotometricDataViewerViewModel x) => x.TotalLightLossFactor, dataSourceUpdateMode: DataSourceUpdateMode.OnPropertyChanged, formatString: "0.00");
            }
        }

        /// <summary>
        /// Pushes view model values into controls that have no data binding, so it must be called
        /// again whenever the source or its photometry changes.
        /// </summary>
        private void UpdateNonDataBoundControls()
        {
            if (!ViewModel.SourceDefinitionExists)
            {
                return;
            }

            prpClassification.SelectedObject = ViewModel.PhotometricClassification;
            // BestFit runs before Refresh so the grid columns are sized to the new classification
            // object before it repaints.
            prpClassification.BestFit();
            prpClassification.Refresh();
            
            txtColorFilter.TextBoxBackColor = ViewModel.Color.ToColorRgb();
            txtColorTemperatureColor.TextBoxBackColor = ViewModel.ColorTemperatureColor.ToColorRgb();

            // The angle lists are assigned before the selection is set, so the peak-candela angles
            // are picked from the new lists and not the old ones.
            cbxHorizontalAngle.DataSource = ViewModel.HorizontalAngles;
            cbxVerticalAngle.DataSource = ViewModel.VerticalAngles;

            cbxHorizontalAngle.SelectedItem = ViewModel.MaxCandelaHorizontalAngle;
            cbxVerticalAngle.SelectedItem = ViewModel.MaxCandelaVerticalAngle;
        }

        /// <summary>
        /// Only the six luminous dimension boxes, original and custom, take the current display
        /// units; other numeric boxes keep their own formatting.
        /// </summary>
        private void UpdateUnits()
        {
            txtOriginalLuminousLength.DisplayUnits = DisplayUnits;
            txtOriginalLuminousWidth.DisplayUnits = DisplayUnits;
            txtOriginalLuminousHeight.DisplayUnits = DisplayUnits;
            txtCustomLuminousLength.DisplayUnits = DisplayUnits;
            txtCustomLuminousWidth.DisplayUnits = DisplayUnits;
            txtCustomLuminousHeight.DisplayUnits = DisplayUnits;
        }

        /// <summary>
        /// Rebuilds the whole 3D scene from nothing: a fresh Renderer replaces the viewer's current
        /// one, so nothing drawn by an earlier call remains. It reads all three display checkboxes,
        /// so every toggle handler can call it alone. With no ViewerInstance it returns before
        /// touching the viewer.
        /// </summary>
        private void UpdateViewer()
        {
            if (ViewerInstance == null)
            {
                return;
            }

            var viewerRenderer = new Renderer("Photometric Data Viewer");

            if (PhotometricWebViewer.ViewRenderer != null)
            {
                PhotometricWebViewer.ViewRenderer.Renderer = viewerRenderer;
            }

            if (chkShowLuminaireGeometry.Checked)
            {
                // Instance and other surfaces are drawn in half-transparent grey and housing
                // surfaces in half-transparent black.
                viewerRenderer.AddLines(ViewerInstance.Geometry, "Luminaire Instance Surfaces", new LineStyle(new Color4( 0.5, 0.5, 0.5, 0.5)));
                viewerRenderer.AddLines(ViewerInstance.Definition.OtherGeometry, "Luminaire Other Surfaces", new LineStyle(new Color4(0.5, 0.5, 0.5, 0.5)));
                viewerRenderer.AddLines(ViewerInstance.Definition.HousingGeometry, "Luminaire Housing Surfaces", new LineStyle(new Color4(0, 0, 0, 0.5)));
            }

            // Each source of the luminaire definition is drawn; the index decides whether the
            // source is the one being edited.
            for (int sourceIndex = 0, loopTo = ViewerInstance.Definition.Sources.Count() - 1; sourceIndex <= loopTo; sourceIndex++)
            {
                SourceInstance sourceInstance = ViewerInstance.Definition.Sources[sourceIndex];
                // The source at ViewerSourceIndex uses the view model's definition, which holds
                // the values being edited, so the drawing shows unsaved changes; every other
                // source uses its own stored definition.
                SourceDefinition sourceDefinition = sourceIndex == ViewerSourceIndex ? ViewModel.SourceDefinition : sourceInstance.Definition;

                // A source without a definition is skipped, so the remaining sources are still
                // drawn.
                if (sourceDefinition is null)
                {
                    continue;
                }

                if (chkShowRevitPhotometricWeb.Checked)
                {
                    // The scale is the inverse of the peak intensity times 2, so webs of sources
                    // with very different outputs come out a similar size; a peak of 1000 gives
                    // 0.002. A peak of zero gives an infinite double rather than an exception.
                    var webScalar = 2.0 / sourceDefinition.ModifiedPhotometry.MaximumIntensity;

                    var photometricWeb = sourceDefinition.ModifiedPhotometry.CreatePhotometricWeb(webScalar, sourceInstance.Transform);

                    // When a source is being edited (index 0 or more), the other sources are drawn
                    // in dim half-transparent yellow and the edited one in solid yellow; with a
                    // negative index every source is solid yellow.
                    var color = ViewerSourceIndex >= 0 && sourceIndex != ViewerSourceIndex ? 
                        new Color4(0.5, 0.5, 0, 0.5): 
                        new Color4(1, 1, 0, 1);

                    color.WithA(0.15);
                    
                    viewerRenderer.AddLines(photometricWeb, $"Photometric Web {sourceIndex}", new LineStyle(color));
                }
                
                if (chkShowLuminousShape.Checked)
                {

                    var luminousShape = sourceDefinition.ModifiedPhotometry.LuminousShape.Transform(sourceInstance.Transform);
                    // AbsoluteValue keeps the axis lengths positive, so each axis points along the
                    // positive local direction whatever the sign of the stored size.
                    var luminousShapeSize = sourceDefinition.LuminousShapeSize.AbsoluteValue();
                    // Each axis runs from the source origin for half the shape's size along that
                    // axis before the source transform is applied; a width of 0.6 gives an X axis
                    // 0.3 long.
                    var luminousShapeUnitX = (Vector3.UnitX * luminousShapeSize.X / 2).Transform(sourceInstance.Transform);
                    var luminousShapeUnitY = (Vector3.UnitY * luminousShapeSize.Y / 2).Transform(sourceInstance.Transform);
                    var luminousShapeUnitZ = (Vector3.UnitZ * luminousShapeSize.Z / 2).Transform(sourceInstance.Transform);
                    var luminousShapeOrigin = Vector3.Origin.Transform(sourceInstance.Transform);
                    
                    viewerRenderer.AddLines(luminousShape, "Luminous Shape", new LineStyle(new Color4(0, 1, 0, 1), 2));

                    const string lightAxesStyle = "Luminous Axes";
                    viewerRenderer.AddLineStyle(lightAxesStyle, new LineStyle(new Color4(1, 0, 1, 1), 3));
                    viewerRenderer.AddLines(new LineString3([luminousShapeOrigin, luminousShapeUnitX], lightAxesStyle));
                    viewerRenderer.AddLines(new LineString3([luminousShapeOrigin, luminousShapeUnitY], lightAxesStyle));
                    viewerRenderer.AddLines(new LineString3([luminousShapeOrigin, luminousShapeUnitZ], lightAxesStyle));
                }
            }

            // Overlays live on the view renderer and not on the replaced Renderer, so they are
            // cleared here; otherwise each redraw would add another copy.
            PhotometricWebViewer.ViewRenderer?.ClearOverlays();

            if (ViewModel.OtherDefinitionExists)
            {
                // When another definition exists, a small faint "Sample" label is centred in the
                // view.
                var overlay = new Overlay(new Renderer("Sample"))
                {
                    AnchorVertical = AlignVertical.Middle,
                    AnchorHorizontal = AlignHorizontal.Center,
                    ViewableMargin = 10,
                    ScaleFactor = 0.2
                };

                const string sampleStyleName = "Sample";
                var sampleTextStyle= new TextStyle(new FontSettings("Arial", 1), new Color4(0, 0, 0, 0.5));
                overlay.Renderer.AddTextStyle(sampleStyleName, sampleTextStyle);
                TextCell sampleCell = new TextCell("Sample".LocalizeOrDefault(), sampleStyleName);
                overlay.Renderer.AddText(sampleCell);
                
                PhotometricWebViewer.ViewRenderer?.AddOverlay(overlay);
            }

            if (!string.IsNullOrEmpty(ViewerMessage))
            {
                // A non-empty ViewerMessage is shown as dark red text at the top of the view.
                var overlay = new Overlay(new Renderer("Luminaire Manager Message"))
                {
                    ScaleFactor = 0.75,
                    AnchorVertical = AlignVertical.Top,
                };

                // The message is wrapped with a width of 35 before drawing, and each wrapped line
                // becomes its own text cell.
                var lines = ViewerMessage.Wrap(35).ToList();
                const string textStyleName = "Luminaire Manager Message";
                var textStyle = new TextStyle(new FontSettings("Arial", 1), new Color4(0.5, 0, 0, 0.5));
                overlay.Renderer.AddTextStyle(textStyleName, textStyle);
                
                for (int index = 0, loopTo = lines.Count - 1; index <= loopTo; index++)
                {
                    TextCell giTextCell = new TextCell(lines[index], textStyleName, Transform3.CreateTranslation(new Vector3(0, -1 * index, 0)), AlignVertical.Bottom);
                    overlay.Renderer.AddText(giTextCell);
                }
                PhotometricWebViewer.ViewRenderer?.AddOverlay(overlay);
            }

            // The canvas is repainted once, after both the geometry and the overlays are in place.
            PhotometricWebViewer.RepaintCanvas();
        }

        /// <summary>
        /// Renders the polar plot of the modified photometry as a bitmap and shows it in the
        /// picture box; without a source definition the last image stays.
        /// </summary>
        private void UpdatePolarPlot()
        {
            if (!ViewModel.SourceDefinitionExists)
            {
                return;
            }
            
            int imageSize = 400;
            var modifiedPhotometric = ViewModel.SourceDefinition.ModifiedPhotometry;
            
            // The peak intensity is passed as the plot's maximum, and its coordinate supplies the
            // default plane and cone angles.
            var maximumIntensity = modifiedPhotometric.MaximumIntensity;
            var maximumIntensityCoordinate = modifiedPhotometric.MaximumIntensityCoordinate;
            // The polar plot is drawn through the plane and angle selected in the combo boxes,
            // or the peak-candela ones when nothing is selected: blue for the
            // horizontal plane, red for the vertical cone. It is a fixed 400-pixel square.
            var polarPlotSettings = new PolarPlotSettings(maximumIntensity, 
                [cbxHorizontalAngle.SelectedItem is null ? maximumIntensityCoordinate.HorizontalAngle : Conversions.ToString(cbxHorizontalAngle.SelectedItem).ToDouble()], 
                [cbxVerticalAngle.SelectedItem is null ? maximumIntensityCoordinate.VerticalAngle : Conversions.ToString(cbxVerticalAngle.SelectedItem).ToDouble()], 
                new[]{new Color4(0, 0, 1, 1)},
                new[]{new Color4(1, 0, 0, 1)});
            var polarPlotImageSettings = new PolarPlotImageSettings(imageSize);
            var polarPlotBuilder = new PolarPlotBuilder(modifiedPhotometric, polarPlotSettings, polarPlotImageSettings);
            // The builder draws only the one horizontal plane and one vertical angle chosen above,
            // each with one colour.
            var imagePolarPlot = polarPlotBuilder.CreateImage();
            
            picPolarPlot.Image = imagePolarPlot;
            picPolarPlot.Refresh();
        }

        /// <summary>
        /// Opens the light loss factor dialog on the current factors; the view model is changed
        /// only on OK, and the button caption follows through its binding.
        /// </summary>
        private void btnSpecifyLLF_Click(object sender, EventArgs e)
        {
            using var form = new LightLossFactorsForm(ViewModel.LightLossFactors, LightLossFactorSettings, LightLossFactorHelp);
            if (form.ShowDialog() == DialogResult.OK)
            {
                ViewModel.LightLossFactors = form.LightLossFactors;
            }
        }

        /// <summary>
        /// Displays each horizontal angle as a pair of planes: the angle itself and the angle 180
        /// degrees on, passed through BoundAngleDegrees. Only the displayed text changes; the list
        /// item stays the raw angle.
        /// </summary>
        private void cbxHorizontalAngle_Format(object sender, ListControlConvertEventArgs e)
        {
            var item = Conversions.ToString(e.ListItem).ToDouble();
            e.Value = $"{item} - {(item + 180).BoundAngleDegrees()}";
        }

        /// <summary>
        /// SelectionChangeCommitted fires only for user selections, so setting SelectedItem in code
        /// does not redraw the plot here.
        /// </summary>
        private void cbxHorizontalAngle_SelectionChangeCommitted(object sender, EventArgs e)
        {
            UpdatePolarPlot();
        }

        private void cbxVerticalAngle_SelectionChangeCommitted(object sender, EventArgs e)
        {
            UpdatePolarPlot();
        }

        /// <summary>
        /// Lets the user pick an IES or XML file and hands its path to the NewPhotometricFile
        /// event, which receives the view model. Updating is raised while the controls, viewer and
        /// plot are refreshed and lowered afterwards. With no subscriber the file is not loaded but
        /// the controls are still refreshed.
        /// </summary>
        private void btnSelectPhotometry_Click(object sender, EventArgs e)
        {
            using var openFileDialog = new OpenFileDialog();
            openFileDialog.Filter = $"Photometry Files (*.ies; *.xml)|*.ies;*.xml|{"All Files".LocalizeOrDefault()} (*.*)|*.*";
            if (openFileDialog.ShowDialog() == DialogResult.OK)
            {
                Updating = true;
                NewPhotometricFile?.Invoke(ViewModel, openFileDialog.FileName);
                UpdateNonDataBoundControls();

                UpdateViewer();
                UpdatePolarPlot();
                Updating = false;
            }
        }

        private void btnPhotometricToolbox_Click(object sender, EventArgs e)
        {
            // With no usable source, no file name or a bad file, the toolbox is opened with
            // whatever the file name box holds, which may be empty.
            if (!ViewModel.SourceDefinitionExists || string.IsNullOrEmpty(txtPhotometricFilename.Text)) // No Source Photometry (no file, or bad file)
            {
                PhotometricToolbox.Open(txtPhotometricFilename.Text, MinimumPhotometricToolboxVersion);
                return;
            }

            // Otherwise both the original and the modified photometry are written as IES text into
            // the temp folder and opened together, so the two can be compared.
            var originalFileName = ViewModel.SourceDefinition.OriginalPhotometry.FileName;
            string tempFileNameOriginal = Path.Combine(Path.GetTempPath(), originalFileName);
            // The modified copy takes the original name with "_Modified" and, when product info
            // exists, a hyphen and the product id before the extension; "A.ies" becomes
            // "A_Modified.ies" or "A_Modified-<id>.ies".
            string tempFileNameModified = Path.Combine(Path.GetTempPath(), $"{Path.GetFileNameWithoutExtension(originalFileName)}_Modified{(ValrefenExceptionSettings.HasProductInfo ? "-" + ValrefenExceptionSettings.Settings.ProductNameId : "")}{Path.GetExtension(originalFileName)}");
            // WriteAllText overwrites any earlier file of the same name, so repeat clicks replace
            // the temp files.
            File.WriteAllText(tempFileNameOriginal, ViewModel.SourceDefinition.OriginalPhotometry.BuildIesFile());
            File.WriteAllText(tempFileNameModified, ViewModel.SourceDefinition.ModifiedPhotometry.BuildIesFile());
            PhotometricToolbox.Open([tempFileNameOriginal, tempFileNameModified], MinimumPhotometricToolboxVersion);
        }
        
        /// <summary>
        /// Only the file name and the full text of the emergency IES file are kept in the view
        /// model; the path is not stored, so later use relies on the kept text.
        /// </summary>
        private void btnSelectEmergencyPhotometry_Click(object sender, EventArgs e)
        {
            using var openFileDialog = new OpenFileDialog();
            openFileDialog.Filter = $"Photometry Files (*.ies)|*.ies";
            if (openFileDialog.ShowDialog() == DialogResult.OK)
            {
                ViewModel.EmergencyPhotometricFileName = Path.GetFileName(openFileDialog.FileName);
                ViewModel.EmergencyPhotometricFileData = File.ReadAllText(openFileDialog.FileName);
            }
        }

        /// <summary>
        /// Clearing both values sets the emergency photometry back to none; the toolbox handler
        /// then opens with no file.
        /// </summary>
        private void btnClearEmergencyPhotometry_Click(object sender, EventArgs e)
        {
            ViewModel.EmergencyPhotometricFileName = null;
            ViewModel.EmergencyPhotometricFileData = null;
        }

        /// <summary>
        /// The stored emergency text is written back to a temp file named after the original file,
        /// because no path to the source file is kept.
        /// </summary>
        private void btnPhotometricToolboxEmergency_Click(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(ViewModel.EmergencyPhotometricFileName))
            {
                PhotometricToolbox.Open("", MinimumPhotometricToolboxVersion);
                return;
            }

            string tempFileNameEmergency = Path.Combine(Path.GetTempPath(), ViewModel.EmergencyPhotometricFileName);
            File.WriteAllText(tempFileNameEmergency, ViewModel.EmergencyPhotometricFileData);
            PhotometricToolbox.Open([tempFileNameEmergency], MinimumPhotometricToolboxVersion);
        }
        
        /// <summary>
        /// Each display toggle simply rebuilds the scene, since UpdateViewer reads all the checkbox
        /// states itself.
        /// </summary>
        private void chkShowLuminaireGeometry_CheckedChanged(object sender, EventArgs e)
        {
            UpdateViewer();
        }

        private void chkShowLuminousBox_CheckedChanged(object sender, EventArgs e)
        {
            UpdateViewer();
        }

        private void chkShowElumToolsPhotometricWeb_CheckedChanged(object sender, EventArgs e)
        {
            UpdateViewer();
        }

        /// <summary>
        /// Opens the colour selector in luminance mode on the current filter colour, with recent
        /// and favourite colour lists and dialog settings from application settings.
        /// </summary>
        private void txtColorFilter_Click(object sender, EventArgs e)
        {
            using var form = new ColorSelectorForm(
                ColorSelectorMode.Luminance, 
                ViewModel.Color, 
                "Color Filter", 
                ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.RecentColors).SettingsPath, 
                ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.FavoriteColors).SettingsPath, 
                ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.ColorSelectorForm),
                ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Luminance_Color));
            
            if (form.ShowDialog() == DialogResult.OK)
            {
                ViewModel.Color = form.Color;
                // The colour factor follows the chosen colour's emittance unless the user has
                // overridden it, so a manual factor is not overwritten.
                if (!ViewModel.ColorFactorOverride)
                {
                    ViewModel.ColorFactor = form.Color.Emittance;
                }
            }
        }
        
        /// <summary>
        /// Checking the override moves focus to the colour factor box so the user can type a value
        /// at once; unchecking does nothing here.
        /// </summary>
        private void chkColorFactorOverride_CheckedChanged(object sender, EventArgs e)
        {
            if (chkColorFactorOverride.Checked)
            {
                txtColorFactor.Focus();
            }
        }

        /// <summary>
        /// Edits the luminaire notes in a text dialog; the notes and the button icon change only on
        /// OK.
        /// </summary>
        private void btnNotes_Click(object sender, EventArgs e)
        {
            using var notesForm = new TextForm
            {
                FormText = ViewModel.LuminaireNotes
            };
            notesForm.ShowDialog();
            if (notesForm.DialogResult == DialogResult.OK)
            {
                ViewModel.LuminaireNotes = notesForm.FormText;
                UpdateBtnNotes(notesForm.FormText.IsNullOrEmpty());
            }
        }

        /// <summary>
        /// The icon shows whether notes exist: an insert icon when they are empty and a notes icon
        /// otherwise.
        /// </summary>
        private void UpdateBtnNotes(bool lacksNotes)
        {
            if (lacksNotes)
            {
                btnNotes.Image = Resources.Insert_16x16;
            }
            else
            {
                btnNotes.Image = Resources.Notes_16x16;
            }
        }

        /// <summary>
        /// Disposes the designer component container only when called for managed disposal;
        /// base.Dispose runs in the finally block, so it still runs if the container's disposal
        /// throws.
        /// </summary>
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components is not null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
    }
}
