' Builds and runs a colour chooser dialog. The constructors first let the designer create the
' controls. They then pick a mode, falling back to Standard when no colour-list file path is
' given, and open or close the favorites pane from the saved width. Next they set the initial
' Color, which adds it to the recent list, and finally call InitializeForm. InitializeForm hides
' the palette panels, measures the picker panels and hands them to a new ColorWheel together with
' the shared RGB field, then refreshes every display from RGB. The Color getter reads the wheel,
' while the setter rebuilds the whole form through InitializeForm once a wheel exists.
Partial Public Class ColorChooserForm
    Inherits Valrefen.Utilities.ValrefenForm(Of ColorChooserFormSettings)

    'Variables:

    'Object Variables
    Private WithEvents myColorWheel As ColorWheel
    Private changeType As ColorChooserChangeMode = ColorChooserChangeMode.None
    Private mouseState As ColorChooserMouseState = ColorChooserMouseState.MouseUp

    ''' <summary>
    ''' The colour handed to the ColorWheel and to every Update call in InitializeForm. The Color
    ''' setter replaces this field, so it must be set before InitializeForm runs for the wheel to
    ''' start from it.
    ''' </summary>
    Private RGB As New Valrefen.Utilities.ValrefenColor '(Red, Green, Blue) (each between 0 and 255 inclusive) + Hue, Saturation, and Luminance

    Public Property TransmittanceIsLocked As Boolean

    ''' <summary>
    ''' Each recent colour is appended by the Color setter, and the Contains check skips entries
    ''' already present. MaxSizeOfRecentList is not enforced anywhere in this class.
    ''' </summary>
    Private recentList As New List(Of Valrefen.Utilities.ValrefenColor)
    Private favoritesList As New List(Of Valrefen.Utilities.ValrefenColor)
    Private commonList As New List(Of Valrefen.Utilities.ValrefenColor)
    ''' <summary>
    ''' A value of -1 means no row is selected in the matching list. The same holds for the five
    ''' fields that follow.
    ''' </summary>
    Private selectedRecentRow As Integer = -1
    Private selectedFavoritesRow As Integer = -1
    Private selectedCommonRow As Integer = -1
    Private selectedRecentSRERow As Integer = -1
    Private selectedFavoritesSRERow As Integer = -1
    Private selectedCommonSRERow As Integer = -1

    Public Property Transmittance As Decimal = 0   'SRE value betwen 0 and 100 (inclusive) (increments of .1)

    Property MaxSizeOfRecentList As Integer = 20

    'Properties:

    Public Property Color As Valrefen.Utilities.ValrefenColor
        Get
            ' Before InitializeForm creates the wheel there is no current colour, so a new black
            ' ValrefenColor(0, 0) is returned; after that the getter reads the wheel, not the RGB
            ' field the setter writes.
            If Me.myColorWheel Is Nothing Then
                Return New Valrefen.Utilities.ValrefenColor(0, 0)
            Else
                Return myColorWheel.currentColor
            End If
        End Get
        Set(value As Valrefen.Utilities.ValrefenColor)
            ' A new ValrefenColor is built from value rather than keeping the caller's reference.
            ' The wheel is given RGB when InitializeForm runs, so values set before that seed the
            ' wheel, and once the wheel exists it is rebuilt from the new value below.
            Me.RGB = New Valrefen.Utilities.ValrefenColor(value)
            ' A separate ValrefenColor is built from RGB for the list instead of adding the RGB
            ' field object itself.
            If Me.recentList IsNot Nothing AndAlso Me.recentList.Contains(Me.RGB) = False Then
                Me.recentList.Add(New Valrefen.Utilities.ValrefenColor(Me.RGB))
            End If
            ' This rebuild creates a fresh ColorWheel, so setting Color after construction re-runs
            ' every initialisation step.
            If Me.myColorWheel IsNot Nothing Then InitializeForm()
        End Set
    End Property

    Public Property CurrentColorChooserMode() As ColorChooserMode
        Get
            Return _currentColorChooserMode
        End Get
        Set(value As ColorChooserMode)
            _currentColorChooserMode = value
        End Set
    End Property

    Public Property OpenFavorites As Boolean
        Get
            Return _openFavorites
        End Get
        Set(ByVal value As Boolean)
            ' The value is stored even when ShowFavorites is False, but in that case the pane
            ' stays hidden and the width stays at MinFormWidth whatever the value.
            _openFavorites = value
            If ShowFavorites Then
                If value = True Then
                    ' For example, setting True widens the form to MaxFormWidth, shows the tab
                    ' control and changes the link text so the next click collapses it. The link
                    ' is put back at the same fixed point in both branches.
                    Me.lnklblTabs.Text = "<< Less"
                    Me.TabControlSRE.Visible = True
                    Me.Width = MaxFormWidth
                Else
                    Me.lnklblTabs.Text = "More >>"
                    Me.TabControlSRE.Visible = False
                    Me.Width = MinFormWidth
                End If
                Me.lnklblTabs.Location = New Point(533, 10)
            Else
                Me.TabControlSRE.Visible = False
                Me.Width = MinFormWidth
            End If
        End Set
    End Property

    ''' <summary>
    ''' The parameterless constructor has no list paths and no settings or help info. It always uses
    ''' Standard mode and never loads favorites, and the wheel starts from the default RGB field.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' These style flags make the form paint itself double-buffered, which avoids flicker while
        ' the wheel and panels redraw.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        Me.UpdateStyles()

        SetColorChooserMode(ColorChooserMode.Standard)
        InitializeForm()
    End Sub

    'Sub New() is Called from elsewhere and initializes the Color Chooser Mode (Standard vs SRE) and save file path
    Public Sub New(ByVal mode As ColorChooserMode, initialColor As Utilities.ValrefenColor, RecentColorFilename As String, FavoritesColorFilename As String, CommonColorFilename As String, info As Utilities.ValrefenSettingsProviderInfo, help As Utilities.ValrefenHelpTopicProvider)
        ' Setting up all three paths must happen before VerifyFavoriteFiles, because that check
        ' reads them to decide whether the requested mode can be kept.
        MyBase.New(info, help)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.recentColorsPath = RecentColorFilename
        Me.favoriteColorsPath = FavoritesColorFilename
        Me.commonColorsPath = CommonColorFilename

        ' Any single non-Nothing path is enough to keep the requested mode. Only when all three
        ' are Nothing is the mode forced to Standard.
        If VerifyFavoriteFiles() = False Then mode = ColorChooserMode.Standard
        SetColorChooserMode(mode)

        If ShowFavorites Then
            ' The pane reopens only if the saved width equals MaxFormWidth exactly, so any other
            ' saved width starts it collapsed.
            If Me.PositionSetting.Width = MaxFormWidth Then
                OpenFavorites = True
            Else
                OpenFavorites = False
            End If
            LoadFavorites()
        End If

        ' A Nothing initial colour becomes black, so the Description check below never reads a
        ' null object.
        If initialColor Is Nothing Then initialColor = New Valrefen.Utilities.ValrefenColor(0, 0)
        ' The wheel does not exist yet at this point, so the setter only stores RGB and records
        ' the colour as recent. InitializeForm then runs once, at the end of the constructor.
        Color = initialColor
        ' Any non-Nothing Description sets staticDescription, which is passed on to the
        ' ColorWheel.
        If initialColor.Description Is Nothing = False Then staticDescription = True

        InitializeForm()
    End Sub


    'Initializes the form window operations (Saturated Color Warning, etc.)

    Private Sub InitializeForm()
        'Location, Size, Visibility, and Enabled States

        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        Me.UpdateStyles()

        SetWindowSize()

        ' Standard mode moves three panels to fixed points before their bounds are measured below,
        ' so the wheel is built from the moved positions.
        If Me.CurrentColorChooserMode = ColorChooserMode.Standard Then
            Me.pnlColorWheel.Location = New Point(14, 80)
            Me.pnlGrayScale.Location = New Point(78, 117)
            Me.pnlSatLum.Location = New Point(200, 42)
        End If

        ' Each panel is hidden here and then passed to the ColorWheel constructor.
        Me.pnlSelectedColor.Visible = False
        Me.pnlSatLum.Visible = False
        Me.pnlColorWheel.Visible = False
        Me.pnlPreviousColor.Visible = False
        Me.pnlIancHigh.Visible = False
        Me.pnlIancLow.Visible = False
        Me.pnlIancLowMid.Visible = False
        Me.pnlIancMidHigh.Visible = False
        Me.pnlIancTypical.Visible = False
        Me.pnlIapcHigh.Visible = False
        Me.pnlIapcLow.Visible = False
        Me.pnlIapcLowMid.Visible = False
        Me.pnlIapcMidHigh.Visible = False
        Me.pnlIapcTypical.Visible = False
        Me.pnlColorPalette1.Visible = False
        Me.pnlColorPalette2.Visible = False
        Me.pnlColorPalette3.Visible = False
        Me.pnlColorPalette4.Visible = False
        Me.pnlColorPalette5.Visible = False
        Me.pnlColorPalette6.Visible = False
        Me.pnlColorPalette7.Visible = False
        Me.pnlColorPalette8.Visible = False
        Me.pnlColorPalette9.Visible = False
        Me.pnlGreyScalePalette1.Visible = False
        Me.pnlGreyScalePalette2.Visible = False
        Me.pnlGreyScalePalette3.Visible = False
        Me.pnlGreyScalePalette4.Visible = False
        Me.pnlGreyScalePalette5.Visible = False
        Me.pnlGreyScalePalette6.Visible = False
        Me.pnlGreyScalePalette7.Visible = False
        Me.pnlGreyScalePalette8.Visible = False
        Me.pnlGreyScalePalette9.Visible = False
        Me.pnlReflectance.Visible = False

        'Initializes the color space picker (color wheel, grayscape, saturation/luminance panel)
        Dim ColorWheelBounds As New Rectangle(pnlColorWheel.Location, pnlColorWheel.Size)
        ' Each rectangle is built from a control's Location and Size, which are relative to that
        ' control's parent container.
        Dim GrayScaleBounds As New Rectangle(pnlGrayScale.Location, pnlGrayScale.Size)
        Dim SatLumBounds As New Rectangle(pnlSatLum.Location, pnlSatLum.Size)
        Dim ReflectanceBounds As New Rectangle(pnlReflectance.Location, pnlReflectance.Size)
        Dim picHueBounds As New Rectangle(picHue.Location, picHue.Size)
        Dim picSaturationBounds As New Rectangle(picSaturation.Location, picSaturation.Size)
        Dim picLuminanceBounds As New Rectangle(picLuminance.Location, picLuminance.Size)
        ' A new ColorWheel replaces any previous one each time this method runs. Because the field
        ' is declared WithEvents, its event handlers attach to the new instance.
        Me.myColorWheel = New ColorWheel(ColorWheelBounds, GrayScaleBounds, SatLumBounds, pnlSelectedColor, pnlPreviousColor, pnlIancLow, pnlIancLowMid, pnlIancTypical, _
                                        pnlIancMidHigh, pnlIancHigh, pnlIapcLow, pnlIapcLowMid, pnlIapcTypical, pnlIapcMidHigh, pnlIapcHigh, pnlColorPalette1, pnlColorPalette2, _
                                        pnlColorPalette3, pnlColorPalette4, pnlColorPalette5, pnlColorPalette6, pnlColorPalette7, _
                                        pnlColorPalette8, pnlColorPalette9, pnlGreyScalePalette1, pnlGreyScalePalette2, pnlGreyScalePalette3, pnlGreyScalePalette4, pnlGreyScalePalette5, _
                                        pnlGreyScalePalette6, pnlGreyScalePalette7, pnlGreyScalePalette8, pnlGreyScalePalette9, ReflectanceBounds, lblHue, picHueBounds, lblSaturation, picSaturationBounds, _
                                        lblLuminance, picLuminanceBounds, Me.ReflectanceIsLocked, Me.TransmittanceIsLocked, trkReflectance, trkTransmittance, txtDescription, staticDescription, Me.CurrentColorChooserMode, RGB)

        ' All updates read the same RGB field that seeded the wheel, so the text and track
        ' controls start from the same colour.
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)

        ' The lock icon and the enabled state of the transmittance controls are only refreshed
        ' when reflectance is shown. Otherwise they keep their earlier state.
        If Me.ShowReflectance Then
            If Me.ReflectanceIsLocked Then
                picLockBox.Image = My.Resources.Locked
                ToggleSameReflectance(True)
            Else
                picLockBox.Image = My.Resources.Unlocked
                ToggleSameReflectance(False)
            End If

            If Me.TransmittanceIsLocked Then
                lblTransmittance.ForeColor = System.Drawing.Color.LightGray
                spnTransmittance.Enabled = False
            Else
                lblTransmittance.ForeColor = SystemColors.ControlText
                spnTransmittance.Enabled = True
            End If
        End If

        picWarningHighSaturation.Image = My.Resources.Warning_SaturatedColors
        ' For example, a SaturationByte of 230 shows the high-saturation warning and 219 hides it.
        If RGB.SaturationByte >= 220 Then
            picWarningHighSaturation.Visible = True
        Else
            picWarningHighSaturation.Visible = False
        End If
    End Sub

    Private Function VerifyFavoriteFiles() As Boolean
        ' Only Nothing counts as a missing path here, so an empty string still counts as a given
        ' file.
        If Me.recentColorsPath Is Nothing AndAlso Me.favoriteColorsPath Is Nothing AndAlso Me.commonColorsPath Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub ColorChooserForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The window size is applied again on Load, after the constructor has already called
        ' SetWindowSize through InitializeForm.
        SetWindowSize()
    End Sub
End Class
