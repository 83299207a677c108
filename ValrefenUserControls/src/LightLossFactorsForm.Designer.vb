<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LightLossFactorsForm
    Inherits Valrefen.Utilities.ValrefenForm(Of LightLossFactorsFormSettings)

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DecimalFractionEdit = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.chkAdvanced = New System.Windows.Forms.CheckBox()
        Me.grdFactors = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAbbreviation = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.stpTotalLightLossFactor = New NumericUpDownCorrectReadOnly()
        Me.ValrefenHelpButton1 = New ValrefenHelpButton()
        CType(Me.DecimalFractionEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdFactors, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stpTotalLightLossFactor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DecimalFractionEdit
        '
        Me.DecimalFractionEdit.AutoHeight = False
        Me.DecimalFractionEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.DecimalFractionEdit.DisplayFormat.FormatString = "0.00"
        Me.DecimalFractionEdit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.DecimalFractionEdit.EditFormat.FormatString = "0.00"
        Me.DecimalFractionEdit.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.DecimalFractionEdit.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.DecimalFractionEdit.Mask.EditMask = "##0.00"
        Me.DecimalFractionEdit.Mask.UseMaskAsDisplayFormat = True
        Me.DecimalFractionEdit.Name = "DecimalFractionEdit"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(268, 427)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(187, 427)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'chkAdvanced
        '
        Me.chkAdvanced.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAdvanced.AutoSize = True
        Me.chkAdvanced.Location = New System.Drawing.Point(297, 53)
        Me.chkAdvanced.Name = "chkAdvanced"
        Me.chkAdvanced.Size = New System.Drawing.Size(75, 17)
        Me.chkAdvanced.TabIndex = 7
        Me.chkAdvanced.Text = "Advanced"
        Me.chkAdvanced.UseVisualStyleBackColor = True
        '
        'grdFactors
        '
        Me.grdFactors.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdFactors.Location = New System.Drawing.Point(15, 76)
        Me.grdFactors.LookAndFeel.SkinName = "Office 2010 Silver"
        Me.grdFactors.LookAndFeel.UseDefaultLookAndFeel = False
        Me.grdFactors.MainView = Me.GridView1
        Me.grdFactors.Name = "grdFactors"
        Me.grdFactors.Size = New System.Drawing.Size(357, 345)
        Me.grdFactors.TabIndex = 10
        Me.grdFactors.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colName, Me.colAbbreviation, Me.colValue})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(1477, 485, 216, 178)
        Me.GridView1.GridControl = Me.grdFactors
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        '
        'colName
        '
        Me.colName.FieldName = "Name"
        Me.colName.Name = "colName"
        Me.colName.OptionsColumn.AllowFocus = False
        Me.colName.OptionsColumn.ReadOnly = True
        Me.colName.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.colName.Visible = True
        Me.colName.VisibleIndex = 0
        Me.colName.Width = 226
        '
        'colAbbreviation
        '
        Me.colAbbreviation.AppearanceCell.Options.UseTextOptions = True
        Me.colAbbreviation.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAbbreviation.AppearanceHeader.Options.UseTextOptions = True
        Me.colAbbreviation.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAbbreviation.FieldName = "Abbreviation"
        Me.colAbbreviation.Name = "colAbbreviation"
        Me.colAbbreviation.OptionsColumn.AllowFocus = False
        Me.colAbbreviation.OptionsColumn.ReadOnly = True
        Me.colAbbreviation.Visible = True
        Me.colAbbreviation.VisibleIndex = 1
        Me.colAbbreviation.Width = 80
        '
        'colValue
        '
        Me.colValue.AppearanceHeader.Options.UseTextOptions = True
        Me.colValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colValue.ColumnEdit = Me.DecimalFractionEdit
        Me.colValue.FieldName = "Value"
        Me.colValue.Name = "colValue"
        Me.colValue.Visible = True
        Me.colValue.VisibleIndex = 2
        Me.colValue.Width = 60
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(115, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Total Light Loss Factor"
        '
        'stpTotalLightLossFactor
        '
        Me.stpTotalLightLossFactor.DecimalPlaces = 2
        Me.stpTotalLightLossFactor.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.stpTotalLightLossFactor.Location = New System.Drawing.Point(312, 12)
        Me.stpTotalLightLossFactor.Name = "stpTotalLightLossFactor"
        Me.stpTotalLightLossFactor.Size = New System.Drawing.Size(60, 20)
        Me.stpTotalLightLossFactor.TabIndex = 11
        Me.stpTotalLightLossFactor.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ValrefenHelpButton1
        '
        Me.ValrefenHelpButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValrefenHelpButton1.AutoSize = True
        Me.ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent
        Me.ValrefenHelpButton1.Location = New System.Drawing.Point(349, 427)
        Me.ValrefenHelpButton1.Name = "ValrefenHelpButton1"
        Me.ValrefenHelpButton1.ShowParentFormHelp = True
        Me.ValrefenHelpButton1.Size = New System.Drawing.Size(23, 23)
        Me.ValrefenHelpButton1.TabIndex = 12
        '
        'LightLossFactorsForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(384, 462)
        Me.Controls.Add(Me.ValrefenHelpButton1)
        Me.Controls.Add(Me.stpTotalLightLossFactor)
        Me.Controls.Add(Me.chkAdvanced)
        Me.Controls.Add(Me.grdFactors)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(300, 400)
        Me.Name = "LightLossFactorsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Light Loss Factors"
        CType(Me.DecimalFractionEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdFactors, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stpTotalLightLossFactor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents chkAdvanced As System.Windows.Forms.CheckBox
    Friend WithEvents grdFactors As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAbbreviation As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DecimalFractionEdit As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents stpTotalLightLossFactor As Valrefen.UserControls.NumericUpDownCorrectReadOnly
    Friend WithEvents ValrefenHelpButton1 As Valrefen.UserControls.ValrefenHelpButton
End Class
