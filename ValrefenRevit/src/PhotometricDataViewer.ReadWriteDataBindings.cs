/*
 * Binds the photometric viewer's input controls to properties of its ViewModel through a
 * DataBindings.Add overload that takes lambda selectors for the control property and the view
 * model property. SourceDefinitionExists and OtherDefinitionExists each gate one group of
 * bindings. Several controls get a second binding to Enabled or Writeable, so a view model flag
 * decides whether another field can be edited.
 */
using System.Windows.Forms;
using Valrefen.UI;

namespace Valrefen.Revit
{
    public partial class PhotometricDataViewer : UserControl
    {
        /// <summary>
        /// Each flag is read once, when this method runs. If both are false, no bindings are added
        /// and the controls stay unbound.
        /// </summary>
        private void AddReadWriteDataBindings()
        {
            // Source group: lamp, wattage, ballast, color temperature, color factor and
            // horticulture values.
            if (ViewModel.SourceDefinitionExists)
            {
                this.txtCustomLampCount.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.LampCount);
                this.txtCustomLampLumens.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.LampLumens);
                this.txtCustomProrationFactor.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.ProrationFactor);
                this.txtCustomLuminaireWatts.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.InputWatts);
                this.txtCustomBallastFactor.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.BallastFactor);
                // The ballast factor box can be edited only while LightLossFactorsAdvancedMode is
                // true. Its value is still bound either way.
                this.txtCustomBallastFactor.DataBindings.Add((TextBox x) => x.Enabled, ViewModel, (PhotometricDataViewerViewModel x) => x.LightLossFactorsAdvancedMode);
                this.txtColorTemperature.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.ColorTemperature);

                // Only the color factor value is bound here. Its Writeable binding sits in the
                // other-definition block, so the override gating works only when
                // OtherDefinitionExists is also true.
                this.txtColorFactor.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.ColorFactor);
                this.txtCustomPhotosyntheticPhotonFlux.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.PhotosyntheticPhotonFlux);
                this.txtCustomPhotoSyntheticPhotonFluxFactor.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.PhotosyntheticPhotonFluxFactor);
                this.chkHorticulture.DataBindings.Add((CheckBox x) => x.Checked, ViewModel, (PhotometricDataViewerViewModel x) => x.Horticulture);
                this.chkHorticultureOnly.DataBindings.Add((CheckBox x) => x.Checked, ViewModel, (PhotometricDataViewerViewModel x) => x.HorticultureOnly);
                // HorticultureOnly can be toggled only while Horticulture is checked. This code
                // doesn't clear HorticultureOnly when Horticulture is turned off.
                this.chkHorticultureOnly.DataBindings.Add((CheckBox x) => x.Enabled, ViewModel, (PhotometricDataViewerViewModel x) => x.Horticulture);
                // The tooltip panel is shown exactly when HorticultureOnly is true.
                this.pnlHorticultureToolTip.DataBindings.Add((FlowLayoutPanel x) => x.Visible, ViewModel, (PhotometricDataViewerViewModel x) => x.HorticultureOnly);
            }

            // Other group: emergency settings, luminous area display mode, color factor override
            // and luminous dimensions.
            if (ViewModel.OtherDefinitionExists)
            {
                // NotEmergency and Emergency get separate bindings. This code doesn't link them,
                // so any exclusivity between them comes from the view model.
                this.optNotEmergency.DataBindings.Add((CheckBox x) => x.Checked, ViewModel, (PhotometricDataViewerViewModel x) => x.NotEmergency);
                this.optEmergency.DataBindings.Add((CheckBox x) => x.Checked, ViewModel, (PhotometricDataViewerViewModel x) => x.Emergency);
                this.chkEmergencyOnly.DataBindings.Add((CheckBox x) => x.Checked, ViewModel, (PhotometricDataViewerViewModel x) => x.EmergencyOnly);
                // The EmergencyOnly checkbox and the output factor box below are enabled only
                // while Emergency is true.
                this.chkEmergencyOnly.DataBindings.Add((CheckBox x) => x.Enabled, ViewModel, (PhotometricDataViewerViewModel x) => x.Emergency);
                this.txtEmergencyOutputFactor.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.EmergencyOutputFactor);
                this.txtEmergencyOutputFactor.DataBindings.Add((ValrefenNumericTextbox x) => x.Enabled, ViewModel, (PhotometricDataViewerViewModel x) => x.Emergency);
                this.txtEmergencyPhotometricFilename.DataBindings.Add((TextBox x) => x.Text, ViewModel, (PhotometricDataViewerViewModel x) => x.EmergencyPhotometricFileName);
                this.cbxLuminousAreaDisplayMode.DataBindings.Add((ValrefenComboBox x) => x.SelectedItem, ViewModel, (PhotometricDataViewerViewModel x) => x.LuminousAreaDisplayMode);
                // This binding and the next share ColorFactorOverride, so checking the override
                // checkbox makes the color factor box writeable.
                this.txtColorFactor.DataBindings.Add((ValrefenNumericTextbox x) => x.Writeable, ViewModel, (PhotometricDataViewerViewModel x) => x.ColorFactorOverride);
                this.chkColorFactorOverride.DataBindings.Add((CheckBox x) => x.Checked, ViewModel, (PhotometricDataViewerViewModel x) => x.ColorFactorOverride);
                this.txtCustomLuminousLength.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.LuminousLength);
                this.txtCustomLuminousWidth.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.LuminousWidth);
                this.txtCustomLuminousHeight.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, ViewModel, (PhotometricDataViewerViewModel x) => x.LuminousHeight);
            }
        }
    }
}
