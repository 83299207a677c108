Imports System.Collections

''' <summary>
''' Shows the rows of a list in a read-only grid, one column per public property.
''' </summary>
Public Class GridForm
    Inherits Form

    Private ReadOnly grdRows As New DataGridView()

    Public Sub New(ByVal title As String, ByVal rows As IList)
        Me.Text = title
        Me.Size = New Size(800, 400)
        Me.StartPosition = FormStartPosition.CenterParent
        With grdRows
            .Dock = DockStyle.Fill
            .ReadOnly = True
            .AllowUserToAddRows = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .DataSource = rows
        End With
        Me.Controls.Add(grdRows)
    End Sub
End Class
