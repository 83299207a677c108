<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ValrefenLabelComboBox
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.lblLabel = New System.Windows.Forms.Label()
        Me.ComboBox = New Valrefen.UserControls.ValrefenComboBox()
        Me.SuspendLayout()
        '
        'lblLabel
        '
        Me.lblLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblLabel.Location = New System.Drawing.Point(25, 3)
        Me.lblLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.lblLabel.Name = "lblLabel"
        Me.lblLabel.Size = New System.Drawing.Size(100, 17)
        Me.lblLabel.TabIndex = 3
        Me.lblLabel.Text = "Label"
        '
        'ComboBox
        '
        Me.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox.FormattingEnabled = True
        Me.ComboBox.Location = New System.Drawing.Point(125, 0)
        Me.ComboBox.Margin = New System.Windows.Forms.Padding(0)
        Me.ComboBox.Name = "ComboBox"
        Me.ComboBox.Size = New System.Drawing.Size(50, 21)
        Me.ComboBox.TabIndex = 4
        '
        'ValrefenLabelComboBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.ComboBox)
        Me.Controls.Add(Me.lblLabel)
        Me.MinimumSize = New System.Drawing.Size(50, 20)
        Me.Name = "ValrefenLabelComboBox"
        Me.Size = New System.Drawing.Size(204, 60)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblLabel As System.Windows.Forms.Label
    Public WithEvents ComboBox As Valrefen.UserControls.ValrefenComboBox

End Class
