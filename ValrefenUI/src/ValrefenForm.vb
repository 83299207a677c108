Imports Valrefen.Core
Imports Valrefen.Utilities.ExceptionExtensions
Imports GeneralFormSettings = Valrefen.Utilities.GeneralFormSettings
Imports IFormGeneralSettings = Valrefen.Utilities.IFormGeneralSettings

''' <summary>
''' The base of the program's forms: it remembers its position through a settings provider,
''' shows its help topic on F1 or its help button, and scales and localizes itself when it loads.
''' </summary>
Public Class ValrefenForm
    Inherits Form
    Implements Valrefen.Utilities.IShowHelp

    ''' <summary>
    ''' Backing field of FormSettingsProviderInfo, whose setter also rebuilds FormSettingsProvider.
    ''' </summary>
    Private _FormSettingsProviderInfo As ValrefenSettingsProviderInfo
    ''' <summary>
    ''' Held as Object and called late-bound (Load, Save) because its generic type argument is
    ''' chosen at run time from FormSettingsType.
    ''' </summary>
    Private FormSettingsProvider As Object

#Region " Constructors "
    ''' <summary>
    ''' Every other constructor chains here, so each form centres on its parent and sees keys before
    ''' its controls, which OnKeyDown needs for F1.
    ''' </summary>
    Public Sub New()
        StartPosition = FormStartPosition.CenterParent
        KeyPreview = True
    End Sub

    Public Sub New(info As ValrefenSettingsProviderInfo)
        Me.New()
        FormSettingsProviderInfo = info
    End Sub

    Public Sub New(help As ValrefenHelpTopicProvider)
        Me.New()
        FormHelpTopicProvider = help
    End Sub

    ''' <summary>
    ''' Setting FormSettingsProviderInfo creates the provider and loads settings at once, so
    ''' FormSettingsType is read during construction, before a derived class's constructor body has
    ''' run.
    ''' </summary>
    Public Sub New(info As ValrefenSettingsProviderInfo, help As ValrefenHelpTopicProvider)
        Me.New()
        FormSettingsProviderInfo = info
        FormHelpTopicProvider = help
    End Sub
#End Region

#Region " Settings "
    ''' <summary>
    ''' Where the form's settings are kept. Setting it loads them.
    ''' </summary>
    Public Property FormSettingsProviderInfo As ValrefenSettingsProviderInfo
        Get
            Return _FormSettingsProviderInfo
        End Get
        Set(value As ValrefenSettingsProviderInfo)
            _FormSettingsProviderInfo = value
            ' Cleared first so a Nothing info leaves no provider, and LoadSettings and
            ' SaveSettings then return at once; FormSettings keeps whatever it last held.
            FormSettingsProvider = Nothing
            If value IsNot Nothing Then
                ' Builds ValrefenSettingsProvider(Of T) with T = FormSettingsType and the info as
                ' its argument; the default gives ValrefenSettingsProvider(Of
                ' GeneralFormSettings). No Try here, so a failing Load leaves the setter by
                ' exception, unlike LoadSettings.
                FormSettingsProvider = Activator.CreateInstance(GetType(ValrefenSettingsProvider(Of )).MakeGenericType(FormSettingsType), value)
                FormSettings = FormSettingsProvider.Load()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The type of FormSettings; a form with settings of its own derives them from
    ''' GeneralFormSettings, which holds the form's position.
    ''' </summary>
    Protected Overridable ReadOnly Property FormSettingsType As Type
        Get
            Return GetType(GeneralFormSettings)
        End Get
    End Property

    Protected Property FormSettings As Object

    ''' <summary>
    ''' Overriding this to False stops both saving and restoring the position; the form's other
    ''' settings are still saved.
    ''' </summary>
    Protected Overridable Property AllowRememberFormPosition As Boolean = True

    ''' <summary>
    ''' Reloads the settings and puts the form where they say it was.
    ''' </summary>
    Public Sub LoadSettings()
        If FormSettingsProvider Is Nothing Then Return
        Try
            FormSettings = FormSettingsProvider.Load()
            ' If Load throws, FormSettings is not replaced and the error is shown rather than
            ' thrown.
            Reposition()
        Catch ex As Exception
            ex.ShowException("Error loading form settings:  " & Name)
        End Try
    End Sub

    Private Sub SaveSettings()
        If FormSettingsProvider Is Nothing Then Return
        Try
            Dim position = TryCast(FormSettings, IFormGeneralSettings)
            If AllowRememberFormPosition AndAlso position IsNot Nothing Then
                ' A form closed minimized is not restored next time; a maximized one saves
                ' RestoreBounds so its normal size survives for when it is un-maximized.
                position.PositionSettings.Restore = WindowState <> FormWindowState.Minimized
                position.PositionSettings.WindowState = WindowState
                position.PositionSettings.Position = If(WindowState = FormWindowState.Maximized, RestoreBounds, DesktopBounds)
            End If
            FormSettingsProvider.Save(FormSettings)
        Catch ex As Exception
            ex.ShowException("Error saving form settings:  " & Name)
        End Try
    End Sub

    Private Sub Reposition()
        ' The form is shrunk to the working area of its screen before any saved position applies;
        ' e.g. a height of 1200 on a 1040-high working area becomes 1040.
        Dim workingArea = Screen.FromControl(Me).WorkingArea
        If Height > workingArea.Height Then Height = workingArea.Height
        If Width > workingArea.Width Then Width = workingArea.Width

        Dim position = TryCast(FormSettings, IFormGeneralSettings)
        If Not AllowRememberFormPosition OrElse position Is Nothing Then Return
        With position.PositionSettings
            ' A saved position is used only if Restore is set, the window was maximized or its
            ' rectangle lies wholly on the desktop, and it is at least MinimumSize; otherwise the
            ' constructor's CenterParent stays.
            If .Restore AndAlso (.WindowState = FormWindowState.Maximized OrElse Valrefen.Utilities.ValrefenForm(Of GeneralFormSettings).IsCompletelyWithinDesktopBounds(.Position)) AndAlso
                .Position.Height >= MinimumSize.Height AndAlso .Position.Width >= MinimumSize.Width Then
                ' Without Manual the form would centre on its parent and ignore DesktopBounds.
                StartPosition = FormStartPosition.Manual
                DesktopBounds = .Position
                WindowState = .WindowState
            End If
        End With
    End Sub
