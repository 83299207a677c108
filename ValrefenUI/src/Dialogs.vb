Imports System.Collections.Immutable
Imports System.Runtime.Serialization
Imports Valrefen.Core
Imports Valrefen.Core.CalcPoints

''' <summary>
''' Converts Color4 channels, which are held as fractions, to System.Drawing colours for cell back
''' colours, swatches and the preview.
''' </summary>
Friend Module Color4Extensions
    <Runtime.CompilerServices.Extension>
    Friend Function ToDrawingColor(value As Color4) As Color
        ' FromArgb takes alpha first, so the channels go in as A, R, G, B, each clamped and scaled
        ' by ToByte.
        Return Drawing.Color.FromArgb(ToByte(value.A), ToByte(value.R), ToByte(value.G), ToByte(value.B))
    End Function

    Private Function ToByte(value As Double) As Integer
        ' Clamps to 0..1, scales to 0..255 and rounds. 0.5 gives 127.5, which Math.Round takes to
        ' the even 128. 1.2 gives 255 and -0.1 gives 0, so FromArgb never gets an out-of-range
        ' byte.
        Return CInt(Math.Round(255 * Math.Max(0, Math.Min(1, value))))
    End Function
End Module

''' <summary>
''' A dialog with OK and Cancel buttons at the bottom of a ValrefenForm.
''' </summary>
Public MustInherit Class ValrefenDialogForm
    Inherits ValrefenForm

    ''' <summary>
    ''' Protected so subclasses can add buttons. With right-to-left flow the first control added
    ''' sits rightmost, so Cancel ends rightmost with OK and any extra buttons to its left.
    ''' </summary>
    Protected ReadOnly pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}

    Protected Sub New(title As String, info As ValrefenSettingsProviderInfo, help As ValrefenHelpTopicProvider)
        MyBase.New(info, help)
        Text = title
        Size = New Size(480, 480)
        Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Dim btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        pnlButtons.Controls.AddRange(New Control() {btnCancel, btnOk})
        Controls.Add(pnlButtons)
        ' Enter clicks OK and Escape clicks Cancel, and each button's DialogResult closes a
        ' modally shown form with that result. NameOrRenameForm casts AcceptButton to Button.
        AcceptButton = btnOk
        CancelButton = btnCancel
    End Sub
End Class

''' <summary>
''' Edits a copy of a settings object in a property grid; Settings is the copy, to be taken on OK.
''' Reset to Defaults replaces it by a new T and raises SettingsResetToDefaults.
''' </summary>
Public Class SettingsForm(Of T As New)
    Inherits ValrefenDialogForm

    ''' <summary>
    ''' Each form brings its fill control to the front: docking is laid out from the back of the
    ''' z-order, so the front control takes the space the docked panels leave.
    ''' </summary>
    Private ReadOnly grdSettings As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False}

    Public Event SettingsResetToDefaults As EventHandler

    ''' <param name="calculatedOnly">The settings feed a calculation, so they may be reset to defaults.</param>
    ''' <param name="automap">The rows are sorted by name rather than grouped by category.</param>
    Public Sub New(title As String, settings As T, calculatedOnly As Boolean, automap As Boolean, info As ValrefenSettingsProviderInfo, help As ValrefenHelpTopicProvider)
        MyBase.New(title, info, help)
        ' For a data contract type the grid edits a copy, and the caller's object stays untouched
        ' until it reads Settings after OK. For any other type the grid edits the caller's own
        ' object.
        Me.Settings = Copy(settings)
        grdSettings.PropertySort = If(automap, PropertySort.Alphabetical, PropertySort.CategorizedAlphabetical)
        grdSettings.SelectedObject = Me.Settings
        Controls.Add(grdSettings)
        grdSettings.BringToFront()
        If calculatedOnly Then
            Dim btnReset As New Button With {.Text = "Reset to Defaults".LocalizeOrDefault(), .AutoSize = True}
            ' Builds a fresh T from its parameterless constructor, points the grid at it and
            ' raises the event. The caller's object is not touched by the reset.
            AddHandler btnReset.Click, Sub()
                                           Me.Settings = New T()
                                           grdSettings.SelectedObject = Me.Settings
                                           RaiseEvent SettingsResetToDefaults(Me, EventArgs.Empty)
                                       End Sub
            pnlButtons.Controls.Add(btnReset)
        End If
    End Sub

    Public Property Settings As T

    Public Sub ExpandAllRows()
        grdSettings.ExpandAllGridItems()
    End Sub

    ''' <summary>
    ''' A deep copy through the data contract serializer; a type that is no data contract (a summary,
    ''' only shown) is shown itself.
    ''' </summary>
    Private Shared Function Copy(settings As T) As T
        ' Nothing, and types without DataContractAttribute, are returned as they are.
        If settings Is Nothing OrElse Not GetType(T).IsDefined(GetType(DataContractAttribute), True) Then Return settings
        Dim serializer As New DataContractSerializer(GetType(T))
        Using stream As New IO.MemoryStream()
            serializer.WriteObject(stream, settings)
            ' Rewinds after writing so ReadObject reads from the start of the stream, not its end.
            stream.Position = 0
            Return DirectCast(serializer.ReadObject(stream), T)
        End Using
    End Function
End Class

''' <summary>
''' Shows statistics, one row each, with the columns the statistics settings choose.
''' </summary>
Public Class StatisticsForm(Of T)
    Inherits ValrefenDialogForm

    Private ReadOnly grdStatistics As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}

    ''' <param name="showNames">Shows the column of each row's name.</param>
    Public Sub New(title As String, statistics As List(Of T), settings As CalcPointsStatisticsSettings, showNames As Boolean, info As ValrefenSettingsProviderInfo, help As ValrefenHelpTopicProvider)
        MyBase.New(title, info, help)
        grdStatistics.DataSource = If(statistics, New List(Of T))
        ' Runs after columns are generated from T's public properties, and on any later binding,
        ' so visibility is reapplied each time.
        AddHandler grdStatistics.DataBindingComplete,
            Sub()
                For Each column As DataGridViewColumn In grdStatistics.Columns
                    Dim shown = settings.GetType().GetProperty(column.DataPropertyName)
                    ' A column bound to property X is shown or hidden by a Boolean property X of
                    ' the settings, if one exists; with X False, column X is hidden. Other columns
                    ' keep their default visibility.
                    If shown IsNot Nothing AndAlso shown.PropertyType Is GetType(Boolean) Then column.Visible = CBool(shown.GetValue(settings))
                    ' Checked after the settings, so showNames decides the Name column even if the
                    ' settings hold a Boolean Name.
                    If column.DataPropertyName = "Name" Then column.Visible = showNames
                Next
            End Sub
        Controls.Add(grdStatistics)
        grdStatistics.BringToFront()
    End Sub

    Public Sub ExpandAllRows()
        grdStatistics.AutoResizeRows()
    End Sub
End Class

''' <summary>
''' Edits the contour levels of each metric: which are on, their values and colours, and whether
''' isolines, spatial maps and labels show. Each edit is passed on at once (ContourStylesChanged),
''' and so is the choice of metric (MetricChanged).
''' </summary>
Public Class ContourStylesForm
    Inherits ValrefenDialogForm

    ''' <summary>
    ''' Raised with the whole new style set after each user edit of the selected metric's levels or
    ''' options.
    ''' </summary>
    Public Event ContourStylesChanged(styles As ContourStyles)
    Public Event MetricChanged(metric As Metric)

    Private Styles As ContourStyles
    Private ReadOnly IlluminanceUnits As Units
    Private ReadOnly cbxMetric As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top}
    Private ReadOnly grdLevels As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False}
    Private ReadOnly chkIsolines As New CheckBox With {.Text = "Isolines".LocalizeOrDefault(), .AutoSize = True}
    Private ReadOnly chkSpatialMap As New CheckBox With {.Text = "Spatial Map".LocalizeOrDefault(), .AutoSize = True}
    Private ReadOnly chkLabels As New CheckBox With {.Text = "Labels".LocalizeOrDefault(), .AutoSize = True}
    ''' <summary>
    ''' True while the form fills the grid and check boxes itself, so the handlers don't take those
    ''' fills for user edits or raise events.
    ''' </summary>
    Private Updating As Boolean

    ''' <param name="isolinesEditable">Shows the isolines option; the next two likewise the spatial map and labels options.</param>
    Public Sub New(styles As ContourStyles, metric As Metric, illuminanceUnits As Units, isolinesEditable As Boolean, spatialMapEditable As Boolean,
                   labelsEditable As Boolean, info As ValrefenSettingsProviderInfo, help As ValrefenHelpTopicProvider)
        MyBase.New("Contours".LocalizeOrDefault(), info, help)
        Me.Styles = styles
        Me.IlluminanceUnits = illuminanceUnits
        ' The handlers address columns by index: 0 is the on flag, 1 the value and 2 the colour,
        ' which shows only as the back colour and is edited by double-click.
        grdLevels.Columns.Add(New DataGridViewCheckBoxColumn With {.HeaderText = "On"})
        grdLevels.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Value"})
        grdLevels.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Color", .ReadOnly = True})
        chkIsolines.Visible = isolinesEditable
        chkSpatialMap.Visible = spatialMapEditable
        chkLabels.Visible = labelsEditable
        Dim pnlOptions As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        pnlOptions.Controls.AddRange(New Control() {chkIsolines, chkSpatialMap, chkLabels})
        ' Brought to the front so the grid is docked last and fills the space between the metric
        ' list and the bottom panels.
        Controls.AddRange(New Control() {grdLevels, pnlOptions, cbxMetric})
        grdLevels.BringToFront()
        cbxMetric.Items.AddRange(styles.Styles.Keys.Cast(Of Object)().ToArray())
        ' The grid always follows the selection, but MetricChanged fires only for user changes,
        ' not for the constructor's initial choice.
        AddHandler cbxMetric.SelectedIndexChanged, Sub()
                                                       ShowStyle()
                                                       If Not Updating Then RaiseEvent MetricChanged(SelectedMetric)
                                                   End Sub
        AddHandler grdLevels.CellValueChanged, AddressOf Levels_CellValueChanged
        ' Commits as soon as a cell turns dirty, so a check box click raises CellValueChanged at
        ' once rather than when the cell is left.
        AddHandler grdLevels.CurrentCellDirtyStateChanged, Sub() grdLevels.CommitEdit(DataGridViewDataErrorContexts.Commit)
        AddHandler grdLevels.CellDoubleClick, AddressOf Levels_CellDoubleClick
        ' Each option box sets one flag of the selected style through Change, which ignores the
        ' box changes ShowStyle makes.
        AddHandler chkIsolines.CheckedChanged, Sub() Change(Function(s) s.WithIsolineVisible(chkIsolines.Checked))
        AddHandler chkSpatialMap.CheckedChanged, Sub() Change(Function(s) s.WithSpatialMapVisible(chkSpatialMap.Checked))
        AddHandler chkLabels.CheckedChanged, Sub() Change(Function(s) s.WithLabelVisible(chkLabels.Checked))
        ' Selects the given metric if it has a style, else the first key. With no keys nothing is
        ' selected and the grid stays empty.
        Updating = True
        cbxMetric.SelectedItem = If(styles.Styles.ContainsKey(metric), CObj(metric), styles.Styles.Keys.FirstOrDefault())
        Updating = False
    End Sub

    Private ReadOnly Property SelectedMetric As Metric
        Get
            Return If(cbxMetric.SelectedItem Is Nothing, Metric.None, DirectCast(cbxMetric.SelectedItem, Metric))
        End Get
    End Property

    Private Sub ShowStyle()
        Dim style As ContourStyle = Nothing
        If Not Styles.Styles.TryGetValue(SelectedMetric, style) Then Return
        ' Saved and restored, not reset to False. The constructor calls this with Updating already
        ' True, and clearing it would let the selection handler raise MetricChanged during
        ' construction.
        Dim wasUpdating = Updating
        Updating = True
        ' The header carries the unit abbreviation the selected metric has in the given
        ' illuminance units.
        grdLevels.Columns(1).HeaderText = "Value".LocalizeOrDefault() & " (" & SelectedMetric.DisplayUnits(IlluminanceUnits).Abbreviation() & ")"
        grdLevels.Rows.Clear()
        For Each level In style.ContourSettings
            ' Rows are rebuilt in level order, so a row index equals the level's index in
            ' ContourSettings, which ChangeLevel relies on.
            Dim row = grdLevels.Rows(grdLevels.Rows.Add(level.Enabled, level.Value, ""))
            row.Cells(2).Style.BackColor = level.Color.ToDrawingColor()
        Next
        chkIsolines.Checked = style.IsolineVisible
        chkSpatialMap.Checked = style.SpatialMapVisible
        chkLabels.Checked = style.LabelVisible
        Updating = wasUpdating
    End Sub

    Private Sub Change(changeStyle As Func(Of ContourStyle, ContourStyle))
        If Updating Then Return
        Dim metric = SelectedMetric
        Dim style As ContourStyle = Nothing
        If Not Styles.Styles.TryGetValue(metric, style) Then Return
        ' The dictionary is copied and only the selected metric's entry is replaced, so the old
        ' Styles object is left as it was. A metric without a style changes nothing.
        Dim dictionary = New Dictionary(Of Metric, ContourStyle)(Styles.Styles)
        dictionary(metric) = changeStyle(style)
        Styles = Styles.WithStyles(dictionary)
        RaiseEvent ContourStylesChanged(Styles)
    End Sub

    Private Sub ChangeLevel(index As Integer, levelChange As Func(Of ContourSettings, ContourSettings))
        ' Applies the change to the level at the row's index and puts the result back at that
        ' index with SetItem, before Change swaps in the new style.
        Change(Function(s) s.WithContourSettings(s.ContourSettings.SetItem(index, levelChange(s.ContourSettings(index)))))
    End Sub

    Private Sub Levels_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        ' Header cells (row -1) and the form's own fills are ignored.
        If Updating OrElse e.RowIndex < 0 Then Return
        Dim cell = grdLevels.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Select Case e.ColumnIndex
            Case 0
                ChangeLevel(e.RowIndex, Function(l) l.WithEnabled(CBool(cell.Value)))
            Case 1
                Dim value As Double
                ' Parsed in the current culture. Typing 12.5 sets the level to 12.5, while text
                ' that doesn't parse leaves the level unchanged though the cell keeps showing it.
                If Double.TryParse(Convert.ToString(cell.Value), value) Then ChangeLevel(e.RowIndex, Function(l) l.WithValue(value))
        End Select
    End Sub

    Private Sub Levels_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 OrElse e.ColumnIndex <> 2 Then Return
        Dim cell = grdLevels.Rows(e.RowIndex).Cells(2)
        Using dialog As New ColorDialog With {.Color = cell.Style.BackColor, .FullOpen = True}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            ' The cell is recoloured here because ShowStyle is not rerun after an edit.
            cell.Style.BackColor = dialog.Color
            ' The dialog's bytes are scaled back to fractions, so R 128 becomes about 0.502. The
            ' level's own alpha is kept, as the dialog has none.
            ChangeLevel(e.RowIndex, Function(l) l.WithColor(New Color4(dialog.Color.R / 255, dialog.Color.G / 255, dialog.Color.B / 255, l.Color.A)))
        End Using
    End Sub
End Class

''' <summary>
''' Within ColorSelectorForm only Transmittance is tested: it shows the fourth box and lets that box
''' set the alpha.
''' </summary>
Public Enum ColorSelectorMode
    FullRGBColors
    Reflectance
    Transmittance
    Luminance
    RGBLuminousm2
End Enum

''' <summary>
''' Chooses a colour: its red, green and blue from 0 to 1, and in Transmittance mode also how much
''' light passes (one less alpha). Recent colours are kept in a file and offered again.
''' </summary>
Public Class ColorSelectorForm
    Inherits ValrefenDialogForm

    Private ReadOnly Mode As ColorSelectorMode
    Private ReadOnly RecentColorsPath As String
    ''' <summary>
    ''' Red, green, blue and transmittance boxes in that order; ShowColor and Channel_ValueChanged
    ''' address them by index 0 to 3.
    ''' </summary>
    Private ReadOnly Channels As New List(Of ValrefenNumericTextbox)
    Private ReadOnly pnlPreview As New Panel With {.Size = New Size(64, 64), .BorderStyle = BorderStyle.FixedSingle}

    Public Sub New(mode As ColorSelectorMode, color As Color4, title As String)
        Me.New(mode, color, title, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Sub New(mode As ColorSelectorMode, color As Color4, title As String, recentColorsPath As String, favoriteColorsPath As String,
                   info As ValrefenSettingsProviderInfo, help As ValrefenHelpTopicProvider)
        MyBase.New(title, info, help)
        Me.Mode = mode
        Me.RecentColorsPath = recentColorsPath
        Me.Color = If(color, New Color4(0.5, 0.5, 0.5, 1))
        Size = New Size(320, 300)
        Dim pnlFields As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
        For Each channel In {"Red", "Green", "Blue", "Transmittance"}
            Dim box As New ValrefenNumericTextbox With {.Label = channel.LocalizeOrDefault(), .LabelWidth = 100, .ValueWidth = 60, .Width = 170,
                .MinimumValue = 0, .MaximumValue = 1, .BoundingMode = ValueBoundingMode.MinAndMaxInclusive, .Format = "0.000",
                .DisplayValueIncrement = 0.01, .ValueUpdateMode = ValueUpdateMode.OnChange}
            AddHandler box.ValueChanged, AddressOf Channel_ValueChanged
            Channels.Add(box)
            pnlFields.Controls.Add(box)
        Next
        ' The transmittance box shows only in Transmittance mode; in the other modes alpha stays
        ' as passed in.
        Channels(3).Visible = mode = ColorSelectorMode.Transmittance
        Dim btnPick As New Button With {.Text = "More Colors...".LocalizeOrDefault(), .AutoSize = True}
        AddHandler btnPick.Click, AddressOf Pick_Click
        pnlFields.Controls.Add(btnPick)
        pnlFields.Controls.Add(pnlPreview)
        Dim recent = ReadRecentColors()
        If recent.Count > 0 Then
            Dim pnlRecent As New FlowLayoutPanel With {.AutoSize = True}
            For Each recentColor In recent
                Dim swatch As New Panel With {.Size = New Size(16, 16), .BackColor = recentColor.ToDrawingColor(), .BorderStyle = BorderStyle.FixedSingle}
                ' Each swatch keeps its own colour. The file holds no alpha, so a swatch sets only
                ' RGB and keeps the alpha current at the click.
                AddHandler swatch.Click, Sub() ShowColor(New Color4(recentColor.R, recentColor.G, recentColor.B, Me.Color.A))
                pnlRecent.Controls.Add(swatch)
            Next
            pnlFields.Controls.Add(pnlRecent)
        End If
        Controls.Add(pnlFields)
        pnlFields.BringToFront()
        ShowColor(Me.Color)
    End Sub

    Public Property Color As Color4

    Private Sub ShowColor(value As Color4)
        ' Color is set before the boxes. If their ValueChanged runs while they are filled, the
        ' alpha it keeps outside Transmittance mode is then already the new colour's.
        Color = value
        Dim values = {value.R, value.G, value.B, value.Transmittance}
        For i = 0 To 3
            Channels(i).Value = values(i)
        Next
        ' Alpha is forced to 255 so the preview shows the RGB alone, whatever the transmittance.
        pnlPreview.BackColor = Drawing.Color.FromArgb(255, value.ToDrawingColor())
    End Sub

    Private Sub Channel_ValueChanged(sender As Object, e As EventArgs)
        If Channels.Count < 4 Then Return
        ' In Transmittance mode alpha is one minus the fourth box, so 0.25 gives 0.75; otherwise
        ' the current alpha stays.
        Color = New Color4(Channels(0).Value, Channels(1).Value, Channels(2).Value, If(Mode = ColorSelectorMode.Transmittance, 1 - Channels(3).Value, Color.A))
        pnlPreview.BackColor = Drawing.Color.FromArgb(255, Color.ToDrawingColor())
    End Sub

    Private Sub Pick_Click(sender As Object, e As EventArgs)
        Using dialog As New ColorDialog With {.Color = pnlPreview.BackColor, .FullOpen = True}
            If dialog.ShowDialog(Me) = DialogResult.OK Then ShowColor(New Color4(dialog.Color.R / 255, dialog.Color.G / 255, dialog.Color.B / 255, Color.A))
        End Using
    End Sub

    Private Function ReadRecentColors() As List(Of Color4)
        Dim colors As New List(Of Color4)
        If String.IsNullOrEmpty(RecentColorsPath) OrElse Not IO.File.Exists(RecentColorsPath) Then Return colors
        For Each line In IO.File.ReadAllLines(RecentColorsPath)
            Dim parts = line.Split(" "c)
            Dim r, g, b As Double
            ' Each line is three numbers in invariant format, split on single spaces, so 0.5 0.25
            ' 1 becomes that colour. A line without exactly three parsing numbers is skipped.
            If parts.Length = 3 AndAlso Double.TryParse(parts(0), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, r) AndAlso
                Double.TryParse(parts(1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, g) AndAlso
                Double.TryParse(parts(2), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, b) Then colors.Add(New Color4(r, g, b))
        Next
        Return colors
    End Function

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Only an OK close records the colour, and only where a path was given.
        If DialogResult = DialogResult.OK AndAlso Not String.IsNullOrEmpty(RecentColorsPath) Then
            Dim line = String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1} {2}", Color.R, Color.G, Color.B)
            ' The new line goes first and the old lines follow. Distinct drops an older identical
            ' line, so reusing a colour moves it to the top, and only the 20 newest lines are
            ' kept.
            Dim lines = {line}.Concat(If(IO.File.Exists(RecentColorsPath), IO.File.ReadAllLines(RecentColorsPath), {})).Distinct().Take(20).ToArray()
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(RecentColorsPath)))
            IO.File.WriteAllLines(RecentColorsPath, lines)
        End If
        MyBase.OnFormClosing(e)
    End Sub
End Class

''' <summary>
''' Edits a text (FormText).
''' </summary>
Public Class TextForm
    Inherits ValrefenDialogForm

    ''' <summary>
    ''' AcceptsReturn lets Enter start a new line instead of clicking OK.
    ''' </summary>
    Private ReadOnly txtText As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical, .AcceptsReturn = True}

    Public Sub New()
        MyBase.New("Notes".LocalizeOrDefault(), Nothing, Nothing)
        Controls.Add(txtText)
        txtText.BringToFront()
    End Sub

    Public Property FormText As String
        Get
            Return txtText.Text
        End Get
        Set(value As String)
            txtText.Text = value
        End Set
    End Property
End Class

''' <summary>
''' Asks for a new name, refusing one already taken (other than the current name).
''' </summary>
Public Class NameOrRenameForm
    Inherits ValrefenDialogForm

    Private ReadOnly txtName As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly lblTaken As New Label With {.Dock = DockStyle.Top, .ForeColor = Drawing.Color.Red, .Text = "The name is already used.".LocalizeOrDefault(), .Visible = False}
    Private ReadOnly CurrentName As String
    Private ReadOnly TakenNames As HashSet(Of String)

    Public Sub New(proposedName As String, names As IEnumerable(Of String))
        Me.New(Nothing, proposedName, names)
    End Sub

    Public Sub New(currentName As String, proposedName As String, names As IEnumerable(Of String))
        MyBase.New("Name".LocalizeOrDefault(), Nothing, Nothing)
        Me.CurrentName = currentName
        TakenNames = New HashSet(Of String)(names, StringComparer.OrdinalIgnoreCase)
        Size = New Size(360, 140)
        ' Both controls dock at the top. The text box, added last, is docked first and sits above
        ' the warning.
        Controls.AddRange(New Control() {lblTaken, txtName})
        AddHandler txtName.TextChanged, Sub()
                                            lblTaken.Visible = IsTaken(NewName)
                                            ' OK is enabled only for a name that is neither taken
                                            ' nor blank after trimming. The cast needs the base
                                            ' form's AcceptButton to be a Button.
                                            DirectCast(AcceptButton, Button).Enabled = Not lblTaken.Visible AndAlso NewName.Length > 0
                                        End Sub
        ' Set after the handler is attached, so a taken proposal shows the warning and disables OK
        ' at once.
        txtName.Text = proposedName
    End Sub

    Public ReadOnly Property NewName As String
        Get
            ' Surrounding spaces are dropped for both the check and the result: " Room " yields
            ' Room.
            Return txtName.Text.Trim()
        End Get
    End Property

    Private Function IsTaken(name As String) As Boolean
        ' The current name is never counted as taken, in any case, so a rename may keep it or
        ' change only its case. With no current name, every taken name is refused.
        Return TakenNames.Contains(name) AndAlso Not String.Equals(name, CurrentName, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

''' <summary>
''' Edits a material's specularity, the fraction of reflected light that is mirrored (Parameter).
''' </summary>
Public Class SpecularityForm
    Inherits ValrefenDialogForm

    Private ReadOnly txtSpecularity As New ValrefenNumericTextbox With {.Label = "Specularity".LocalizeOrDefault(), .LabelWidth = 100, .ValueWidth = 60,
        .Width = 180, .MinimumValue = 0, .MaximumValue = 1, .BoundingMode = ValueBoundingMode.MinAndMaxInclusive Or ValueBoundingMode.Fraction,
        .Format = "0.000", .DisplayValueIncrement = 0.01, .Location = New Point(12, 12)}

    Public Sub New(parameter As Double, info As ValrefenSettingsProviderInfo, help As ValrefenHelpTopicProvider)
        MyBase.New("Specularity".LocalizeOrDefault(), info, help)
        Size = New Size(260, 130)
        ' Parameter reads the value back from this box, within its 0 to 1 bounds.
        txtSpecularity.Value = parameter
        Controls.Add(txtSpecularity)
    End Sub

    Public ReadOnly Property Parameter As Double
        Get
            Return txtSpecularity.Value
        End Get
    End Property
End Class
