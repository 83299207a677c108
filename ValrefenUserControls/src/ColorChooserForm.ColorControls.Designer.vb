Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Class ColorChooserForm
    Inherits Valrefen.Utilities.ValrefenForm(Of ColorChooserFormSettings)

    Friend WithEvents spnHue As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblLuminance As System.Windows.Forms.Label
    Friend WithEvents lblSaturation As System.Windows.Forms.Label
    Friend WithEvents lblHue As System.Windows.Forms.Label
    Friend WithEvents spnBlue As System.Windows.Forms.NumericUpDown
    Friend WithEvents spnGreen As System.Windows.Forms.NumericUpDown
    Friend WithEvents spnRed As System.Windows.Forms.NumericUpDown
    Friend WithEvents picSaturation As System.Windows.Forms.PictureBox
    Friend WithEvents pnlSatLum As System.Windows.Forms.Panel
    Friend WithEvents trkTransmittance As System.Windows.Forms.TrackBar
    Friend WithEvents pnlReflectance As System.Windows.Forms.Panel
    Friend WithEvents trkReflectance As System.Windows.Forms.TrackBar
    Friend WithEvents spnTransmittance As System.Windows.Forms.NumericUpDown
    Friend WithEvents spnReflectance As System.Windows.Forms.NumericUpDown
    Friend WithEvents picLockBox As System.Windows.Forms.PictureBox
    Friend WithEvents lblSameReflectance As System.Windows.Forms.Label
    Friend WithEvents lblTransmittance As System.Windows.Forms.Label
    Friend WithEvents lblReflectance As System.Windows.Forms.Label
    Friend WithEvents lblBlue As System.Windows.Forms.Label
    Friend WithEvents lblRed As System.Windows.Forms.Label
    Friend WithEvents lblGreen As System.Windows.Forms.Label
    Friend WithEvents picLuminance As System.Windows.Forms.PictureBox
    Friend WithEvents picHue As System.Windows.Forms.PictureBox
    Friend WithEvents pnlGrayScale As System.Windows.Forms.Panel
    Friend WithEvents pnlColorWheel As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ValrefenColorBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblSRE As System.Windows.Forms.Label
    Friend WithEvents spnSRE As System.Windows.Forms.NumericUpDown
    Friend WithEvents TabControlReflectance As System.Windows.Forms.TabControl
    Friend WithEvents TabPageRecent As System.Windows.Forms.TabPage
    Friend WithEvents lblRecentHSL As System.Windows.Forms.Label
    Friend WithEvents lblRecentRGB As System.Windows.Forms.Label
    Friend WithEvents grdRecent As DevExpress.XtraGrid.GridControl
    Friend WithEvents RecentView As GridView
    Friend WithEvents colRecentColor As GridColumn
    Friend WithEvents colRecentReflectance As GridColumn
    Friend WithEvents colRecentTransmittance As GridColumn
    Friend WithEvents colRecentDescription As GridColumn
    Friend WithEvents TabPageFavorites As System.Windows.Forms.TabPage
    Friend WithEvents lblFavoritesHSL As System.Windows.Forms.Label
    Friend WithEvents lblFavoritesRGB As System.Windows.Forms.Label
    Friend WithEvents grdFavorites As DevExpress.XtraGrid.GridControl
    Friend WithEvents FavoritesView As GridView
    Friend WithEvents colFavoritesColor As GridColumn
    Friend WithEvents colFavoritesReflectance As GridColumn
    Friend WithEvents colFavoritesTransmittance As GridColumn
    Friend WithEvents colFavoritesDescription As GridColumn
    Friend WithEvents btnDeleteFavorite As System.Windows.Forms.Button
    Friend WithEvents btnAddFavorite As System.Windows.Forms.Button
    Friend WithEvents TabPageCommon As System.Windows.Forms.TabPage
    Friend WithEvents lblCommonHSL As System.Windows.Forms.Label
    Friend WithEvents lblCommonRGB As System.Windows.Forms.Label
    Friend WithEvents grdCommon As DevExpress.XtraGrid.GridControl

End Class
