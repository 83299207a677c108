''' <summary>
''' A base window that remembers its size, position and window state through a typed settings
''' provider and opens a help topic on F1. Assigning FormSettingsProviderInfo builds the provider
''' and loads settings, Load reloads them and repositions the form, and FormClosing moves focus to
''' the accept button before capturing bounds and saving. The position properties read and write
''' FormSettings.PositionSettings, so saving and restoring depend on FormSettings being loaded.
''' </summary>
Friend Class ValrefenForm : End Class

Public Class ValrefenForm(Of TFormSettings As {IFormGeneralSettings, New})
    Inherits Form
    Implements IShowHelp


    Protected Property FormSettingsProviderInfo() As ValrefenSettingsProviderInfo
        Get
            Return _FormSettingsProviderInfo
        End Get
        Set(ByVal value As ValrefenSettingsProviderInfo)
            _FormSettingsProviderInfo = value
            ' Assigning Nothing stores it but keeps the previous provider and settings unchanged.
            If Not _FormSettingsProviderInfo Is Nothing Then
                FormSettingsProvider = New ValrefenSettingsProvider(Of TFormSettings)(_FormSettingsProviderInfo)
                FormSettings = FormSettingsProvider.Load()
            End If
        End Set
    End Property
    Private _FormSettingsProviderInfo As ValrefenSettingsProviderInfo
    Protected Property FormSettingsProvider As ValrefenSettingsProvider(Of TFormSettings)
    Protected Property FormSettings As TFormSettings


#Region " Constructors / Initialize "
    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub

    Public Sub New(ByVal info As ValrefenSettingsProviderInfo)
        MyBase.New()
        ' Assigned before Initialize so that settings exist by the time the Load handler checks
        ' FormSettings.
        Me.FormSettingsProviderInfo = info
        Initialize()
    End Sub

    Public Sub New(ByVal help As ValrefenHelpTopicProvider)
        MyBase.New()
        FormHelpTopicProvider = help
        Initialize()
    End Sub

    Public Sub New(ByVal info As ValrefenSettingsProviderInfo, ByVal help As ValrefenHelpTopicProvider)
        MyBase.New()
        Me.FormSettingsProviderInfo = info
        FormHelpTopicProvider = help
        Initialize()
    End Sub

    Private Sub Initialize()
        ' CenterParent is only the default, and Reposition switches to Manual when saved bounds
        ' are usable. KeyPreview lets the form see F1 before any focused child control does.
        StartPosition = FormStartPosition.CenterParent
        KeyPreview = True
    End Sub
#End Region


#Region " Form Load / Form Close "
    Private Sub ValrefenForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When provider info was given, settings are loaded twice: once by the property setter and
        ' again here.
        If FormSettings IsNot Nothing Then LoadSettings()
    End Sub

    Private Sub ValrefenForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Focus moves to the accept button only when closing with OK, so the control that had
        ' focus leaves it before anything is saved.
        ValidateControls()
        If FormSettings IsNot Nothing Then SaveSettings()
    End Sub
#End Region

#Region "Validation"
    Private Sub ValidateControls()
        Dim b As Button = TryCast(AcceptButton, Button)
        If Not b Is Nothing Then
            If Me.DialogResult = DialogResult.OK Then
                b.Focus()
            End If
        End If
    End Sub
#End Region


#Region " Help "
    Protected Property FormHelpTopicProvider As ValrefenHelpTopicProvider

    Protected Sub ShowHelp() Implements IShowHelp.ShowHelp
        Try
            ' Errors from the provider are caught here, but the F1 handler calls ShowHelp directly
            ' without this catch.
            If FormHelpTopicProvider IsNot Nothing Then FormHelpTopicProvider.ShowHelp()
        Catch ex As Exception
            ex.ShowException("Could not show help topic:  " & Text)
        End Try
    End Sub

    Private Sub ValrefenForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then
            ' Only plain F1 opens help, so Shift+F1 or Ctrl+F1 do nothing here.
            If e.Modifiers = Keys.None Then
                If FormHelpTopicProvider IsNot Nothing Then FormHelpTopicProvider.ShowHelp()
            End If
        End If
    End Sub
#End Region


#Region " Save / Load Settings "
    Private Sub LoadSettings()
        Try
            FormSettings = FormSettingsProvider.Load()
            Reposition()
        Catch ex As Exception
            ex.ShowException("Error loading form settings:  " & Name)
        End Try
    End Sub

    Public Sub SaveSettings()
        Try
            If AllowRememberFormPosition Then
                ' A minimized form stores Restore as False, so on the next load Reposition leaves
                ' the default placement.
                RestoreSetting = WindowState <> FormWindowState.Minimized
                WindowStateSetting = WindowState
                If WindowState = FormWindowState.Maximized Then
                    ' While maximized, RestoreBounds holds the normal-size bounds, so the form can
                    ' later return to that size.
                    PositionSetting = RestoreBounds
                Else
                    PositionSetting = DesktopBounds
                End If
            End If
            ' Settings are saved even when position remembering is off.
            FormSettingsProvider.Save(FormSettings)
        Catch ex As Exception
            ex.ShowException("Error saving form settings:  " & Name)
        End Try
    End Sub
#End Region


#Region " Reposition "
    Private Sub Reposition()
        Dim workingArea As Rectangle = Screen.FromControl(Me).WorkingArea

        ' Shrinks the form to the working area of its screen before any saved bounds are applied.
        If Height > workingArea.Height Then Height = workingArea.Height
        If Width > workingArea.Width Then Width = workingArea.Width

        If AllowRememberFormPosition Then
            ' Example: saved bounds of 800x600 with a MinimumSize of 1024x600 fail the width
            ' check, so the default placement stays.
            If RestoreSetting AndAlso (WindowStateSetting = FormWindowState.Maximized OrElse IsCompletelyWithinDesktopBounds(PositionSetting)) AndAlso
                PositionSetting.Height >= MinimumSize.Height AndAlso PositionSetting.Width >= MinimumSize.Width Then
                ' Manual is needed, or CenterParent would override the DesktopBounds set next.
                StartPosition = FormStartPosition.Manual
                DesktopBounds = PositionSetting
                WindowState = WindowStateSetting
            End If
        End If
    End Sub
#End Region

#Region " Utilities "
    Public Shared Function IsCompletelyWithinDesktopBounds(position As Rectangle) As Boolean
        Dim area As Integer

        ' A rectangle with no area returns False, which also keeps the division below from
        ' dividing by zero.
        If position.Width * position.Height = 0 Then Return False

        For Each sc As Screen In Screen.AllScreens
            If sc.WorkingArea.IntersectsWith(position) Then
                Dim r As Rectangle = Rectangle.Intersect(sc.WorkingArea, position)
                area += r.Width * r.Height
            End If
        Next sc

        ' Covered area is summed across screens, so a 100x100 rectangle split 60/40 over two
        ' screens gives 6000+4000 = 10000 and a ratio of 1, while 5000 visible pixels give 0.5 and
        ' False.
        Return area / (position.Width * position.Height) = 1
    End Function
#End Region

#Region " Settings "
    ''' <summary>
    ''' When False, SaveSettings skips capturing bounds and Reposition skips restoring them.
    ''' </summary>
    Protected Property AllowRememberFormPosition As Boolean = True


    ' Form Position
    Protected Property RestoreSetting As Boolean
        Get
            ' These pass straight through to FormSettings.PositionSettings, so they are used only
            ' while FormSettings is loaded.
            Return FormSettings.PositionSettings.Restore
        End Get
        Set(value As Boolean)
            FormSettings.PositionSettings.Restore = value
        End Set
    End Property

    Protected Property PositionSetting As Rectangle
        Get
            Return FormSettings.PositionSettings.Position
        End Get
        Set(value As Rectangle)
            FormSettings.PositionSettings.Position = value
        End Set
    End Property

    Protected Property WindowStateSetting As FormWindowState
        Get
            Return FormSettings.PositionSettings.WindowState
        End Get
        Set(value As FormWindowState)
            FormSettings.PositionSettings.WindowState = value
        End Set
    End Property
#End Region
End Class
