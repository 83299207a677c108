/*
 * Code-behind for a dialog that collects the inputs of a lighting layout: calculation boundaries,
 * calculation points, one luminaire, optional exclusion masks, and an optional ceiling grid or
 * rotation. The caller builds the form with its current selections. Initialize then fills the
 * panels and read-only number boxes, and enables OK only when boundaries, calculation points and a
 * luminaire are present. Each selection button closes the dialog with DialogResult.Retry and
 * leaves its own name in Mode, so the caller can tell which pick was requested. Both constructors
 * rewire the Click handlers and rename the buttons, which is what makes those names usable.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Revit.DB;

using static Valrefen.Core.EnumerableExtensions;
using static Valrefen.Core.EnumResourceConverterModule;
using static Valrefen.Core.ValrefenUnitConversion;
using static Valrefen.UI.ValrefenNumericTextboxExtensions;
using static Valrefen.UI.StringExtensions;


namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public partial class LayoutAssistantSelectionForm : Valrefen.UI.ValrefenForm
    {
        public LayoutAssistantSelectionForm() : base(ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.Layout_Assistant_Selection))
        {
            InitializeComponent();
            // InitializeComponent already subscribed Click on the backing fields. Each setter
            // removes that handler and adds it back, so every button ends with exactly one
            // subscription. The OK and Cancel setters wire nothing, because those buttons close
            // the form through their DialogResult.
            btnSelectLuminaire = _btnSelectLuminaire;
            btnSelectGrid = _btnSelectGrid;
            btnCancel = _btnCancel;
            btnOK = _btnOK;
            btnRotation = _btnRotation;
            btnSelectMaskElements = _btnSelectMaskElements;
            btnSelectMaskRegions = _btnSelectMaskRegions;
            btnSelectBoundaries = _btnSelectBoundaries;
            btnSelectBoundary = _btnSelectBoundary;
            btnSelectSingleCalcPointsGrid = _btnSelectSingleCalcPointsGrid;
            btnSelectMultipleCalcPointsGrid = _btnSelectMultipleCalcPointsGrid;
            // The designer names carry a leading underscore. Renaming the buttons here makes Mode
            // read, for example, "btnSelectLuminaire" rather than "_btnSelectLuminaire".
            _btnSelectLuminaire.Name = "btnSelectLuminaire";
            _btnSelectGrid.Name = "btnSelectGrid";
            _btnCancel.Name = "btnCancel";
            _btnOK.Name = "btnOK";
            _btnRotation.Name = "btnRotation";
            _btnSelectMaskElements.Name = "btnSelectMaskElements";
            _btnSelectMaskRegions.Name = "btnSelectMaskRegions";
            _btnSelectBoundaries.Name = "btnSelectBoundaries";
            _btnSelectBoundary.Name = "btnSelectBoundary";
            _btnSelectSingleCalcPointsGrid.Name = "btnSelectSingleCalcPointsGrid";
            _btnSelectMultipleCalcPointsGrid.Name = "btnSelectMultipleCalcPointsGrid";
        }

        public LayoutAssistantSelectionForm(Document doc, List<BoundaryElement> boundaries, List<CalcPointsDefinitionInstance> calcPoints, LuminaireFamilyInstance luminaire, List<Element> maskElements, List<BoundaryElement> maskRegions, List<Valrefen.Core.Vector3> ceilingGrid, List<Valrefen.Core.Vector3> rotation, Valrefen.Core.Units lengthUnits, Valrefen.UI.ValrefenHelpTopicProvider help, Valrefen.Core.ValrefenSettingsProviderInfo info) : base(info, help)
        {
            InitializeComponent();
            // The active view's calculation mode is applied first and then read back, which
            // decides the calculation point requirement text.
            doc.ActiveGraphicalView().ApplyCalculationMode();
            Initialize(doc.ActiveGraphicalView().GetCalculationMode());
            // Doc must be set before the list overload runs, because the mask region labels read
            // the project length units from it.
            Doc = doc;
            Initialize(boundaries, calcPoints, luminaire, maskElements, maskRegions, ceilingGrid, rotation, lengthUnits);
            // Same handler rewiring and renaming as the parameterless constructor.
            btnSelectLuminaire = _btnSelectLuminaire;
            btnSelectGrid = _btnSelectGrid;
            btnCancel = _btnCancel;
            btnOK = _btnOK;
            btnRotation = _btnRotation;
            btnSelectMaskElements = _btnSelectMaskElements;
            btnSelectMaskRegions = _btnSelectMaskRegions;
            btnSelectBoundaries = _btnSelectBoundaries;
            btnSelectBoundary = _btnSelectBoundary;
            btnSelectSingleCalcPointsGrid = _btnSelectSingleCalcPointsGrid;
            btnSelectMultipleCalcPointsGrid = _btnSelectMultipleCalcPointsGrid;
            _btnSelectLuminaire.Name = "btnSelectLuminaire";
            _btnSelectGrid.Name = "btnSelectGrid";
            _btnCancel.Name = "btnCancel";
            _btnOK.Name = "btnOK";
            _btnRotation.Name = "btnRotation";
            _btnSelectMaskElements.Name = "btnSelectMaskElements";
            _btnSelectMaskRegions.Name = "btnSelectMaskRegions";
            _btnSelectBoundaries.Name = "btnSelectBoundaries";
            _btnSelectBoundary.Name = "btnSelectBoundary";
            _btnSelectSingleCalcPointsGrid.Name = "btnSelectSingleCalcPointsGrid";
            _btnSelectMultipleCalcPointsGrid.Name = "btnSelectMultipleCalcPointsGrid";
        }

        public override void Localize()
        {
            base.Localize();
            if (System.Threading.Thread.CurrentThread.CurrentUICulture.ThreeLetterISOLanguageName.ToLower() == "deu") // If German Language and/or Schweiz...
            {
                // Widens the form by 15%; for example, a 309-pixel form becomes Math.Round(355.35)
                // = 355.
                Width = (int)Math.Round(1.15 * Width);
            }
        }

        /// <summary>
        /// Holds the renamed Name of the last selection button clicked. The OK and Cancel buttons
        /// never set it.
        /// </summary>
        public string Mode { get; set; }
        /// <summary>
        /// Document whose project length units are used to format mask region areas.
        /// </summary>
        public Document Doc { get; set; }
        /// <summary>
        /// Horticulture requires PPFD calculation points, and every other mode requires illuminance
        /// ones. The label text is built from the mode and metric resource strings.
        /// </summary>
        private void Initialize(CalculationMode calculationMode)
        {
            Text = Valrefen.UI.ControlExtensions.LocalizeOrDefault("Layout Assistant Selection");
            if (calculationMode == CalculationMode.Horticulture)
            {
                lblCalcPointRequirements.Text = "Must be " + calculationMode.ToResourceString() + " " + Valrefen.Core.CalcPoints.Metric.PhotosyntheticPhotonFluxDensity.ToResourceString();
            }
            else
            {
                lblCalcPointRequirements.Text = "Must be " + calculationMode.ToResourceString() + " " + Valrefen.Core.CalcPoints.Metric.Illuminance.ToResourceString();
            }
        }

        /// <summary>
        /// Each panel is cleared only when there is something to show. A null or empty input
        /// therefore leaves the designer's Required or Optional hint labels in place.
        /// </summary>
        public void Initialize(List<BoundaryElement> boundaries, List<CalcPointsDefinitionInstance> calcPoints, LuminaireFamilyInstance luminaire, List<Element> maskElements, List<BoundaryElement> maskRegions, List<Valrefen.Core.Vector3> ceilingGrid, List<Valrefen.Core.Vector3> rotation, Valrefen.Core.Units lengthUnits)
        {
            if (boundaries is not null && boundaries.Count > 0)
            {
                pnlSpatialElements.Controls.Clear();
                pnlSpatialElements.Controls.AddRange(boundaries.Select(x => new Label { Text = x.Name, AutoSize = true }).ToArray());
            }

            if (calcPoints is not null && calcPoints.Count > 0)
            {
                pnlCalcPoints.Controls.Clear();
                // Clearing this panel also removes lblCalcPointRequirements, whose text
                // Initialize(CalculationMode) had set.
                pnlCalcPoints.Controls.AddRange(calcPoints.Select(x => new Label { Text = x.CalcPointsDefinition.Name, AutoSize = true }).ToArray());
            }

            if (luminaire is not null)
            {
                pnlLuminaire.Controls.Clear();
                // The luminaire is shown as two lines: family name, then type name.
                pnlLuminaire.Controls.Add(new Label { Text = luminaire.Symbol.FamilyName, AutoSize = true });
                pnlLuminaire.Controls.Add(new Label { Text = luminaire.Symbol.SymbolName, AutoSize = true });
            }

            // The panel is cleared once for both mask lists, so element labels and region labels
            // appear together. Clearing inside each branch would drop the element labels whenever
            // regions are also given.
            if ((maskElements is not null && maskElements.Count > 0) || (maskRegions is not null && maskRegions.Count > 0))
            {
                pnlExclusionMasks.Controls.Clear();
            }

            if (maskElements is not null && maskElements.Count > 0)
            {
                pnlExclusionMasks.Controls.AddRange(maskElements.Select(x => new Label { Text = x.CategoryAndElementName(), AutoSize = true }).ToArray());
            }

            if (maskRegions is not null && maskRegions.Count > 0)
            {
                foreach (BoundaryElement maskRegion in maskRegions)
                {
                    // The boundary area is in square feet. ConvertUnits here applies a length
                    // conversion to it twice, once per dimension, and the result is labelled with
                    // the squared length abbreviation.
                    string text = string.Format("{0} ({1} {2}²)", maskRegion.Name, Valrefen.Core.NumericExtensions.ToNumericString(maskRegion.Boundary.Area.ConvertUnits(Valrefen.Core.Units.Feet, ProjectUnits.Length(Doc)).ConvertUnits(Valrefen.Core.Units.Feet, ProjectUnits.Length(Doc))), Valrefen.Core.UnitsExtensions.Abbreviation(ProjectUnits.Length(Doc)));
                    pnlExclusionMasks.Controls.Add(new Label { Text = text, AutoSize = true });
                }
            }

            // Points are taken in order: u runs from the first point to the second, and v from the
            // second to the third. For (0,0), (2,0), (2,4) this gives U = 2, V = 4 and a rotation
            // of atan2(0, 2) = 0°. Any points beyond the third are ignored.
            if (ceilingGrid is not null && ceilingGrid.Count >= 3)
            {
                var u = ceilingGrid[1] - ceilingGrid[0];
                var v = ceilingGrid[2] - ceilingGrid[1];
                txtGridU.Value = u.Magnitude();
                txtGridV.Value = v.Magnitude();
                txtRotation.Value = Math.Atan2(u.Y, u.X).ToDegrees();
            }

            // This runs after the grid branch, so two rotation points override the grid's angle;
            // for example, (0,0) to (1,1) gives 45°.
            if (rotation is not null && rotation.Count >= 2)
            {
                var p = rotation[1] - rotation[0];
                txtRotation.Value = Math.Atan2(p.Y, p.X).ToDegrees();
            }

            // Visibility checks only for null, not for how many points the lists hold.
            txtGridU.HideText = ceilingGrid is null;
            txtGridV.HideText = ceilingGrid is null;
            txtRotation.HideText = ceilingGrid is null && rotation is null;
            // Only the length boxes take the project units; rotation keeps the degrees set in the
            // designer.
            txtGridU.DisplayUnits = lengthUnits;
            txtGridV.DisplayUnits = lengthUnits;
            // Masks, grid and rotation are optional. Only null counts as missing, so an empty list
            // still enables OK.
            btnOK.Enabled = boundaries is not null && luminaire is not null && calcPoints is not null;
        }

        /// <summary>
        /// Setting DialogResult on a modal form closes it. Retry marks the close as a request for
        /// another pick rather than OK or Cancel, and Mode says which pick.
        /// </summary>
        private void btnSelectBoundary_Click(object sender, EventArgs e)
        {
            Mode = ((Button)sender).Name;
            DialogResult = DialogResult.Retry;
        }

        /// <summary>
        /// Differs from the Single boundary handler only through the sender name stored in Mode.
        /// </summary>
        private void btnSelectBoundaries_Click(object sender, EventArgs e)
        {
            Mode = ((Button)sender).Name;
            DialogResult = DialogResult.Retry;
        }

        private void btnSelectLuminaire_Click(object sender, EventArgs e)
        {
            Mode = ((Button)sender).Name;
            DialogResult = DialogResult.Retry;
        }

        private void btnSelectMaskElements_Click(object sender, EventArgs e)
        {
            Mode = ((Button)sender).Name;
            DialogResult = DialogResult.Retry;
        }

        private void btnSelectMaskRegions_Click(object sender, EventArgs e)
        {
            Mode = ((Button)sender).Name;
            DialogResult = DialogResult.Retry;
        }

        /// <summary>
        /// The button text asks for three points, matching the three that Initialize reads from
        /// ceilingGrid.
        /// </summary>
        private void btnSelectGrid_Click(object sender, EventArgs e)
        {
            Mode = ((Button)sender).Name;
            DialogResult = DialogResult.Retry;
        }

        /// <summary>
        /// The button text asks for two points, matching the two that Initialize reads from
        /// rotation.
        /// </summary>
        private void btnRotation_Click(object sender, EventArgs e)
        {
            Mode = ((Button)sender).Name;
            DialogResult = DialogResult.Retry;
        }

        /// <summary>
        /// Calculation points, like boundaries, have Single and Multiple buttons that differ only
        /// in the Mode name they leave.
        /// </summary>
        private void btnSelectSingleCalcPointsGrid_Click(object sender, EventArgs e)
        {
            Mode = ((Button)sender).Name;
            DialogResult = DialogResult.Retry;
        }

        private void btnSelectMultipleCalcPointsGrid_Click(object sender, EventArgs e)
        {
            Mode = ((Button)sender).Name;
            DialogResult = DialogResult.Retry;
        }
    }
}