#End Region

#Region " Load / Close "
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' LoadForm runs before the base raises Load, so Load handlers see the form already scaled,
        ' localized and placed.
        LoadForm()
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Runs as the form loads: scales and localizes it, and restores its position.
    ''' </summary>
    Public Overridable Sub LoadForm()
        ScaleToDpi()
        Localize()
        If FormSettings IsNot Nothing Then Reposition()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' On OK the focus moves to the accept button, so the control being edited is left and
        ' validated before settings are saved and the form closes.
        If DialogResult = DialogResult.OK Then TryCast(AcceptButton, Button)?.Focus()
        ' Settings are saved on every close, OK or not.
        SaveSettings()
        MyBase.OnFormClosing(e)
    End Sub
#End Region

#Region " DPI / Localization "
    ''' <summary>
    ''' The ratio of the screen's resolution to 96 dpi.
    ''' </summary>
    Public ReadOnly Property DpiFactor As Single
        Get
            Return ControlExtensions.CalculateDpiFactor(Me)
        End Get
    End Property

    ''' <summary>
    ''' The controls whose tool strips ScaleToDpi scales; Nothing for none.
    ''' </summary>
    Public Overridable ReadOnly Property AutoScaleControls As IEnumerable(Of Control)
        Get
            ' By default the direct child controls; an override returning Nothing turns scaling
            ' off.
            Return Controls.Cast(Of Control)()
        End Get
    End Property

    Public Overridable Sub ScaleToDpi()
        Dim factor = DpiFactor
        ' At 96 dpi the factor is 1 and nothing is scaled.
        If AutoScaleControls Is Nothing OrElse factor = 1.0F Then Return
        For Each control In AutoScaleControls
            ControlExtensions.ScaleToDpi(control, factor)
        Next
    End Sub

    Public Overridable Sub Localize()
        Text = Text.LocalizeOrDefault()
        Controls.Cast(Of Control)().Localize()
    End Sub
#End Region

#Region " Help "
    Public Property FormHelpTopicProvider As ValrefenHelpTopicProvider

    Private Sub ShowHelp() Implements Valrefen.Utilities.IShowHelp.ShowHelp
        Try
            ' With no provider F1 does nothing; a failure to show the topic is reported, not
            ' thrown.
            FormHelpTopicProvider?.ShowHelp()
        Catch ex As Exception
            ex.ShowException("Could not show help topic:  " & Text)
        End Try
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' Only unmodified F1 opens help; KeyPreview lets the form see it whichever control has the
        ' focus.
        If e.KeyCode = Keys.F1 AndAlso e.Modifiers = Keys.None Then ShowHelp()
        MyBase.OnKeyDown(e)
    End Sub
#End Region
End Class
