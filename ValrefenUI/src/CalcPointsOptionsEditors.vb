Imports Valrefen.Core
Imports Valrefen.Core.CalcPoints

''' <summary>
''' Edits one option set of several calc-points definitions at once. A field whose value differs
''' between them shows blank (or indeterminate) until it is edited; an edit is applied to each of
''' them and raises OptionsChanged. The meter aiming is chosen from a list; its direction or point
''' is picked by the host through SelectMeterAimingDirection or SelectMeterAimingPoint.
''' </summary>
Public MustInherit Class CalcPointsOptionsEditor(Of TOptions As Class)
    Inherits UserControl

    Public Event OptionsChanged As EventHandler
    ''' <summary>
    ''' The handler gets the current vector by reference and may overwrite it; whatever it holds
    ''' after the event returns is applied to every definition.
    ''' </summary>
    Public Event SelectMeterAimingDirection(ByRef direction As Vector3)
    Public Event SelectMeterAimingPoint(ByRef aimingPoint As Vector3)

    ''' <summary>
    ''' This field is never Nothing, because the Options setter puts an empty list in place of a
    ''' null one.
    ''' </summary>
    Private _Options As New List(Of TOptions)
    ''' <summary>
    ''' Only boxes made by AddLength are added here, so LengthUnits changes how lengths are
    ''' displayed, but not the rotation or other numbers.
    ''' </summary>
    Private ReadOnly LengthBoxes As New List(Of ValrefenNumericTextbox)
    Private ReadOnly cbxMeterAiming As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160}
    Private ReadOnly btnSelectAiming As New Button With {.Text = "Select...".LocalizeOrDefault(), .AutoSize = True}
    Protected ReadOnly pnlFields As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False,
        .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Dock = DockStyle.Fill}
    ''' <summary>
    ''' While this is True, Apply does nothing, so filling the fields from the options does not
    ''' write the shown values back.
    ''' </summary>
    Protected Updating As Boolean

    Protected Sub New()
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Controls.Add(pnlFields)
        ' MeterAimingModes is called here, before the derived constructor has run; the overrides
        ' return fixed arrays and use no fields.
        cbxMeterAiming.Items.AddRange(MeterAimingModes.Cast(Of Object)().ToArray())
        AddRow("Meter Aiming", cbxMeterAiming, btnSelectAiming)
        ' SelectionChangeCommitted is raised only by a user choice, not by the Options setter
        ' assigning SelectedItem. Passing Nothing keeps each definition's own aiming parameter.
        AddHandler cbxMeterAiming.SelectionChangeCommitted, Sub() ApplyMeterAiming(DirectCast(cbxMeterAiming.SelectedItem, MeterAimingMode), Nothing)
        AddHandler btnSelectAiming.Click, AddressOf SelectAiming_Click
    End Sub

    ''' <summary>
    ''' The options of each definition, in the order given.
    ''' </summary>
    Public Property Options As List(Of TOptions)
        Get
            Return _Options
        End Get
        Set(value As List(Of TOptions))
            ' The given list itself is kept, and Apply replaces items in it, so the caller's list
            ' holds the edited options.
            _Options = If(value, New List(Of TOptions))
            Updating = True
            ' A definition with no meter aiming counts as None. For example, one definition
            ' Directional and one AtPoint give two modes, so the combo box is left blank.
            Dim modes = _Options.Select(Function(o) If(GetMeterAiming(o)?.Mode, MeterAimingMode.None)).Distinct().ToList()
            ' CObj types the If as Object, so Nothing clears the selection instead of becoming the
            ' enum's zero value.
            cbxMeterAiming.SelectedItem = If(modes.Count = 1, CObj(modes(0)), Nothing)
            UpdateSelectButton()
            UpdateFields()
            Updating = False
        End Set
    End Property

    ''' <summary>
    ''' The units the lengths are shown in; they are held in feet.
    ''' </summary>
    Public WriteOnly Property LengthUnits As Units
        Set(value As Units)
            For Each box In LengthBoxes
                box.DisplayUnits = value
            Next
        End Set
    End Property

    Protected MustOverride ReadOnly Property MeterAimingModes As MeterAimingMode()
    Protected MustOverride Function GetMeterAiming(options As TOptions) As MeterAimingOptions
    Protected MustOverride Function WithMeterAiming(options As TOptions, value As MeterAimingOptions) As TOptions

    ''' <summary>
    ''' Shows the options' values in the fields.
    ''' </summary>
    Protected MustOverride Sub UpdateFields()

    ''' <summary>
    ''' Replaces each definition's options by the changed ones.
    ''' </summary>
    Protected Sub Apply(change As Func(Of TOptions, TOptions))
        ' Apply is also reached from check-box and combo handlers while fields are being filled,
        ' so this check is what keeps those changes from being written.
        If Updating Then Return
        For i = 0 To _Options.Count - 1
            ' Each change returns a replacement, which is stored at the same index, so the list
            ' stays in the order of the definitions.
            _Options(i) = change(_Options(i))
        Next
        RaiseEvent OptionsChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The label is 120 pixels wide, so the controls of every row start at the same position.
    ''' </summary>
    Protected Sub AddRow(label As String, ParamArray controls As Control())
        Dim row As New FlowLayoutPanel With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = False, .Margin = New Padding(0)}
        row.Controls.Add(New Label With {.Text = label.LocalizeOrDefault(), .Width = 120, .TextAlign = ContentAlignment.MiddleLeft})
        row.Controls.AddRange(controls)
        pnlFields.Controls.Add(row)
    End Sub

    ''' <summary>
    ''' A length is always held in feet; the LengthUnits property changes only its DisplayUnits.
    ''' </summary>
    Protected Function AddLength(label As String, change As Func(Of TOptions, Double, TOptions)) As ValrefenNumericTextbox
        Dim box = AddNumber(label, Units.Feet, change)
        LengthBoxes.Add(box)
        Return box
    End Function

    Protected Function AddNumber(label As String, valueUnits As Units, change As Func(Of TOptions, Double, TOptions)) As ValrefenNumericTextbox
        Dim box As New ValrefenNumericTextbox With {.LabelVisible = False, .ValueUnits = valueUnits, .DisplayUnits = valueUnits,
            .ValueWidth = 80, .Width = 130, .PrecisionMode = DisplayPrecisionMode.Automatic}
        AddHandler box.ValueChanged, Sub()
                                         If Updating Then Return
                                         ' A typed value makes the box show its text again after
                                         ' it was blanked for differing values.
                                         box.HideText = False
                                         Apply(Function(o) change(o, box.Value))
                                     End Sub
        AddRow(label, box)
        Return box
    End Function

    Protected Function AddCheckBox(text As String, change As Func(Of TOptions, Boolean, TOptions)) As CheckBox
        Dim check As New CheckBox With {.Text = text.LocalizeOrDefault(), .AutoSize = True}
        ' Because Apply checks Updating, ShowValues setting this box does not write the value
        ' back.
        AddHandler check.CheckedChanged, Sub() Apply(Function(o) change(o, check.Checked))
        pnlFields.Controls.Add(check)
        Return check
    End Function

    ''' <summary>
    ''' Shows the value the options share, or a blank box when they differ.
    ''' </summary>
    Protected Shared Sub ShowValues(box As ValrefenNumericTextbox, values As IEnumerable(Of Double))
        ' Example: values 10 and 10 show 10; values 10 and 12 leave the text hidden but still set
        ' Value to 10; no values hide the text and leave Value as it was.
        Dim distinct = values.Distinct().ToList()
        box.HideText = distinct.Count <> 1
        If distinct.Count > 0 Then box.Value = distinct(0)
    End Sub

    Protected Shared Sub ShowValues(check As CheckBox, values As IEnumerable(Of Boolean))
        Dim distinct = values.Distinct().ToList()
        ' No values at all also give Indeterminate, because the count is then 0.
        check.CheckState = If(distinct.Count <> 1, CheckState.Indeterminate, If(distinct(0), CheckState.Checked, CheckState.Unchecked))
    End Sub

    Private Sub ApplyMeterAiming(mode As MeterAimingMode, parameter As Vector3)
        UpdateSelectButton()
        ' A picked parameter replaces every definition's parameter; Nothing, as from the combo
        ' box, keeps each definition's own parameter, so changing the mode alone does not move the
        ' aim.
        Apply(Function(o) WithMeterAiming(o, New MeterAimingOptions(mode, If(parameter, GetMeterAiming(o)?.Parameter))))
    End Sub

    Private Sub UpdateSelectButton()
        Dim mode = cbxMeterAiming.SelectedItem
        ' Only Directional and AtPoint use a vector, so the button is enabled for those two alone.
        ' SelectedItem is a boxed enum, so Equals compares the values.
        btnSelectAiming.Enabled = mode IsNot Nothing AndAlso (mode.Equals(MeterAimingMode.Directional) OrElse mode.Equals(MeterAimingMode.AtPoint))
    End Sub

    Private Sub SelectAiming_Click(sender As Object, e As EventArgs)
        Dim mode = DirectCast(cbxMeterAiming.SelectedItem, MeterAimingMode)
        ' The host is given the first definition's parameter as a start, or Vector3.Origin when
        ' that definition has none or when there are no definitions.
        Dim parameter = If(_Options.Select(Function(o) GetMeterAiming(o)?.Parameter).FirstOrDefault(), Vector3.Origin)
        ' The button is enabled only for Directional and AtPoint, so the Else branch handles
        ' AtPoint.
        If mode = MeterAimingMode.Directional Then
            RaiseEvent SelectMeterAimingDirection(parameter)
        Else
            RaiseEvent SelectMeterAimingPoint(parameter)
        End If
        ' The parameter is applied even when no handler changed it, so every definition then takes
        ' the starting parameter taken from the first one.
        ApplyMeterAiming(mode, parameter)
    End Sub
End Class

''' <summary>
''' Adds the fields for spacing, boundary offset, rotation, four point flags and an origin picker,
''' on top of the meter-aiming row from the base class.
''' </summary>
Public Class CalcPointsRegionOptionsEditor
    Inherits CalcPointsOptionsEditor(Of RegionOptions)

    ''' <summary>
    ''' Used like SelectMeterAimingPoint: the handler overwrites the point, and the result becomes
    ''' every definition's origin.
    ''' </summary>
    Public Event SelectOrigin(ByRef point As Vector3)

    Private ReadOnly txtSpacingX, txtSpacingY, txtBoundaryOffset, txtRotation As ValrefenNumericTextbox
    Private ReadOnly chkCenterPoints, chkAutoRotatePoints, chkIncludePointsInHoles, chkIncludePointsOnBoundaries As CheckBox

    Public Sub New()
        ' Each spacing lambda rebuilds the vector from the other component of that definition, so
        ' editing X leaves each definition's own Y as it was.
        txtSpacingX = AddLength("Spacing X", Function(o, v) o.WithPointSpacing(New Vector2(v, o.PointSpacing.Y)))
        txtSpacingY = AddLength("Spacing Y", Function(o, v) o.WithPointSpacing(New Vector2(o.PointSpacing.X, v)))
        txtBoundaryOffset = AddLength("Boundary Offset", Function(o, v) o.WithBoundaryOffset(v))
        ' Rotation is made with AddNumber in degrees, not with AddLength, so a change of length
        ' units leaves it as it is.
        txtRotation = AddNumber("Rotation", Units.Degrees, Function(o, v) o.WithPointsRotation(v))
        chkAutoRotatePoints = AddCheckBox("Auto Rotate Points", Function(o, v) o.WithAutoRotatePoints(v))
        chkCenterPoints = AddCheckBox("Center Points", Function(o, v) o.WithCenterPoints(v))
        chkIncludePointsInHoles = AddCheckBox("Include Points in Holes", Function(o, v) o.WithIncludePointsInHoles(v))
        chkIncludePointsOnBoundaries = AddCheckBox("Include Points on Boundaries", Function(o, v) o.WithIncludePointsOnBoundaries(v))
        ' The origin has no field that shows its value; it can only be picked through this button.
        Dim btnOrigin As New Button With {.Text = "Select...".LocalizeOrDefault(), .AutoSize = True}
        AddHandler btnOrigin.Click, AddressOf SelectOrigin_Click
        AddRow("Origin", btnOrigin)
    End Sub

    Protected Overrides ReadOnly Property MeterAimingModes As MeterAimingMode()
        Get
            Return {MeterAimingMode.Directional, MeterAimingMode.HorizontalUp, MeterAimingMode.HorizontalDown, MeterAimingMode.VerticalNorth,
                MeterAimingMode.VerticalEast, MeterAimingMode.VerticalSouth, MeterAimingMode.VerticalWest, MeterAimingMode.Normal,
                MeterAimingMode.NormalReverse, MeterAimingMode.AtPoint}
        End Get
    End Property

    Protected Overrides Function GetMeterAiming(options As RegionOptions) As MeterAimingOptions
        Return options.MeterAiming
    End Function

    Protected Overrides Function WithMeterAiming(options As RegionOptions, value As MeterAimingOptions) As RegionOptions
        Return options.WithMeterAiming(value)
    End Function

    ''' <summary>
    ''' The origin and the meter aiming are not shown here; the base class's Options setter handles
    ''' the aiming combo box.
    ''' </summary>
    Protected Overrides Sub UpdateFields()
        ShowValues(txtSpacingX, Options.Select(Function(o) o.PointSpacing.X))
        ShowValues(txtSpacingY, Options.Select(Function(o) o.PointSpacing.Y))
        ShowValues(txtBoundaryOffset, Options.Select(Function(o) o.BoundaryOffset))
        ShowValues(txtRotation, Options.Select(Function(o) o.PointsRotation))
        ShowValues(chkAutoRotatePoints, Options.Select(Function(o) o.AutoRotatePoints))
        ShowValues(chkCenterPoints, Options.Select(Function(o) o.CenterPoints))
        ShowValues(chkIncludePointsInHoles, Options.Select(Function(o) o.IncludePointsInHoles))
        ShowValues(chkIncludePointsOnBoundaries, Options.Select(Function(o) o.IncludePointsOnBoundaries))
    End Sub

    Private Sub SelectOrigin_Click(sender As Object, e As EventArgs)
        ' As with the aiming parameter, the first definition's origin, or Vector3.Origin, is what
        ' the host starts from.
        Dim origin = If(Options.Select(Function(o) o.Origin).FirstOrDefault(), Vector3.Origin)
        RaiseEvent SelectOrigin(origin)
        ' The origin is applied even when the handler leaves it unchanged, so every definition
        ' then takes the first definition's origin.
        Apply(Function(o) o.WithOrigin(origin))
    End Sub
End Class

''' <summary>
''' Edits a single spacing value and one flag; along with the common modes, its meter aiming list
''' offers the modes that follow or cross the line.
''' </summary>
Public Class CalcPointsLineOptionsEditor
    Inherits CalcPointsOptionsEditor(Of LineOptions)

    Private ReadOnly txtSpacing As ValrefenNumericTextbox
    Private ReadOnly chkCenterPointsWithinSegments As CheckBox

    Public Sub New()
        ' The spacing here is one length, not the X and Y pair used by the region editor.
        txtSpacing = AddLength("Spacing", Function(o, v) o.WithPointSpacing(v))
        chkCenterPointsWithinSegments = AddCheckBox("Center Points within Segments", Function(o, v) o.WithCenterPointsWithinSegments(v))
    End Sub

    Protected Overrides ReadOnly Property MeterAimingModes As MeterAimingMode()
        Get
            Return {MeterAimingMode.Directional, MeterAimingMode.HorizontalUp, MeterAimingMode.HorizontalDown, MeterAimingMode.VerticalNorth,
                MeterAimingMode.VerticalEast, MeterAimingMode.VerticalSouth, MeterAimingMode.VerticalWest, MeterAimingMode.AlongLine,
                MeterAimingMode.AlongLineReverse, MeterAimingMode.VerticalAlongLine, MeterAimingMode.VerticalAlongLineReverse,
                MeterAimingMode.PerpendicularToLineLeft, MeterAimingMode.PerpendicularToLineRight, MeterAimingMode.PerpendicularToLineAbove,
                MeterAimingMode.PerpendicularToLineBelow, MeterAimingMode.AtPoint}
        End Get
    End Property

    Protected Overrides Function GetMeterAiming(options As LineOptions) As MeterAimingOptions
        Return options.MeterAiming
    End Function

    Protected Overrides Function WithMeterAiming(options As LineOptions, value As MeterAimingOptions) As LineOptions
        Return options.WithMeterAiming(value)
    End Function

    Protected Overrides Sub UpdateFields()
        ShowValues(txtSpacing, Options.Select(Function(o) o.PointSpacing))
        ShowValues(chkCenterPointsWithinSegments, Options.Select(Function(o) o.CenterPointsWithinSegments))
    End Sub
End Class

''' <summary>
''' Has no fields beyond the meter-aiming row from the base class.
''' </summary>
Public Class CalcPointsPointOptionsEditor
    Inherits CalcPointsOptionsEditor(Of PointOptions)

    Protected Overrides ReadOnly Property MeterAimingModes As MeterAimingMode()
        Get
            Return {MeterAimingMode.Directional, MeterAimingMode.HorizontalUp, MeterAimingMode.HorizontalDown, MeterAimingMode.VerticalNorth,
                MeterAimingMode.VerticalEast, MeterAimingMode.VerticalSouth, MeterAimingMode.VerticalWest, MeterAimingMode.AtPoint}
        End Get
    End Property

    Protected Overrides Function GetMeterAiming(options As PointOptions) As MeterAimingOptions
        Return options.MeterAiming
    End Function

    Protected Overrides Function WithMeterAiming(options As PointOptions, value As MeterAimingOptions) As PointOptions
        Return options.WithMeterAiming(value)
    End Function

    ''' <summary>
    ''' There is nothing to fill because this editor adds no fields; the aiming combo box is filled
    ''' by the base class.
    ''' </summary>
    Protected Overrides Sub UpdateFields()
    End Sub
End Class
