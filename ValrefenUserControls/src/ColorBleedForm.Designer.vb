<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorBleedForm
    Inherits Valrefen.Utilities.ValrefenForm(Of ColorBleedFormSettings)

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
        Me.trkColorBleed = New System.Windows.Forms.TrackBar()
        Me.lblColorBleedForm_Label1 = New System.Windows.Forms.Label()
        Me.picSampleImage = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtColorBleedValue = New System.Windows.Forms.TextBox()
        Me.components = New System.ComponentModel.Container()
        Me.ColorBleedImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ValrefenHelpButton1 = New Valrefen.UserControls.ValrefenHelpButton()
        CType(Me.trkColorBleed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSampleImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'trkColorBleed
        '
        Me.trkColorBleed.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.trkColorBleed.AutoSize = False
        Me.trkColorBleed.Cursor = System.Windows.Forms.Cursors.Hand
        Me.trkColorBleed.LargeChange = 10
        Me.trkColorBleed.Location = New System.Drawing.Point(12, 40)
        Me.trkColorBleed.Margin = New System.Windows.Forms.Padding(0)
        Me.trkColorBleed.Maximum = 100
        Me.trkColorBleed.Name = "trkColorBleed"
        Me.trkColorBleed.Size = New System.Drawing.Size(400, 51)
        Me.trkColorBleed.TabIndex = 0
        Me.trkColorBleed.TickFrequency = 10
        Me.trkColorBleed.Value = 100
        '
        'lblColorBleedForm_Label1
        '
        Me.lblColorBleedForm_Label1.AutoSize = True
        Me.lblColorBleedForm_Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColorBleedForm_Label1.Location = New System.Drawing.Point(9, 17)
        Me.lblColorBleedForm_Label1.Name = "lblColorBleedForm_Label1"
        Me.lblColorBleedForm_Label1.Size = New System.Drawing.Size(67, 13)
        Me.lblColorBleedForm_Label1.TabIndex = 1
        Me.lblColorBleedForm_Label1.Text = "Color Bleed: "
        '
        'picSampleImage
        '
        Me.picSampleImage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picSampleImage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picSampleImage.Location = New System.Drawing.Point(12, 101)
        Me.picSampleImage.Name = "picSampleImage"
        Me.picSampleImage.Size = New System.Drawing.Size(400, 250)
        Me.picSampleImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picSampleImage.TabIndex = 2
        Me.picSampleImage.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(22, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "0.0"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(52, 72)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(22, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "0.1"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(90, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(22, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "0.2"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(127, 72)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(22, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "0.3"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(164, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(22, 13)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "0.4"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(202, 72)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(22, 13)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "0.5"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(239, 72)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(22, 13)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "0.6"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(276, 72)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(22, 13)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "0.7"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(313, 72)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(22, 13)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "0.8"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(351, 72)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(22, 13)
        Me.Label12.TabIndex = 13
        Me.Label12.Text = "0.9"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(388, 72)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(22, 13)
        Me.Label13.TabIndex = 14
        Me.Label13.Text = "1.0"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(227, 357)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 15
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(308, 357)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 16
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtColorBleedValue
        '
        Me.txtColorBleedValue.BackColor = System.Drawing.SystemColors.Control
        Me.txtColorBleedValue.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtColorBleedValue.Location = New System.Drawing.Point(98, 17)
        Me.txtColorBleedValue.Name = "txtColorBleedValue"
        Me.txtColorBleedValue.Size = New System.Drawing.Size(30, 13)
        Me.txtColorBleedValue.TabIndex = 19
        Me.txtColorBleedValue.Text = "1.00"
        '
        'ColorBleedImageList
        '
        Me.ColorBleedImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ColorBleedImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.ColorBleedImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'ValrefenHelpButton1
        '
        Me.ValrefenHelpButton1.AutoSize = True
        Me.ValrefenHelpButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ValrefenHelpButton1.BackColor = System.Drawing.Color.Transparent
        Me.ValrefenHelpButton1.Location = New System.Drawing.Point(389, 357)
        Me.ValrefenHelpButton1.Name = "ValrefenHelpButton1"
        Me.ValrefenHelpButton1.ShowParentFormHelp = True
        Me.ValrefenHelpButton1.Size = New System.Drawing.Size(23, 23)
        Me.ValrefenHelpButton1.TabIndex = 20
        '
        'ColorBleedForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(424, 392)
        Me.Controls.Add(Me.ValrefenHelpButton1)
        Me.Controls.Add(Me.txtColorBleedValue)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.picSampleImage)
        Me.Controls.Add(Me.lblColorBleedForm_Label1)
        Me.Controls.Add(Me.trkColorBleed)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ColorBleedForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Color Bleed Selector"
        CType(Me.trkColorBleed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSampleImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents trkColorBleed As System.Windows.Forms.TrackBar
    Friend WithEvents lblColorBleedForm_Label1 As System.Windows.Forms.Label
    Friend WithEvents picSampleImage As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtColorBleedValue As System.Windows.Forms.TextBox
    Friend WithEvents ColorBleedImageList As System.Windows.Forms.ImageList
    Friend WithEvents ValrefenHelpButton1 As ValrefenHelpButton

End Class
