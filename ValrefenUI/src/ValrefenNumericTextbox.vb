Imports System.ComponentModel
Imports System.Globalization
Imports Valrefen.Core

Public Enum NumericTextboxLabelMode
    [Default]
    ''' <summary>
    ''' The label is a check box (LabelChecked) that leaves the value editable: the calculation
    ''' viewer's maximum choices (Default, Custom, Interior, Exterior) are toggled by it. On a
    ''' read-only box it is a check box only while LabelChecked is bound (the viewer's Interior and
    ''' Exterior, whose values are the environment's), and otherwise a plain label.
    ''' </summary>
    None
    Normal
    Standard
    Text
    TextLabel
    Visible
    ''' <summary>
    ''' The label is a check box; the value can be edited only while it is checked (LabelChecked).
    ''' </summary>
    OnSet
End Enum

Public Enum NumericTextboxValueMode
    [Default]
    DisplayValue
    Text
    GenericText
    Manual
    Golden
End Enum

''' <summary>
''' When typed text becomes the value: on each change (Immediate, OnInput, OnChange, Always), after a pause
''' of ValueUpdateDelayInterval (Delayed, AfterDelay), or on leaving the box or pressing Enter (the
''' rest). Leaving the box or pressing Enter always takes the text.
''' </summary>
Public Enum ValueUpdateMode
    [Default]
    Immediate
    OnInput
    OnChange
    OnValueChanged
    Always
    Delayed
    AfterDelay
    OnLostFocusOrEnterKey
    On_Leave
    Textbox_LostFocus_Changed
End Enum

''' <summary>
''' A labelled text box for a number with units. Value is held in ValueUnits and shown in
''' DisplayUnits; typed text is read in the display units, may be an expression over Parameters,
''' and is bounded by BoundingMode before it becomes the value.
''' </summary>
<DefaultEvent("ValueChanged")>
Public Class ValrefenNumericTextbox
    Inherits UserControl

    Private ReadOnly lblLabel As New Label With {.AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly chkLabel As New CheckBox With {.AutoSize = False, .Visible = False}
    Private ReadOnly txtValue As New TextBox With {.TextAlign = HorizontalAlignment.Right}
    Private ReadOnly lblUnits As New Label With {.AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly tipLabel As New ToolTip()
    Private ReadOnly tmrUpdate As New Timer()

    Private _Value As Double
    Private _ValueUnits As Units
    Private _DisplayUnits As Units
    Private _Format As String
    Private _Precision As Integer = 2
    Private _PrecisionMode As DisplayPrecisionMode = DisplayPrecisionMode.Automatic
    Private _TextOverride As String
    Private _TextOverrideEnabled As Boolean
    Private _HideText As Boolean
    Private _ReadOnly As Boolean
    Private _LabelMode As NumericTextboxLabelMode
    Private _LabelVisible As Boolean = True
    Private _LabelWidth As Integer = 100
    Private _ValueVisible As Boolean = True
    Private _ValueWidth As Integer = 65
    Private _UnitsVisible As Boolean = True
    Private _UnitsWidth As Integer
    Private _DpiAware As Boolean
    Private Updating As Boolean
    Private Typed As Boolean

    Public Event ValueChanged As EventHandler
    Public Event ValueClick As EventHandler
    Public Event LabelCheckedChanged As EventHandler

    Public Sub New()
        Controls.AddRange(New Control() {lblLabel, chkLabel, txtValue, lblUnits})
        tmrUpdate.Interval = 1000
        AddHandler txtValue.TextChanged, AddressOf Value_TextChanged
        AddHandler txtValue.Leave, Sub() CommitText(True)
        AddHandler txtValue.LostFocus, Sub() If TypeOf Parent Is ToolStripDropDown Then CommitHosted()
        AddHandler txtValue.KeyDown, AddressOf Value_KeyDown
        AddHandler txtValue.Click, Sub() RaiseEvent ValueClick(Me, EventArgs.Empty)
        AddHandler chkLabel.CheckedChanged, AddressOf Label_CheckedChanged
        AddHandler DataBindings.CollectionChanged, Sub() LayoutControls()
        AddHandler tmrUpdate.Tick, Sub()
                                       tmrUpdate.Stop()
                                       CommitText(False)
                                   End Sub
        Size = New Size(200, 21)
        LayoutControls()
        ShowValue()
    End Sub

#Region " Value "
    ''' <summary>
    ''' The value in ValueUnits.
    ''' </summary>
    <Bindable(True)>
    Public Property Value As Double
        Get
            Return _Value
        End Get
        Set(value As Double)
            If _Value.Equals(value) Then
                ShowValue()
                Return
            End If
            _Value = value
            ShowValue()
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' The value in DisplayUnits.
    ''' </summary>
    Public Property DisplayValue As Double
        Get
            Return _Value.ConvertUnits(_ValueUnits, _DisplayUnits)
        End Get
        Set(value As Double)
            Me.Value = value.ConvertUnits(_DisplayUnits, _ValueUnits)
        End Set
    End Property

    Public Property ValueUnits As Units
        Get
            Return _ValueUnits
        End Get
        Set(value As Units)
            _ValueUnits = value
            ShowValue()
        End Set
    End Property

    Public Property DisplayUnits As Units
        Get
            Return _DisplayUnits
        End Get
        Set(value As Units)
            _DisplayUnits = value
            lblUnits.Text = If(value = Units.None, String.Empty, value.Abbreviation())
            LayoutControls()
            ShowValue()
        End Set
    End Property

    ''' <summary>
    ''' The step, in display units, of the Up and Down keys; zero turns them off.
    ''' </summary>
    Public Property DisplayValueIncrement As Double

    Public Property MinimumValue As Double
    Public Property MaximumValue As Double
    Public Property BoundingMode As ValueBoundingMode

    ''' <summary>
    ''' The last expression typed in place of a number.
    ''' </summary>
    Public Property Expression As String

    ''' <summary>
    ''' The named values an expression may use.
    ''' </summary>
    Public Property Parameters As Dictionary(Of String, Double)

    Public Sub Clear()
        Value = 0
        Updating = True
        txtValue.Clear()
        Updating = False
    End Sub
#End Region

#Region " Text "
    Public Property Format As String
        Get
            Return _Format
        End Get
        Set(value As String)
            _Format = value
            ShowValue()
        End Set
    End Property

    Public Property Precision As Integer
        Get
            Return _Precision
        End Get
        Set(value As Integer)
            _Precision = value
            ShowValue()
        End Set
    End Property

    Public Property PrecisionMode As DisplayPrecisionMode
        Get
            Return _PrecisionMode
        End Get
        Set(value As DisplayPrecisionMode)
            _PrecisionMode = value
            ShowValue()
        End Set
    End Property

    ''' <summary>
    ''' A text shown in place of the value while TextOverrideEnabled is set.
    ''' </summary>
    Public Property TextOverride As String
        Get
            Return _TextOverride
        End Get
        Set(value As String)
            _TextOverride = value
            ShowValue()
        End Set
    End Property

    Public Property TextOverrideEnabled As Boolean
        Get
            Return _TextOverrideEnabled
        End Get
        Set(value As Boolean)
            _TextOverrideEnabled = value
            ShowValue()
        End Set
    End Property

    ''' <summary>
    ''' Hides the value's text (for example where several differing values are edited at once).
    ''' ShowText is its opposite.
    ''' </summary>
    Public Property HideText As Boolean
        Get
            Return _HideText
        End Get
        Set(value As Boolean)
            _HideText = value
            ShowValue()
        End Set
    End Property

    Public Property ShowText As Boolean
        Get
            Return Not HideText
        End Get
        Set(value As Boolean)
            HideText = Not value
        End Set
    End Property

    ''' <summary>
    ''' The value's text as shown: the override, nothing while hidden, or the display value formatted
    ''' by Format, or else by PrecisionMode and Precision.
    ''' </summary>
    Public Function FormatValue() As String
        If _TextOverrideEnabled AndAlso _TextOverride IsNot Nothing Then Return _TextOverride
        If _HideText Then Return String.Empty
        Dim display = DisplayValue
        If Not String.IsNullOrEmpty(_Format) Then Return display.ToString(_Format, CultureInfo.CurrentCulture)
        Select Case _PrecisionMode
            Case DisplayPrecisionMode.FixedDecimals
                Return display.ToString("F" & Math.Max(0, _Precision), CultureInfo.CurrentCulture)
            Case DisplayPrecisionMode.SignificantFigures
                Return display.ToString("G" & Math.Max(1, _Precision), CultureInfo.CurrentCulture)
            Case DisplayPrecisionMode.NaturalDecimals
                Return display.ToString("0." & New String("#"c, Math.Max(1, _Precision)), CultureInfo.CurrentCulture)
            Case DisplayPrecisionMode.Automatic
                Return display.ToString("0.###", CultureInfo.CurrentCulture)
            Case Else
                Return display.ToString(CultureInfo.CurrentCulture)
        End Select
    End Function

    Private Sub ShowValue()
        If txtValue.Focused AndAlso Not Updating Then Return
        Updating = True
        Try
            txtValue.Text = FormatValue()
        Catch ex As InvalidOperationException
            ' The value and display units are set one at a time; while they are of different
            ' kinds the text waits for the next change.
        End Try
        Updating = False
    End Sub
#End Region

#Region " Parsing "
    ''' <summary>
    ''' Reads typed text in display units: a number, optionally followed by the display units'
    ''' abbreviation, or an expression over Parameters. Returns Nothing when the text is neither.
    ''' </summary>
    Public Function ParseDisplayValue(text As String) As Double?
        If String.IsNullOrWhiteSpace(text) Then Return Nothing
        text = text.Trim()
        Dim abbreviation = lblUnits.Text
        If abbreviation.Length > 0 AndAlso text.EndsWith(abbreviation, StringComparison.OrdinalIgnoreCase) Then
            text = text.Substring(0, text.Length - abbreviation.Length).Trim()
        End If
        Dim number As Double
        If Double.TryParse(text, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, number) Then Return number
        Try
            Dim expression As New NCalc.Expression(text, NCalc.ExpressionOptions.IgnoreCaseAtBuiltInFunctions)
            If Parameters IsNot Nothing Then
                For Each parameter In Parameters
                    expression.Parameters(parameter.Key) = parameter.Value
                Next
            End If
            number = Convert.ToDouble(expression.Evaluate(), CultureInfo.InvariantCulture)
            Me.Expression = text
            Return number
        Catch ex As Exception When TypeOf ex Is NCalc.Exceptions.NCalcException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Applies BoundingMode to a value in ValueUnits: a fraction typed as a percentage (above 1) is
    ''' divided by 100, an angle is brought into 0 to 360 degrees, and a value outside the range
    ''' MinimumValue..MaximumValue is set to the nearer end (only where the range is not empty).
    ''' Returns Nothing for a value that the mode refuses (zero or less with GreaterThanZero).
    ''' </summary>
    Public Function BoundValue(value As Double) As Double?
        If BoundingMode.HasFlag(ValueBoundingMode.Fraction) AndAlso value > 1 Then value /= 100
        If BoundingMode.HasFlag(ValueBoundingMode.Angle) Then
            Dim degrees = value.ConvertUnits(_ValueUnits, Units.Degrees) Mod 360
            If degrees < 0 Then degrees += 360
            value = degrees.ConvertUnits(Units.Degrees, _ValueUnits)
        End If
        If MinimumValue < MaximumValue Then
            If BoundingMode.HasFlag(ValueBoundingMode.MinimumInclusive) AndAlso value < MinimumValue Then value = MinimumValue
            If BoundingMode.HasFlag(ValueBoundingMode.MaximumInclusive) AndAlso value > MaximumValue Then value = MaximumValue
        End If
        If BoundingMode.HasFlag(ValueBoundingMode.GreaterThanZero) AndAlso value <= 0 Then Return Nothing
        Return value
    End Function

    Private Sub CommitText(reformat As Boolean)
        tmrUpdate.Stop()
        Typed = False
        If Not IsEditable Then Return
        Dim display = ParseDisplayValue(txtValue.Text)
        Dim bounded = If(display.HasValue, BoundValue(display.Value.ConvertUnits(_DisplayUnits, _ValueUnits)), Nothing)
        If bounded.HasValue Then
            Dim changed = Not _Value.Equals(bounded.Value)
            _Value = bounded.Value
            If changed Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End If
        If reformat Then
            Updating = True
            txtValue.Text = FormatValue()
            Updating = False
        End If
    End Sub

    ''' <summary>
    ''' Takes typed text as leaving the box does, for a box on a drop-down: under Mono it gets no
    ''' Leave or validation there, so it takes the text on Return, on losing the focus and when the
    ''' drop-down closes (ValrefenToolStripNumericTextbox), and writes a changed value to its
    ''' OnValidation bindings.
    ''' </summary>
    Friend Sub CommitHosted()
        If Not Typed Then Return
        Dim previous = _Value
        CommitText(True)
        If Not _Value.Equals(previous) Then ValrefenComboBox.WriteBindings(Me, DataSourceUpdateMode.OnValidation)
    End Sub

    Private Sub Value_TextChanged(sender As Object, e As EventArgs)
        If Updating Then Return
        Typed = True
        Select Case ValueUpdateMode
            Case ValueUpdateMode.Immediate, ValueUpdateMode.OnInput, ValueUpdateMode.OnChange, ValueUpdateMode.Always
                CommitText(False)
            Case ValueUpdateMode.Delayed, ValueUpdateMode.AfterDelay
                tmrUpdate.Stop()
                tmrUpdate.Interval = Math.Max(1, ValueUpdateDelayInterval)
                tmrUpdate.Start()
        End Select
    End Sub

    Private Sub Value_KeyDown(sender As Object, e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Enter
                If TypeOf Parent Is ToolStripDropDown Then CommitHosted() Else CommitText(True)
                e.SuppressKeyPress = True
            Case Keys.Up, Keys.Down
                If DisplayValueIncrement = 0 OrElse Not IsEditable Then Return
                CommitText(False)
                Dim stepped = DisplayValue + If(e.KeyCode = Keys.Up, DisplayValueIncrement, -DisplayValueIncrement)
                Dim bounded = BoundValue(stepped.ConvertUnits(_DisplayUnits, _ValueUnits))
                Updating = True
                If bounded.HasValue Then Value = bounded.Value
                txtValue.Text = FormatValue()
                Updating = False
                e.Handled = True
        End Select
    End Sub

    Public Property ValueUpdateMode As ValueUpdateMode

    ''' <summary>
    ''' The pause, in milliseconds, of the delayed update modes.
    ''' </summary>
    Public Property ValueUpdateDelayInterval As Integer = 1000
#End Region

#Region " Editing "
    Public Property ValueMode As NumericTextboxValueMode

    Public Property [ReadOnly] As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(value As Boolean)
            _ReadOnly = value
            UpdateEditable()
            LayoutControls()
        End Set
    End Property

    ''' <summary>
    ''' The other name of Not ReadOnly: the designers set the two as opposites, and a binding to Writeable unlocks the box.
    ''' </summary>
    Public Property Writeable As Boolean
        Get
            Return Not _ReadOnly
        End Get
        Set(value As Boolean)
            [ReadOnly] = Not value
        End Set
    End Property

    Private ReadOnly Property IsEditable As Boolean
        Get
            Return Not _ReadOnly AndAlso (_LabelMode <> NumericTextboxLabelMode.OnSet OrElse chkLabel.Checked)
        End Get
    End Property

    Private Sub UpdateEditable()
        txtValue.ReadOnly = Not IsEditable
    End Sub
#End Region

#Region " Appearance "
    Public Property Label As String
        Get
            Return lblLabel.Text
        End Get
        Set(value As String)
            lblLabel.Text = value
            chkLabel.Text = value
        End Set
    End Property

    Public Property LabelMode As NumericTextboxLabelMode
        Get
            Return _LabelMode
        End Get
        Set(value As NumericTextboxLabelMode)
            _LabelMode = value
            UpdateEditable()
            LayoutControls()
        End Set
    End Property

    Public Property LabelChecked As Boolean
        Get
            Return chkLabel.Checked
        End Get
        Set(value As Boolean)
            chkLabel.Checked = value
        End Set
    End Property

    Private Sub Label_CheckedChanged(sender As Object, e As EventArgs)
        UpdateEditable()
        RaiseEvent LabelCheckedChanged(Me, EventArgs.Empty)
    End Sub

    Public Property LabelVisible As Boolean
        Get
            Return _LabelVisible
        End Get
        Set(value As Boolean)
            _LabelVisible = value
            LayoutControls()
        End Set
    End Property

    Public Property LabelWidth As Integer
        Get
            Return _LabelWidth
        End Get
        Set(value As Integer)
            _LabelWidth = value
            LayoutControls()
        End Set
    End Property

    Public WriteOnly Property LabelBold As Boolean
        Set(value As Boolean)
            lblLabel.Font = New Font(Font, If(value, FontStyle.Bold, FontStyle.Regular))
            chkLabel.Font = lblLabel.Font
        End Set
    End Property

    Public WriteOnly Property LabelTextAlign As ContentAlignment
        Set(value As ContentAlignment)
            lblLabel.TextAlign = value
            chkLabel.TextAlign = value
        End Set
    End Property

    Public WriteOnly Property LabelTooltip As String
        Set(value As String)
            tipLabel.SetToolTip(lblLabel, value)
            tipLabel.SetToolTip(chkLabel, value)
        End Set
    End Property

    Public Property ValueVisible As Boolean
        Get
            Return _ValueVisible
        End Get
        Set(value As Boolean)
            _ValueVisible = value
            LayoutControls()
        End Set
    End Property

    Public Property ValueWidth As Integer
        Get
            Return _ValueWidth
        End Get
        Set(value As Integer)
            _ValueWidth = value
            LayoutControls()
        End Set
    End Property

    Public WriteOnly Property ValueBold As Boolean
        Set(value As Boolean)
            txtValue.Font = New Font(Font, If(value, FontStyle.Bold, FontStyle.Regular))
        End Set
    End Property

    Public WriteOnly Property TextBoxBackColor As Color
        Set(value As Color)
            txtValue.BackColor = value
        End Set
    End Property

    Public Property UnitsVisible As Boolean
        Get
            Return _UnitsVisible
        End Get
        Set(value As Boolean)
            _UnitsVisible = value
            LayoutControls()
        End Set
    End Property

    ''' <summary>
    ''' The width of the units' abbreviation; zero fits it to the text.
    ''' </summary>
    Public Property UnitsWidth As Integer
        Get
            Return _UnitsWidth
        End Get
        Set(value As Integer)
            _UnitsWidth = value
            LayoutControls()
        End Set
    End Property

    ''' <summary>
    ''' Scales the label, value and units widths by the screen's DPI factor.
    ''' </summary>
    Public Property DpiAware As Boolean
        Get
            Return _DpiAware
        End Get
        Set(value As Boolean)
            _DpiAware = value
            LayoutControls()
        End Set
    End Property

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        LayoutControls()
    End Sub

    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        MyBase.OnSizeChanged(e)
        LayoutControls()
    End Sub

    Private Sub LayoutControls()
        If txtValue Is Nothing Then Return
        Dim factor = If(_DpiAware AndAlso IsHandleCreated, ControlExtensions.CalculateDpiFactor(Me), 1.0F)
        Dim height = txtValue.Height
        Dim left = 0
        Dim labelShown = _LabelVisible
        Dim label As Control = If(_LabelMode = NumericTextboxLabelMode.OnSet OrElse (_LabelMode = NumericTextboxLabelMode.None AndAlso (Not _ReadOnly OrElse DataBindings("LabelChecked") IsNot Nothing)), CType(chkLabel, Control), lblLabel)
        lblLabel.Visible = labelShown AndAlso label Is lblLabel
        chkLabel.Visible = labelShown AndAlso label Is chkLabel
        If labelShown Then
            label.SetBounds(0, 0, CInt(_LabelWidth * factor), height)
            left = label.Right
        End If
        txtValue.Visible = _ValueVisible
        If _ValueVisible Then
            txtValue.SetBounds(left, 0, CInt(_ValueWidth * factor), height)
            left = txtValue.Right
        End If
        lblUnits.Visible = _UnitsVisible
        If _UnitsVisible Then
            Dim width = If(_UnitsWidth > 0, CInt(_UnitsWidth * factor), TextRenderer.MeasureText(lblUnits.Text, lblUnits.Font).Width + 4)
            lblUnits.SetBounds(left + 2, 0, width, height)
        End If
    End Sub
#End Region

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            tmrUpdate.Dispose()
            tipLabel.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class

''' <summary>
''' A ValrefenNumericTextbox on a tool strip or menu.
''' </summary>
Public Class ValrefenToolStripNumericTextbox
    Inherits ToolStripControlHost

    Public Sub New()
        MyBase.New(New ValrefenNumericTextbox())
        ' The designers also place the box by Location; the item keeps it within its bounds.
        AddHandler Control.LocationChanged, Sub() OnHostedControlResize(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnOwnerChanged(e As EventArgs)
        MyBase.OnOwnerChanged(e)
        If TypeOf Owner Is ToolStripDropDown Then AddHandler DirectCast(Owner, ToolStripDropDown).Closed, Sub() Textbox.CommitHosted()
    End Sub

    ''' <summary>
    ''' The box takes its own keys: Mono's item would take Return as a click of the item, whose
    ''' cancelled close (the viewer keeps its drop-downs open on item clicks) still drops the
    ''' drop-down's keyboard capture, so it stays open past outside clicks and Escape.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        Return False
    End Function

    Public ReadOnly Property Textbox As ValrefenNumericTextbox
        Get
            Return DirectCast(Control, ValrefenNumericTextbox)
        End Get
    End Property
End Class
