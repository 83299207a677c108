<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ValrefenSettingsForm(Of T As New)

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
        Me.btnHelp = New ValrefenHelpButton()
        Me.btnResetToDefaults = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.prpSettings = New System.Windows.Forms.PropertyGrid()
        Me.SuspendLayout()
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.AutoSize = True
        Me.btnHelp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnHelp.BackColor = System.Drawing.Color.Transparent
        Me.btnHelp.Location = New System.Drawing.Point(349, 527)
        Me.btnHelp.Margin = New System.Windows.Forms.Padding(3, 9, 3, 3)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.ShowParentFormHelp = True
        Me.btnHelp.Size = New System.Drawing.Size(23, 23)
        Me.btnHelp.TabIndex = 9
        '
        'btnResetToDefaults
        '
        Me.btnResetToDefaults.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnResetToDefaults.Location = New System.Drawing.Point(12, 527)
        Me.btnResetToDefaults.Margin = New System.Windows.Forms.Padding(3, 9, 3, 3)
        Me.btnResetToDefaults.Name = "btnResetToDefaults"
        Me.btnResetToDefaults.Size = New System.Drawing.Size(100, 23)
        Me.btnResetToDefaults.TabIndex = 8
        Me.btnResetToDefaults.Text = "Reset to Defaults"
        Me.btnResetToDefaults.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(268, 527)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(3, 9, 3, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(187, 527)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(3, 9, 3, 3)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'prpSettings
        '
        Me.prpSettings.Dock = System.Windows.Forms.DockStyle.Top
        Me.prpSettings.Location = New System.Drawing.Point(0, 0)
        Me.prpSettings.Name = "prpSettings"
        Me.prpSettings.PropertySort = System.Windows.Forms.PropertySort.NoSort
        Me.prpSettings.Size = New System.Drawing.Size(384, 515)
        Me.prpSettings.TabIndex = 10
        Me.prpSettings.ToolbarVisible = False
        '
        'ValrefenSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 562)
        Me.Controls.Add(Me.prpSettings)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnResetToDefaults)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.MinimumSize = New System.Drawing.Size(400, 600)
        Me.Name = "ValrefenSettingsForm"
        Me.Text = "ValrefenSettingsForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnHelp As ValrefenHelpButton
    Friend WithEvents btnResetToDefaults As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Public WithEvents prpSettings As System.Windows.Forms.PropertyGrid
End Class
