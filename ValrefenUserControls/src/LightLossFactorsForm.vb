' Shows a dialog that edits a LightLossFactors object through data bindings. Both constructors
' store the object first and then call UpdateDataBindings, which ties the advanced-mode check box,
' the total-factor spinner and its read-only state, and the grid's enabled state to that object.
' It also fills the grid with the object's factors. Mouse-up handlers select the editors' text.
Imports Valrefen.Utilities
Imports Valrefen.Utilities.ControlBindingsCollectionExtensions
Imports DevExpress.XtraEditors

Public Class LightLossFactorsForm
    Inherits ValrefenForm(Of LightLossFactorsFormSettings)

    Public Property LightLossFactors As Valrefen.Utilities.LightLossFactors

    Public Sub New(factors As Valrefen.Utilities.LightLossFactors)
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LightLossFactors = factors
        ' Must run after LightLossFactors is assigned, because the bindings read that property as
        ' their data source.
        UpdateDataBindings()
    End Sub

    Public Sub New(factors As Valrefen.Utilities.LightLossFactors, info As Valrefen.Utilities.ValrefenSettingsProviderInfo, help As Valrefen.Utilities.ValrefenHelpTopicProvider)
        MyBase.New(info, help)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LightLossFactors = factors
        UpdateDataBindings()
    End Sub

    Private Sub UpdateDataBindings()
        ' Only this binding writes back on every change. The others write back when their control
        ' validates, usually on losing focus.
        chkAdvanced.DataBindings.Add(
            Function(x As CheckBox) x.Checked,
            LightLossFactors,
            Function(x As LightLossFactors) x.AdvancedMode,
            DataSourceUpdateMode.OnPropertyChanged)

        stpTotalLightLossFactor.DataBindings.Add(
            Function(x As NumericUpDown) x.Text,
            LightLossFactors,
            Function(x As LightLossFactors) x.TotalLightLossFactor,
            DataSourceUpdateMode.OnValidation)

        stpTotalLightLossFactor.DataBindings.Add(
            Function(x As NumericUpDown) x.ReadOnly,
            LightLossFactors,
            Function(x As LightLossFactors) x.TotalLightLossFactorReadOnly,
            DataSourceUpdateMode.OnValidation)

        grdFactors.DataBindings.Add(
            Function(x As DevExpress.XtraGrid.GridControl) x.Enabled,
            LightLossFactors,
            Function(x As LightLossFactors) x.FactorsEnabled,
            DataSourceUpdateMode.OnValidation)
        ' The grid gets a List copied now, so factors added to or removed from Factors later do
        ' not appear.
        grdFactors.DataSource = LightLossFactors.Factors.ToList
    End Sub

    ''' <summary>
    ''' Selecting all on click lets typing replace the whole value.
    ''' </summary>
    Private Sub DecimalFractionEdit_MouseUp(sender As Object, e As MouseEventArgs) Handles DecimalFractionEdit.MouseUp
        Dim txtEdit = CType(sender, BaseEdit)
        txtEdit.SelectAll()
    End Sub

    Private Sub stpTotalLightLossFactor_MouseUp(sender As Object, e As MouseEventArgs) Handles stpTotalLightLossFactor.MouseUp
        stpTotalLightLossFactor.Select(0, stpTotalLightLossFactor.Text.Length)
    End Sub

    Private Sub stpTotalLightLossFactor_ValueChanged(sender As Object, e As EventArgs) Handles stpTotalLightLossFactor.ValueChanged
        stpTotalLightLossFactor.Select(stpTotalLightLossFactor.Text.Length - 1, 0)
    End Sub

End Class

''' <summary>
''' The empty namespace keeps the serialized settings free of a namespace. They hold only the window
''' position.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="")> _
Public Class LightLossFactorsFormSettings
    Implements IFormGeneralSettings

    <System.Runtime.Serialization.DataMember> _
    Public Property PositionSettings As New FormPositionSettings Implements Valrefen.Utilities.IFormGeneralSettings.PositionSettings
End Class
