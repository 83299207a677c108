<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BasicSettingsForm
    Inherits System.Windows.Forms.Form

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
        Me.grdProperties = New System.Windows.Forms.PropertyGrid()
        Me.SuspendLayout
        '
        'grdProperties
        '
        Me.grdProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdProperties.Location = New System.Drawing.Point(0, 0)
        Me.grdProperties.Name = "grdProperties"
        Me.grdProperties.PropertySort = System.Windows.Forms.PropertySort.NoSort
        Me.grdProperties.Size = New System.Drawing.Size(371, 580)
        Me.grdProperties.TabIndex = 0
        Me.grdProperties.ToolbarVisible = false
        '
        'BasicSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(371, 580)
        Me.Controls.Add(Me.grdProperties)
        Me.Name = "BasicSettingsForm"
        Me.Text = "SettingsForm"
        Me.ResumeLayout(false)

End Sub
    Public WithEvents grdProperties As System.Windows.Forms.PropertyGrid
End Class
