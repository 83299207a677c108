Imports Valrefen.Core
Imports Valrefen.Core.CalcPoints

''' <summary>
''' The metrics of several calc-points definitions: a check box per metric (indeterminate where
''' only some definitions have it), a radio button for the metric on view, and the daylight
''' exterior option.
''' </summary>
Public Class CalcPointsMetricEditor
    Inherits UserControl

    ''' <summary>
    ''' These are the only metrics that get a row, in this order; any other Metric flag is never
    ''' shown, and MetricsIn never reports it.
    ''' </summary>
    Private Shared ReadOnly EditableMetrics As Metric() = {Metric.Illuminance, Metric.Exitance, Metric.LuminanceDiffuse,
        Metric.DaylightFactor, Metric.VerticalIlluminance, Metric.SemicylindricalIlluminance, Metric.HemisphericalIlluminance,
        Metric.CylindricalIlluminance, Metric.PhotosyntheticPhotonFluxDensity}

    Public Event MetricsChanged As EventHandler
    Public Event ViewMetricChanged As EventHandler
    Public Event DaylightExteriorOptionChanged As EventHandler

    ''' <summary>
    ''' MetricChecks and ViewRadios are filled in the same loop, so each metric has exactly one
    ''' check box and one radio button.
    ''' </summary>
    Private ReadOnly MetricChecks As New Dictionary(Of Metric, CheckBox)
    Private ReadOnly ViewRadios As New Dictionary(Of Metric, RadioButton)
    Private ReadOnly chkDaylightExterior As New CheckBox With {.Text = "Daylight Exterior".LocalizeOrDefault(), .AutoSize = True}
    ''' <summary>
    ''' While this is True, the handlers raise no events, so code that sets control states does not
    ''' report them as user changes.
    ''' </summary>
    Private Updating As Boolean

    Public Sub New()
        ' There are two columns, so each metric's radio button fills the left cell and its check
        ' box fills the right cell of one row.
        Dim table As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill}
        For Each metric In EditableMetrics
            Dim radio As New RadioButton With {.AutoSize = True}
            Dim check As New CheckBox With {.Text = metric.ToString().LocalizeOrDefault(), .AutoSize = True}
            AddHandler radio.CheckedChanged, Sub()
                                                 ' CheckedChanged fires both on the radio being
                                                 ' turned off and on the one being turned on; only
                                                 ' the one being turned on raises the event, so one
                                                 ' switch raises it once.
                                                 If radio.Checked AndAlso Not Updating Then RaiseEvent ViewMetricChanged(Me, EventArgs.Empty)
                                             End Sub
            AddHandler check.CheckedChanged, Sub()
                                                 If Not Updating Then RaiseEvent MetricsChanged(Me, EventArgs.Empty)
                                             End Sub
            ViewRadios.Add(metric, radio)
            MetricChecks.Add(metric, check)
            table.Controls.Add(radio)
            table.Controls.Add(check)
        Next
        ' The empty label fills the radio column, which moves the daylight exterior check box into
        ' the check-box column.
        table.Controls.Add(New Label())
        table.Controls.Add(chkDaylightExterior)
        ' CheckStateChanged is used because Checked stays True across the Checked and
        ' Indeterminate states, so CheckedChanged would miss a change between them.
        AddHandler chkDaylightExterior.CheckStateChanged, Sub()
                                                             If Not Updating Then RaiseEvent DaylightExteriorOptionChanged(Me, EventArgs.Empty)
                                                         End Sub
        Controls.Add(table)
    End Sub

    ''' <summary>
    ''' The metric whose radio button is on; None when none is.
    ''' </summary>
    Public ReadOnly Property ViewMetric As Metric
        Get
            ' The radio buttons share the table as their parent, so a user click leaves at most
            ' one of them on.
            Return ViewRadios.Where(Function(r) r.Value.Checked).Select(Function(r) r.Key).FirstOrDefault()
        End Get
    End Property

    ''' <summary>
    ''' Indeterminate metrics appear in neither CheckedMetrics nor UncheckedMetrics, so a caller can
    ''' set or clear only the metrics the user has settled and leave the others as each definition
    ''' has them.
    ''' </summary>
    Public ReadOnly Property CheckedMetrics As Metric
        Get
            Return MetricsIn(CheckState.Checked)
        End Get
    End Property

    Public ReadOnly Property UncheckedMetrics As Metric
        Get
            Return MetricsIn(CheckState.Unchecked)
        End Get
    End Property

    Public ReadOnly Property DaylightExteriorCheckState As CheckState
        Get
            Return chkDaylightExterior.CheckState
        End Get
    End Property

    ''' <summary>
    ''' ORs together the flags of the metrics whose box is in the given state; for example, with
    ''' only Illuminance and Exitance checked, CheckState.Checked gives Illuminance Or Exitance.
    ''' </summary>
    Private Function MetricsIn(state As CheckState) As Metric
        Dim result = Metric.None
        For Each check In MetricChecks
            If check.Value.CheckState = state Then result = result Or check.Key
        Next
        Return result
    End Function

    ''' <summary>
    ''' Puts the radio button on the metric, without raising ViewMetricChanged.
    ''' </summary>
    Public Sub SetViewMetricCheckState(metric As Metric)
        ' Updating keeps the radio handlers from raising ViewMetricChanged; a metric with no
        ' radio, such as None, turns every radio button off.
        Updating = True
        For Each radio In ViewRadios
            radio.Value.Checked = radio.Key = metric
        Next
        Updating = False
    End Sub

    ''' <summary>
    ''' Shows the metrics and the daylight exterior option of the definitions.
    ''' </summary>
    Public Sub UpdateControl(definitions As IEnumerable(Of SimpleDefinition))
        ' The list is made once because the definitions are counted once for each metric.
        Dim list = definitions.ToList()
        Updating = True
        For Each check In MetricChecks
            ' Example: with 3 definitions of which 2 have Illuminance, the count is 2, so its box
            ' is Indeterminate; 0 gives Unchecked and 3 gives Checked. With no definitions, the
            ' count of 0 is tested first, so every box shows Unchecked.
            Dim count = list.Where(Function(d) d.Metrics.HasFlag(check.Key)).Count()
            check.Value.CheckState = If(count = 0, CheckState.Unchecked, If(count = list.Count, CheckState.Checked, CheckState.Indeterminate))
        Next
        Dim exterior = list.Select(Function(d)
                                       Dim value As String = Nothing
                                       ' A definition without the parameter counts as False; a
                                       ' stored value that is not True or False text makes
                                       ' Boolean.Parse throw.
                                       Return d.CalculationParameters.TryGetValue(CalculationParameter.DaylightExterior, value) AndAlso Boolean.Parse(value)
                                   End Function).Distinct().ToList()
        ' Distinct leaves a single entry only when all the definitions agree; mixed values, and an
        ' empty list (count 0), both give Indeterminate.
        chkDaylightExterior.CheckState = If(exterior.Count <> 1, CheckState.Indeterminate, If(exterior(0), CheckState.Checked, CheckState.Unchecked))
        Updating = False
    End Sub
End Class
