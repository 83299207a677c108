<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PhotometricToolboxInfoMsgForm
    Inherits ValrefenForm(Of PhotometricToolboxInfoMsgFormSettings)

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PhotometricToolboxInfoMsgForm))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.rtbInformation = New System.Windows.Forms.RichTextBox()
        Me.lblMoreInfoLink = New System.Windows.Forms.LinkLabel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.tbxMessage = New System.Windows.Forms.TextBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Image = My.Resources.Resources.PhotometricToolboxBanner
        Me.PictureBox1.Location = New System.Drawing.Point(4, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(545, 110)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'rtbInformation
        '
        Me.rtbInformation.BackColor = System.Drawing.SystemColors.Control
        Me.rtbInformation.Location = New System.Drawing.Point(4, 120)
        Me.rtbInformation.Name = "rtbInformation"
        Me.rtbInformation.ReadOnly = True
        Me.rtbInformation.Size = New System.Drawing.Size(545, 50)
        Me.rtbInformation.TabIndex = 2
        Me.rtbInformation.Text = resources.GetString("rtbInformation.Text")
        '
        'lblMoreInfoLink
        '
        Me.lblMoreInfoLink.AutoSize = True
        Me.lblMoreInfoLink.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMoreInfoLink.Location = New System.Drawing.Point(227, 239)
        Me.lblMoreInfoLink.Name = "lblMoreInfoLink"
        Me.lblMoreInfoLink.Size = New System.Drawing.Size(99, 13)
        Me.lblMoreInfoLink.TabIndex = 3
        Me.lblMoreInfoLink.TabStop = True
        Me.lblMoreInfoLink.Text = "www.toolbox-vendor.example"
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(466, 252)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'tbxMessage
        '
        Me.tbxMessage.BackColor = System.Drawing.SystemColors.Control
        Me.tbxMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxMessage.Location = New System.Drawing.Point(19, 176)
        Me.tbxMessage.Multiline = True
        Me.tbxMessage.Name = "tbxMessage"
        Me.tbxMessage.ReadOnly = True
        Me.tbxMessage.Size = New System.Drawing.Size(514, 50)
        Me.tbxMessage.TabIndex = 6
        Me.tbxMessage.Text = "text box"
        Me.tbxMessage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PhotometricToolboxInfoMsgForm
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(553, 287)
        Me.Controls.Add(Me.tbxMessage)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblMoreInfoLink)
        Me.Controls.Add(Me.rtbInformation)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PhotometricToolboxInfoMsgForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Photometric Toolbox"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents rtbInformation As System.Windows.Forms.RichTextBox
    Friend WithEvents lblMoreInfoLink As System.Windows.Forms.LinkLabel
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents tbxMessage As System.Windows.Forms.TextBox
End Class
