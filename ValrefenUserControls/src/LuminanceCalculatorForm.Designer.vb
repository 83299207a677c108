<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LuminanceCalculatorForm
    Inherits Utilities.ValrefenForm(Of LuminanceCalculatorFormSettings)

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
        Me.lblLuminanceCalculatorForm_Label3 = New System.Windows.Forms.Label
        Me.lblLuminanceCalculatorForm_Label4 = New System.Windows.Forms.Label
        Me.lblLuminanceCalculatorForm_Label5 = New System.Windows.Forms.Label
        Me.lblLuminanceCalculatorForm_Label6 = New System.Windows.Forms.Label
        Me.lblLuminanceCalculatorForm_Label7 = New System.Windows.Forms.Label
        Me.lblLuminanceCalculatorForm_Label8 = New System.Windows.Forms.Label
        Me.lblLuminanceCalculatorForm_Label11 = New System.Windows.Forms.Label
        Me.lblLuminanceCalculatorForm_Label12 = New System.Windows.Forms.Label
        Me.txtLumensPerSqFt = New System.Windows.Forms.TextBox
        Me.txtLumensPerSqM = New System.Windows.Forms.TextBox
        Me.txtLumensPerLinearFt = New System.Windows.Forms.TextBox
        Me.txtLumensPerLinearM = New System.Windows.Forms.TextBox
        Me.txtLinearWidthFt = New System.Windows.Forms.TextBox
        Me.txtLinearWidthM = New System.Windows.Forms.TextBox
        Me.txtLuminanceCdPerSqM = New System.Windows.Forms.TextBox
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblLuminanceCalculatorForm_Label9 = New System.Windows.Forms.Label
        Me.lblLuminanceCalculatorForm_Label10 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.ValrefenHelpButton1 = New ValrefenHelpButton
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLuminanceCalculatorForm_Label3
        '
        Me.lblLuminanceCalculatorForm_Label3.AutoSize = True
        Me.lblLuminanceCalculatorForm_Label3.Location = New System.Drawing.Point(11, 27)
        Me.lblLuminanceCalculatorForm_Label3.Name = "lblLuminanceCalculatorForm_Label3"
        Me.lblLuminanceCalculatorForm_Label3.Size = New System.Drawing.Size(58, 13)
        Me.lblLuminanceCalculatorForm_Label3.TabIndex = 2
        Me.lblLuminanceCalculatorForm_Label3.Text = "Lumens/ft²"
        '
        'lblLuminanceCalculatorForm_Label4
        '
        Me.lblLuminanceCalculatorForm_Label4.AutoSize = True
        Me.lblLuminanceCalculatorForm_Label4.Location = New System.Drawing.Point(11, 51)
        Me.lblLuminanceCalculatorForm_Label4.Name = "lblLuminanceCalculatorForm_Label4"
        Me.lblLuminanceCalculatorForm_Label4.Size = New System.Drawing.Size(60, 13)
        Me.lblLuminanceCalculatorForm_Label4.TabIndex = 3
        Me.lblLuminanceCalculatorForm_Label4.Text = "Lumens/m²"
        '
        'lblLuminanceCalculatorForm_Label5
        '
        Me.lblLuminanceCalculatorForm_Label5.AutoSize = True
        Me.lblLuminanceCalculatorForm_Label5.Location = New System.Drawing.Point(11, 75)
        Me.lblLuminanceCalculatorForm_Label5.Name = "lblLuminanceCalculatorForm_Label5"
        Me.lblLuminanceCalculatorForm_Label5.Size = New System.Drawing.Size(55, 13)
        Me.lblLuminanceCalculatorForm_Label5.TabIndex = 4
        Me.lblLuminanceCalculatorForm_Label5.Text = "Lumens/ft"
        '
        'lblLuminanceCalculatorForm_Label6
        '
        Me.lblLuminanceCalculatorForm_Label6.AutoSize = True
        Me.lblLuminanceCalculatorForm_Label6.Location = New System.Drawing.Point(11, 99)
        Me.lblLuminanceCalculatorForm_Label6.Name = "lblLuminanceCalculatorForm_Label6"
        Me.lblLuminanceCalculatorForm_Label6.Size = New System.Drawing.Size(57, 13)
        Me.lblLuminanceCalculatorForm_Label6.TabIndex = 5
        Me.lblLuminanceCalculatorForm_Label6.Text = "Lumens/m"
        '
        'lblLuminanceCalculatorForm_Label7
        '
        Me.lblLuminanceCalculatorForm_Label7.AutoSize = True
        Me.lblLuminanceCalculatorForm_Label7.Location = New System.Drawing.Point(193, 75)
        Me.lblLuminanceCalculatorForm_Label7.Name = "lblLuminanceCalculatorForm_Label7"
        Me.lblLuminanceCalculatorForm_Label7.Size = New System.Drawing.Size(35, 13)
        Me.lblLuminanceCalculatorForm_Label7.TabIndex = 6
        Me.lblLuminanceCalculatorForm_Label7.Text = "Width"
        '
        'lblLuminanceCalculatorForm_Label8
        '
        Me.lblLuminanceCalculatorForm_Label8.AutoSize = True
        Me.lblLuminanceCalculatorForm_Label8.Location = New System.Drawing.Point(193, 99)
        Me.lblLuminanceCalculatorForm_Label8.Name = "lblLuminanceCalculatorForm_Label8"
        Me.lblLuminanceCalculatorForm_Label8.Size = New System.Drawing.Size(35, 13)
        Me.lblLuminanceCalculatorForm_Label8.TabIndex = 7
        Me.lblLuminanceCalculatorForm_Label8.Text = "Width"
        '
        'lblLuminanceCalculatorForm_Label11
        '
        Me.lblLuminanceCalculatorForm_Label11.AutoSize = True
        Me.lblLuminanceCalculatorForm_Label11.Location = New System.Drawing.Point(11, 25)
        Me.lblLuminanceCalculatorForm_Label11.Name = "lblLuminanceCalculatorForm_Label11"
        Me.lblLuminanceCalculatorForm_Label11.Size = New System.Drawing.Size(59, 13)
        Me.lblLuminanceCalculatorForm_Label11.TabIndex = 8
        Me.lblLuminanceCalculatorForm_Label11.Text = "Luminance"
        '
        'lblLuminanceCalculatorForm_Label12
        '
        Me.lblLuminanceCalculatorForm_Label12.AutoSize = True
        Me.lblLuminanceCalculatorForm_Label12.Location = New System.Drawing.Point(175, 25)
        Me.lblLuminanceCalculatorForm_Label12.Name = "lblLuminanceCalculatorForm_Label12"
        Me.lblLuminanceCalculatorForm_Label12.Size = New System.Drawing.Size(35, 13)
        Me.lblLuminanceCalculatorForm_Label12.TabIndex = 9
        Me.lblLuminanceCalculatorForm_Label12.Text = "cd/m²"
        '
        'txtLumensPerSqFt
        '
        Me.txtLumensPerSqFt.Location = New System.Drawing.Point(113, 24)
        Me.txtLumensPerSqFt.Name = "txtLumensPerSqFt"
        Me.txtLumensPerSqFt.Size = New System.Drawing.Size(60, 20)
        Me.txtLumensPerSqFt.TabIndex = 10
        Me.txtLumensPerSqFt.Text = "0"
        '
        'txtLumensPerSqM
        '
        Me.txtLumensPerSqM.Location = New System.Drawing.Point(113, 48)
        Me.txtLumensPerSqM.Name = "txtLumensPerSqM"
        Me.txtLumensPerSqM.Size = New System.Drawing.Size(60, 20)
        Me.txtLumensPerSqM.TabIndex = 11
        Me.txtLumensPerSqM.Text = "0"
        '
        'txtLumensPerLinearFt
        '
        Me.txtLumensPerLinearFt.Location = New System.Drawing.Point(113, 72)
        Me.txtLumensPerLinearFt.Name = "txtLumensPerLinearFt"
        Me.txtLumensPerLinearFt.Size = New System.Drawing.Size(60, 20)
        Me.txtLumensPerLinearFt.TabIndex = 12
        Me.txtLumensPerLinearFt.Text = "0"
        '
        'txtLumensPerLinearM
        '
        Me.txtLumensPerLinearM.Location = New System.Drawing.Point(113, 96)
        Me.txtLumensPerLinearM.Name = "txtLumensPerLinearM"
        Me.txtLumensPerLinearM.Size = New System.Drawing.Size(60, 20)
        Me.txtLumensPerLinearM.TabIndex = 13
        Me.txtLumensPerLinearM.Text = "0"
        '
        'txtLinearWidthFt
        '
        Me.txtLinearWidthFt.Location = New System.Drawing.Point(242, 72)
        Me.txtLinearWidthFt.Name = "txtLinearWidthFt"
        Me.txtLinearWidthFt.Size = New System.Drawing.Size(60, 20)
        Me.txtLinearWidthFt.TabIndex = 14
        '
        'txtLinearWidthM
        '
        Me.txtLinearWidthM.Location = New System.Drawing.Point(242, 96)
        Me.txtLinearWidthM.Name = "txtLinearWidthM"
        Me.txtLinearWidthM.Size = New System.Drawing.Size(60, 20)
        Me.txtLinearWidthM.TabIndex = 15
        '
        'txtLuminanceCdPerSqM
        '
        Me.txtLuminanceCdPerSqM.Location = New System.Drawing.Point(113, 23)
        Me.txtLuminanceCdPerSqM.Name = "txtLuminanceCdPerSqM"
        Me.txtLuminanceCdPerSqM.Size = New System.Drawing.Size(60, 20)
        Me.txtLuminanceCdPerSqM.TabIndex = 16
        Me.txtLuminanceCdPerSqM.Text = "0"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.AutoSize = True
        Me.btnOk.Location = New System.Drawing.Point(160, 222)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 18
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(241, 222)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 19
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblLuminanceCalculatorForm_Label9
        '
        Me.lblLuminanceCalculatorForm_Label9.AutoSize = True
        Me.lblLuminanceCalculatorForm_Label9.Location = New System.Drawing.Point(304, 75)
        Me.lblLuminanceCalculatorForm_Label9.Name = "lblLuminanceCalculatorForm_Label9"
        Me.lblLuminanceCalculatorForm_Label9.Size = New System.Drawing.Size(13, 13)
        Me.lblLuminanceCalculatorForm_Label9.TabIndex = 20
        Me.lblLuminanceCalculatorForm_Label9.Text = "ft"
        '
        'lblLuminanceCalculatorForm_Label10
        '
        Me.lblLuminanceCalculatorForm_Label10.AutoSize = True
        Me.lblLuminanceCalculatorForm_Label10.Location = New System.Drawing.Point(304, 99)
        Me.lblLuminanceCalculatorForm_Label10.Name = "lblLuminanceCalculatorForm_Label10"
        Me.lblLuminanceCalculatorForm_Label10.Size = New System.Drawing.Size(15, 13)
        Me.lblLuminanceCalculatorForm_Label10.TabIndex = 21
        Me.lblLuminanceCalculatorForm_Label10.Text = "m"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtLuminanceCdPerSqM)
        Me.GroupBox1.Controls.Add(Me.lblLuminanceCalculatorForm_Label11)
        Me.GroupBox1.Controls.Add(Me.lblLuminanceCalculatorForm_Label12)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(333, 56)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Desired Units"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtLumensPerLinearFt)
        Me.GroupBox2.Controls.Add(Me.lblLuminanceCalculatorForm_Label3)
        Me.GroupBox2.Controls.Add(Me.lblLuminanceCalculatorForm_Label10)
        Me.GroupBox2.Controls.Add(Me.lblLuminanceCalculatorForm_Label4)
        Me.GroupBox2.Controls.Add(Me.lblLuminanceCalculatorForm_Label9)
        Me.GroupBox2.Controls.Add(Me.lblLuminanceCalculatorForm_Label5)
        Me.GroupBox2.Controls.Add(Me.lblLuminanceCalculatorForm_Label6)
        Me.GroupBox2.Controls.Add(Me.lblLuminanceCalculatorForm_Label7)
        Me.GroupBox2.Controls.Add(Me.txtLinearWidthM)
        Me.GroupBox2.Controls.Add(Me.lblLuminanceCalculatorForm_Label8)
        Me.GroupBox2.Controls.Add(Me.txtLinearWidthFt)
        Me.GroupBox2.Controls.Add(Me.txtLumensPerSqFt)
        Me.GroupBox2.Controls.Add(Me.txtLumensPerLinearM)
        Me.GroupBox2.Controls.Add(Me.txtLumensPerSqM)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 80)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(333, 129)
        Me.GroupBox2.TabIndex = 23
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Input Units"
        '
        'ValrefenHelpButton1
        '
        Me.ValrefenHelpButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValrefenHelpButton1.AutoSize = True
        Me.ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent
        Me.ValrefenHelpButton1.Location = New System.Drawing.Point(322, 222)
        Me.ValrefenHelpButton1.Name = "ValrefenHelpButton1"
        Me.ValrefenHelpButton1.ShowParentFormHelp = True
        Me.ValrefenHelpButton1.Size = New System.Drawing.Size(23, 23)
        Me.ValrefenHelpButton1.TabIndex = 24
        '
        'LuminanceCalculatorForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(357, 253)
        Me.Controls.Add(Me.ValrefenHelpButton1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LuminanceCalculatorForm"
        Me.Text = "Luminance Calculator - Units Converter"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLuminanceCalculatorForm_Label3 As System.Windows.Forms.Label
    Friend WithEvents lblLuminanceCalculatorForm_Label4 As System.Windows.Forms.Label
    Friend WithEvents lblLuminanceCalculatorForm_Label5 As System.Windows.Forms.Label
    Friend WithEvents lblLuminanceCalculatorForm_Label6 As System.Windows.Forms.Label
    Friend WithEvents lblLuminanceCalculatorForm_Label7 As System.Windows.Forms.Label
    Friend WithEvents lblLuminanceCalculatorForm_Label8 As System.Windows.Forms.Label
    Friend WithEvents lblLuminanceCalculatorForm_Label11 As System.Windows.Forms.Label
    Friend WithEvents lblLuminanceCalculatorForm_Label12 As System.Windows.Forms.Label
    Friend WithEvents txtLumensPerSqFt As System.Windows.Forms.TextBox
    Friend WithEvents txtLumensPerSqM As System.Windows.Forms.TextBox
    Friend WithEvents txtLumensPerLinearFt As System.Windows.Forms.TextBox
    Friend WithEvents txtLumensPerLinearM As System.Windows.Forms.TextBox
    Friend WithEvents txtLinearWidthFt As System.Windows.Forms.TextBox
    Friend WithEvents txtLinearWidthM As System.Windows.Forms.TextBox
    Friend WithEvents txtLuminanceCdPerSqM As System.Windows.Forms.TextBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblLuminanceCalculatorForm_Label9 As System.Windows.Forms.Label
    Friend WithEvents lblLuminanceCalculatorForm_Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ValrefenHelpButton1 As ValrefenHelpButton
End Class
