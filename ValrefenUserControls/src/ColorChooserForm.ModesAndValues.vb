' Handles the colour chooser's modes and keeps its input controls in step with one shared colour,
' RGB. SetColorChooserMode sets the Show* flags, the caption and the history tabs, then sets
' control visibility and window size; the input handlers and the Update* methods read those flags
' afterwards. Each edit of a spinner, trackbar or the wheel changes RGB, copies it back into the
' other spinners while isInUpdate is raised, records the kind of change in changeType and
' invalidates the form. The Paint handler then uses changeType to pick which Draw call goes to
' myColorWheel. OK stores RGB as Color and adds it to the recent list, Cancel takes the wheel's
' last colour, and both hide the form.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports System.Xml.Serialization.XmlElementAttribute
Imports System.IO
Imports DevExpress
Imports Valrefen.Utilities
Imports System.Drawing
Imports DevExpress.Utils

#End Region

Partial Public Class ColorChooserForm
    Inherits ValrefenForm(Of ColorChooserFormSettings)

#Region "public routines"

    ''' <summary>
    ''' Switches the form to a mode: the Show* flags and caption come from the mode, the available
    ''' history tabs come from the list paths, and the flags then drive control visibility and
    ''' window size. A mode outside these five cases leaves every flag as it was before.
    ''' </summary>
    Private Sub SetColorChooserMode(ByVal mode As ColorChooserMode)

        CurrentColorChooserMode = mode
        Select Case mode
            Case ColorChooserMode.Standard
                ShowReflectance = False
                ShowSRE = False
                ShowTransparency = False
                ShowFavorites = False
                ShowColorPalette = True
                Me.Text = "Select Color"
            Case ColorChooserMode.StandardWithFavorites
                ShowReflectance = False
                ShowSRE = False
                ShowTransparency = False
                ShowFavorites = True
                ShowColorPalette = True
                Me.Text = "Select Color"
            Case ColorChooserMode.Reflectance
                ShowReflectance = True
                ShowSRE = False
                ShowTransparency = False
                ShowFavorites = True
                ShowColorPalette = False
                Me.Text = "Select Color / Reflectance"
            Case ColorChooserMode.SpectralRadiantEmittance
                ShowReflectance = False
                ShowSRE = True
                ShowTransparency = False
                ShowFavorites = True
                ShowColorPalette = False
                Me.Text = "Select Color / Spectral Radiant Emittance"
                ' SRE and Transparency modes share one spinner and one set of SRE tab grids. These
                ' captions rename that shared label and column, and Transparency mode below gives
                ' the same controls the caption "Transmittance".
                lblSRE.Text = "Spectral Radiant Emittance (SRE)"
                RecentViewSRE.Columns.ColumnByName("colRecentSREReflectance").Caption = "SRE"
                FavoritesViewSRE.Columns.ColumnByName("colFavoritesSREReflectance").Caption = "SRE"
                CommonViewSRE.Columns.ColumnByName("colCommonSREReflectance").Caption = "SRE"
            Case ColorChooserMode.Transparency
                ShowReflectance = False
                ShowSRE = False
                ShowTransparency = True
                ShowFavorites = True
                ShowColorPalette = False
                Me.Text = "Select Color / Transmittance"
                lblSRE.Text = "Transmittance"
                RecentViewSRE.Columns.ColumnByName("colRecentSREReflectance").Caption = "Transmittance"
                FavoritesViewSRE.Columns.ColumnByName("colFavoritesSREReflectance").Caption = "Transmittance"
                CommonViewSRE.Columns.ColumnByName("colCommonSREReflectance").Caption = "Transmittance"
        End Select

        ' The tabs are cleared first so that a mode without favourites ends with none of them. A
        ' recent or favourite tab needs only its path to be set, but the common tab also needs its
        ' file to exist on disk.
        ShowRecentTab = False
        ShowFavoritesTab = False
        ShowCommonTab = False
        If ShowFavorites Then

            If recentColorsPath IsNot Nothing Then
                ShowRecentTab = True
            End If

            If favoriteColorsPath IsNot Nothing Then
                ShowFavoritesTab = True
            End If

            If commonColorsPath IsNot Nothing AndAlso File.Exists(commonColorsPath) Then
                ShowCommonTab = True
            End If

            ' Favourites are turned off when no tab survives, even if the mode asked for them. For
            ' example, Reflectance mode with all three paths Nothing ends with ShowFavorites
            ' False.
            ShowFavorites = If(ShowRecentTab OrElse ShowFavoritesTab OrElse ShowCommonTab, True, False)
        End If

        'Set visibility of form elements
        SetReflectanceFormElements(ShowReflectance)

        ' SetReflectanceFormElements has just hidden the SRE spinner and the Ianc/Iapc panels and
        ' labels it shares with SRE, so this call must follow it to show them again. It passes
        ' whichever of the two flags the mode set to True.
        If CurrentColorChooserMode = ColorChooserMode.SpectralRadiantEmittance Then
            SetSREFormElements(ShowSRE)
        ElseIf CurrentColorChooserMode = ColorChooserMode.Transparency Then
            SetSREFormElements(ShowTransparency)
        End If

        ' SetWindowSize runs last and replaces the size set by SetFavoritesFormElements for the
        ' modes it lists. Transparency mode has no case there, so it keeps the size chosen here.
        SetFavoritesFormElements(ShowFavorites)
        SetStandardFormElements(ShowColorPalette)
        SetWindowSize()

    End Sub

    ''' <summary>
    ''' The same-reflectance label and the lock box are hidden whatever setOn is, and so are the SRE
    ''' spinner and its label. ToggleSameReflectance shows that label again later, and
    ''' SetSREFormElements shows the SRE controls.
    ''' </summary>
    Private Sub SetReflectanceFormElements(ByVal setOn As Boolean)

        lblReflectance.Visible = setOn
        lblTransmittance.Visible = setOn
        lblSameReflectance.Visible = False
        picLockBox.Visible = False

        spnReflectance.Visible = setOn
        spnTransmittance.Visible = setOn
        trkReflectance.Visible = setOn
        pnlReflectance.Visible = setOn
        trkTransmittance.Visible = setOn

        lblSRE.Visible = False
        spnSRE.Visible = False

        Label8.Visible = setOn
        Label9.Visible = setOn
        Label10.Visible = setOn
        Label12.Visible = setOn
        Label15.Visible = setOn
        pnlIancHigh.Visible = setOn
        pnlIancMidHigh.Visible = setOn
        pnlIancTypical.Visible = setOn
        pnlIancLowMid.Visible = setOn
        pnlIancLow.Visible = setOn
        pnlIapcHigh.Visible = setOn
        pnlIapcMidHigh.Visible = setOn
        pnlIapcTypical.Visible = setOn
        pnlIapcLowMid.Visible = setOn
        pnlIapcLow.Visible = setOn

        ' Only makes the form taller. When the controls are hidden the height is left for later
        ' calls to set.
        If setOn Then
            Me.Height = MaxFormHeight
        End If

    End Sub

    ''' <summary>
    ''' Reflectance mode uses TabControlReflectance and SRE or transparency modes use TabControlSRE.
    ''' Any other mode with favourites also uses TabControlReflectance. The tab control in use has
    ''' its HSL/RGB readouts cleared and loses the pages that have no list, and the other tab
    ''' control is hidden.
    ''' </summary>
    Private Sub SetFavoritesFormElements(ByVal setOn As Boolean)

        lnklblTabs.Visible = setOn

        If ShowReflectance Then
            TabControlReflectance.Visible = setOn
            lblRecentHSL.Text = ""
            lblRecentRGB.Text = ""
            lblFavoritesHSL.Text = ""
            lblFavoritesRGB.Text = ""
            lblCommonHSL.Text = ""
            lblCommonRGB.Text = ""
            If Not ShowRecentTab Then
                ' A removed page leaves the tab control's Controls collection, and no code here
                ' adds it back if this runs again with other flags.
                TabControlReflectance.Controls.Remove(TabPageRecent)
            End If

            If Not ShowFavoritesTab Then
                TabControlReflectance.Controls.Remove(TabPageFavorites)
            End If

            If Not ShowCommonTab Then
                TabControlReflectance.Controls.Remove(TabPageCommon)
            End If

            TabControlSRE.Visible = False

        ElseIf ShowSRE OrElse ShowTransparency Then
            TabControlSRE.Visible = setOn
            lblRecentSREHSL.Text = ""
            lblRecentSRERGB.Text = ""
            lblFavoritesSREHSL.Text = ""
            lblFavoritesSRERGB.Text = ""
            lblCommonSREHSL.Text = ""
            lblCommonSRERGB.Text = ""
            If Not ShowRecentTab Then
                TabControlSRE.Controls.Remove(TabPageRecentSRE)
            End If

            If Not ShowFavoritesTab Then
                TabControlSRE.Controls.Remove(TabPageFavoritesSRE)
            End If

            If Not ShowCommonTab Then
                TabControlSRE.Controls.Remove(TabPageCommonSRE)
            End If

            TabControlReflectance.Visible = False
        ElseIf ShowFavorites Then
            TabControlReflectance.Visible = setOn
            lblRecentHSL.Text = ""
            lblRecentRGB.Text = ""
            lblFavoritesHSL.Text = ""
            lblFavoritesRGB.Text = ""
            lblCommonHSL.Text = ""
            lblCommonRGB.Text = ""
            If Not ShowRecentTab Then
                TabControlReflectance.Controls.Remove(TabPageRecent)
            End If

            If Not ShowFavoritesTab Then
                TabControlReflectance.Controls.Remove(TabPageFavorites)
            End If

            If Not ShowCommonTab Then
                TabControlReflectance.Controls.Remove(TabPageCommon)
            End If
            TabControlSRE.Visible = False

        End If

        ' Hiding favourites also clears OpenFavorites and shrinks the form to its minimum size.
        ' When favourites are shown, the height is the maximum and the width depends on
        ' OpenFavorites. For example, setOn True with OpenFavorites False gives MinFormWidth by
        ' MaxFormHeight.
        If Not setOn Then
            OpenFavorites = False
            Me.Width = MinFormWidth
            Me.Height = MinFormHeight
        Else
            Me.Height = MaxFormHeight
            If OpenFavorites Then
                Me.Width = MaxFormWidth
            Else
                Me.Width = MinFormWidth
            End If
        End If


    End Sub

    ''' <summary>
    ''' Serves both SRE and Transparency modes, since they share spnSRE. It shows the same Ianc/Iapc
    ''' panels and labels that the reflectance layout uses.
    ''' </summary>
    Private Sub SetSREFormElements(ByVal setOn As Boolean)

        lblSRE.Visible = setOn
        spnSRE.Visible = setOn

        Label8.Visible = setOn
        Label9.Visible = setOn
        Label10.Visible = setOn
        Label12.Visible = setOn
        Label15.Visible = setOn
        pnlIancHigh.Visible = setOn
        pnlIancMidHigh.Visible = setOn
        pnlIancTypical.Visible = setOn
        pnlIancLowMid.Visible = setOn
        pnlIancLow.Visible = setOn
        pnlIapcHigh.Visible = setOn
        pnlIapcMidHigh.Visible = setOn
        pnlIapcTypical.Visible = setOn
        pnlIapcLowMid.Visible = setOn
        pnlIapcLow.Visible = setOn

        If setOn Then
            Me.Height = MaxFormHeight
        End If

    End Sub

    ''' <summary>
    ''' The nine colour swatches and nine grey swatches are shown or hidden together.
    ''' UpdateColorPalette compares RGB against each of them.
    ''' </summary>
    Private Sub SetStandardFormElements(ByVal setOn As Boolean)
        pnlColorPalette1.Visible = setOn
        pnlColorPalette2.Visible = setOn
        pnlColorPalette3.Visible = setOn
        pnlColorPalette4.Visible = setOn
        pnlColorPalette5.Visible = setOn
        pnlColorPalette6.Visible = setOn
        pnlColorPalette7.Visible = setOn
        pnlColorPalette8.Visible = setOn
        pnlColorPalette9.Visible = setOn
        pnlGreyScalePalette1.Visible = setOn
        pnlGreyScalePalette2.Visible = setOn
        pnlGreyScalePalette3.Visible = setOn
        pnlGreyScalePalette4.Visible = setOn
        pnlGreyScalePalette5.Visible = setOn
        pnlGreyScalePalette6.Visible = setOn
        pnlGreyScalePalette7.Visible = setOn
        pnlGreyScalePalette8.Visible = setOn
        pnlGreyScalePalette9.Visible = setOn
    End Sub

    ''' <summary>
    ''' Overrides the earlier sizing for four of the modes. For example, in Reflectance mode with no
    ''' list paths, SetFavoritesFormElements(False) first sets the minimum width and height, and
    ''' then this sets the height back to MaxFormHeight with MinFormWidth.
    ''' </summary>
    Private Sub SetWindowSize()
        'set the window to the proper size
        Select Case CurrentColorChooserMode
            Case ColorChooserMode.Standard
                Me.Width = MinFormWidth
                Me.Height = MinFormHeight
            Case ColorChooserMode.StandardWithFavorites

                If OpenFavorites Then
                    Me.Width = MaxFormWidth
                Else
                    Me.Width = MinFormWidth
                End If

                Me.Height = MaxFormHeight

            Case ColorChooserMode.Reflectance
                If OpenFavorites Then
                    Me.Width = MaxFormWidth
                Else
                    Me.Width = MinFormWidth
                End If
                Me.Height = MaxFormHeight
            Case ColorChooserMode.SpectralRadiantEmittance
                If OpenFavorites Then
                    Me.Width = MaxFormWidth
                Else
                    Me.Width = MinFormWidth
                End If
                Me.Height = MaxFormHeight
        End Select

    End Sub

    ''' <summary>
    ''' Acts only in reflectance mode. In other modes the label stays hidden, as
    ''' SetReflectanceFormElements left it.
    ''' </summary>
    Private Sub ToggleSameReflectance(ByVal reflectanceIsLocked As Boolean)
        If ShowReflectance Then
            If reflectanceIsLocked Then
                lblSameReflectance.Visible = True
            Else
                lblSameReflectance.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hit-tests the pointer, in form coordinates, against the areas that pick a colour. Over one
    ''' of them it returns the hand cursor and sets dragingMouse to True, otherwise it returns the
    ''' default cursor and sets it to False. The mouse handlers and Paint rely on this side effect.
    ''' </summary>
    Private Function ChangeCursor(ByVal pt As Point) As Cursor
        Dim gp As New Drawing2D.GraphicsPath
        Dim hslRec As Rectangle
        Dim outerHslArea As Region
        Dim colorRec As Rectangle
        Dim colorRecArea As Region

        ' In Standard mode the three picking areas are moved to fixed positions on every call,
        ' before their rectangles are read, so the hit areas match the compact layout.
        If (Me.CurrentColorChooserMode = ColorChooserMode.Standard) Then
            Me.pnlColorWheel.Location = New Point(14, 80)
            Me.pnlGrayScale.Location = New Point(78, 117)
            Me.pnlSatLum.Location = New Point(200, 42)
        End If

        'Check outer HSL area

        hslRec = New Rectangle(pnlSatLum.Location, pnlSatLum.Size)
        ' The saturation/luminance box gets a 20-pixel margin on every side. For example, a
        ' 100×100 box at (200, 42) is hit anywhere from (180, 22) to (320, 162).
        gp.AddRectangle(New Rectangle(hslRec.Left - 20, hslRec.Top - 20, hslRec.Width + 40, hslRec.Height + 40))
        outerHslArea = New Region(gp)

        If outerHslArea.IsVisible(pt) Then
            dragingMouse = True
            outerHslArea.Dispose()
            gp.Dispose()
            Return Cursors.Hand
        End If
        outerHslArea.Dispose()

        'Check color Rect

        colorRec = New Rectangle(pnlColorWheel.Location, pnlColorWheel.Size)
        ' gp still holds the enlarged box, so this region covers the box and the wheel together.
        ' Points inside the box have already returned above.
        gp.AddRectangle(New Rectangle(colorRec.Left, colorRec.Top, colorRec.Width, colorRec.Height))
        colorRecArea = New Region(gp)
        gp.Dispose()
        If colorRecArea.IsVisible(pt) Then
            dragingMouse = True
            colorRecArea.Dispose()
            Return Cursors.Hand
        End If
        colorRecArea.Dispose()

        dragingMouse = False
        Return Cursors.Default
    End Function

    ''' <summary>
    ''' Tells the wheel the drag has ended. Clearing changeType makes later repaints draw from
    ''' mouseState instead of the last drag point.
    ''' </summary>
    Private Sub ColorChooserForm_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        myColorWheel.SetMouseUp()
        changeType = ColorChooserChangeMode.None
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' A press on the wheel, grey scale bar or saturation/luminance box picks the colour under
    ''' it; the repaint hands the point to the wheel, which starts the drag there.
    ''' </summary>
    Private Sub ColorChooserForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = MouseButtons.Left Then
            selectedPoint = e.Location
            ' ChangeCursor runs before changeType is set, so dragingMouse already shows whether
            ' the press hit a picking area when Paint reads it.
            Me.Cursor = ChangeCursor(e.Location)
            changeType = ColorChooserChangeMode.MouseMove
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Shows the hand over the areas that pick a colour, and while the left button is held
    ''' there, keeps feeding the pointer to the wheel.
    ''' </summary>
    Private Sub ColorChooserForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Me.Cursor = ChangeCursor(e.Location)
        ' dragingMouse was just refreshed by ChangeCursor, so once a held drag leaves every
        ' picking area, no more points reach the wheel.
        If e.Button = MouseButtons.Left AndAlso dragingMouse Then
            selectedPoint = e.Location
            changeType = ColorChooserChangeMode.MouseMove
            Me.Invalidate()
        End If
    End Sub

#End Region

#Region "RGB input elements"

    ''' <summary>
    ''' Writes from the Update* methods also raise ValueChanged. The isInUpdate guard ignores those
    ''' writes; without it, each write would rebuild RGB from spinners that have only been partly
    ''' updated.
    ''' </summary>
    Private Sub HandleRGBChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnBlue.ValueChanged, spnGreen.ValueChanged, spnRed.ValueChanged
        If Not isInUpdate Then
            changeType = ColorChooserChangeMode.RGB

            ' Convert.ToByte rounds the decimal and throws OverflowException for values outside
            ' 0–255, so these spinners must stay within that range.
            RGB.SetRgb(Convert.ToByte(Me.spnRed.Value), Convert.ToByte(Me.spnGreen.Value), Convert.ToByte(Me.spnBlue.Value))
            RGB.Description = Nothing

            ' UpdateRGB runs even for the spinner that was just edited; RefreshValue skips any
            ' spinner that already holds the value.
            UpdateRGB(RGB)
            UpdateHSL(RGB)
            UpdateReflectance(RGB)
            UpdateTransmittance(RGB)
            UpdateSRE(RGB)

            If ShowColorPalette Then
                UpdateColorPalette(RGB)
            End If

            Me.Invalidate()
        End If
    End Sub

#End Region

#Region "HSL input elements"

    Private Sub HandleHSLChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnSaturation.ValueChanged, spnLuminance.ValueChanged, spnHue.ValueChanged

        If Not isInUpdate Then
            changeType = ColorChooserChangeMode.HSL

            ' Hue, saturation and luminance also go through Convert.ToByte, so all three are on a
            ' 0–255 scale here.
            RGB.SetHsl(Convert.ToByte(spnHue.Value), Convert.ToByte(spnSaturation.Value), Convert.ToByte(spnLuminance.Value))
            RGB.Description = Nothing
            UpdateRGB(RGB)
            UpdateHSL(RGB)
            UpdateReflectance(RGB)
            UpdateTransmittance(RGB)
            UpdateSRE(RGB)

            If ShowColorPalette Then
                UpdateColorPalette(RGB)
            End If

            Me.Invalidate()
        End If
    End Sub

#End Region

#Region "Reflectance input elements"

    Private Sub HandleReflectanceChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnReflectance.ValueChanged
        ' Ignored outside reflectance mode and while the lock is on. The equality test also skips
        ' the work when the spinner already holds RGB's reflectance. Unlike the RGB and HSL
        ' handlers, this path updates neither the SRE spinner nor the palette.
        If Not isInUpdate AndAlso ShowReflectance Then
            If Not ReflectanceIsLocked Then
                If Not RGB.Reflectance = Convert.ToDouble(spnReflectance.Value) Then
                    changeType = ColorChooserChangeMode.Reflectance
                    RGB.Reflectance = Convert.ToDouble(spnReflectance.Value)
                    UpdateRGB(RGB)
                    UpdateHSL(RGB)
                    UpdateReflectance(RGB)
                    UpdateTransmittance(RGB)
                    Me.Invalidate()
                End If
            End If
        End If
    End Sub

#End Region

#Region "Transmittance input elements"

    Private Sub HandleTransmittanceChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnTransmittance.ValueChanged
        ' Gated on ShowReflectance because this spinner belongs to the reflectance layout. The
        ' lock is not checked here; locking disables this spinner instead.
        If Not isInUpdate AndAlso ShowReflectance Then

            If Not RGB.Transmittance = Convert.ToDouble(spnTransmittance.Value) Then
                changeType = ColorChooserChangeMode.Transmittance
                RGB.Transmittance = Convert.ToDouble(spnTransmittance.Value)
                UpdateRGB(RGB)
                UpdateHSL(RGB)
                UpdateReflectance(RGB)
                UpdateTransmittance(RGB)
                Me.Invalidate()
            End If

        End If
    End Sub

#End Region

#Region "spectralRadiantEmittance input elements"

    Private Sub HandleSREChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnSRE.ValueChanged
        ' The shared SRE spinner writes RGB.Emittance in both SRE and Transparency modes.
        If Not isInUpdate AndAlso (ShowSRE OrElse ShowTransparency) Then
            changeType = ColorChooserChangeMode.SpectralRadiantEmittance
            RGB.Emittance = Convert.ToDouble(spnSRE.Value)
            UpdateRGB(RGB)
            UpdateHSL(RGB)
            UpdateSRE(RGB)
            Me.Invalidate()
        End If
    End Sub

#End Region

#Region "Update input elements"

    ''' <summary>
    ''' Each Update* method raises isInUpdate around its writes so that the value-changed handlers
    ''' ignore them. It sets the flag to False at the end instead of restoring its earlier value.
    ''' </summary>
    Private Sub UpdateRGB(ByVal newRGB As ValrefenColor)
        isInUpdate = True
        RefreshValue(spnRed, CInt(newRGB.RedByte))
        RefreshValue(spnBlue, CInt(newRGB.BlueByte))
        RefreshValue(spnGreen, CInt(newRGB.GreenByte))
        isInUpdate = False
    End Sub

    Private Sub UpdateHSL(ByVal newRGB As ValrefenColor)
        isInUpdate = True

        RefreshValue(spnHue, CInt(newRGB.HueByte))
        RefreshValue(spnSaturation, CInt(newRGB.SaturationByte))

        ' The warning icon appears at a saturation byte of 220 or more. For example, 219 hides it
        ' and 220 shows it.
        If newRGB.SaturationByte >= 220 Then
            picWarningHighSaturation.Visible = True
        Else
            picWarningHighSaturation.Visible = False
        End If

        RefreshValue(spnLuminance, CInt(newRGB.LuminanceByte))

        isInUpdate = False
    End Sub

    Private Sub UpdateReflectance(ByVal newRGB As ValrefenColor)
        If ShowReflectance Then
            isInUpdate = True
            ' The Double is turned into a Decimal. NumericUpDown throws
            ' ArgumentOutOfRangeException if the value falls outside the spinner's Minimum and
            ' Maximum.
            RefreshValue(Me.spnReflectance, CDec(newRGB.Reflectance))
            isInUpdate = False
        End If
    End Sub

    Private Sub UpdateTransmittance(ByVal newRGB As ValrefenColor)
        If ShowReflectance Then
            isInUpdate = True
            RefreshValue(Me.spnTransmittance, CDec(newRGB.Transmittance))
            isInUpdate = False
        End If
    End Sub

    ''' <summary>
    ''' Reads the same Emittance value into the shared spinner, whether it is labelled SRE or
    ''' Transmittance.
    ''' </summary>
    Private Sub UpdateSRE(ByVal newRGB As ValrefenColor)
        If ShowSRE OrElse ShowTransparency Then
            isInUpdate = True
            RefreshValue(Me.spnSRE, CDec(newRGB.Emittance))
            isInUpdate = False
        End If
    End Sub

    Private Sub HandleTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnHue.TextChanged, spnBlue.TextChanged, spnGreen.TextChanged, spnSaturation.TextChanged, _
    spnLuminance.TextChanged, spnRed.TextChanged
        Dim currentValue As Decimal = DirectCast(sender, NumericUpDown).Value
    End Sub

    Private Overloads Shared Sub RefreshValue(ByVal nud As NumericUpDown, ByVal Value As Integer)
        RefreshValue(nud, CDec(Value))
    End Sub

    ''' <summary>
    ''' Writes only when the value differs, so unchanged spinners raise no ValueChanged and do not
    ''' repaint. Refresh repaints the changed spinner at once.
    ''' </summary>
    Private Overloads Shared Sub RefreshValue(ByVal nud As NumericUpDown, ByVal value As Decimal)
        If nud.Value <> value Then
            nud.Value = value
            nud.Refresh()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Replaces RGB with a new ValrefenColor built from the colour the wheel reports, then copies
    ''' it into every input. Until the first event with a reported reflectance of exactly 0.99,
    ''' savedRGB tracks each colour received. That first 0.99 event restores savedRGB and sets
    ''' savedRGBFlag, which nothing here clears. After it, savedRGB is no longer updated, and later
    ''' 0.99 events leave RGB unchanged.
    ''' </summary>
    Private Sub myColorWheel_ColorChanged(ByVal sender As Object, ByVal e As Valrefen.UserControls.ColorChangedEventArgs) Handles myColorWheel.ColorChanged
        If e.RGB.Reflectance = 0.99 Then
            If Not savedRGBFlag Then
                RGB = New ValrefenColor(savedRGB)
                savedRGBFlag = True
            End If
        Else
            If Not savedRGBFlag Then
                savedRGB = New ValrefenColor(e.RGB)
            End If

            RGB = New ValrefenColor(e.RGB)
        End If
        RGB.Description = Nothing
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)

        If ShowColorPalette Then
            UpdateColorPalette(RGB)
        End If

        ToggleSameReflectance(ReflectanceIsLocked)
    End Sub

    ''' <summary>
    ''' Outlines the first swatch whose BackColor equals RGB.Color and resets every border when none
    ''' matches. Color equality also compares named-colour state, so a swatch set from a named
    ''' colour does not equal a colour with the same ARGB built from components.
    ''' </summary>
    Private Sub UpdateColorPalette(ByVal RGB As ValrefenColor)
        If pnlColorPalette1.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlColorPalette1)
        ElseIf pnlColorPalette2.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlColorPalette2)
        ElseIf pnlColorPalette3.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlColorPalette3)
        ElseIf pnlColorPalette4.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlColorPalette4)
        ElseIf pnlColorPalette5.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlColorPalette5)
        ElseIf pnlColorPalette6.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlColorPalette6)
        ElseIf pnlColorPalette7.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlColorPalette7)
        ElseIf pnlColorPalette8.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlColorPalette8)
        ElseIf pnlColorPalette9.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlColorPalette9)
        ElseIf pnlGreyScalePalette1.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlGreyScalePalette1)
        ElseIf pnlGreyScalePalette2.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlGreyScalePalette2)
        ElseIf pnlGreyScalePalette3.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlGreyScalePalette3)
        ElseIf pnlGreyScalePalette4.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlGreyScalePalette4)
        ElseIf pnlGreyScalePalette5.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlGreyScalePalette5)
        ElseIf pnlGreyScalePalette6.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlGreyScalePalette6)
        ElseIf pnlGreyScalePalette7.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlGreyScalePalette7)
        ElseIf pnlGreyScalePalette8.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlGreyScalePalette8)
        ElseIf pnlGreyScalePalette9.BackColor = RGB.Color Then
            setPaletteBorderStyle(pnlGreyScalePalette9)
        Else
            resetPaletteBorders()
        End If
    End Sub

    ''' <summary>
    ''' Picks the Draw call from changeType. During a drag it passes selectedPoint, or the MouseUp
    ''' state if no picking area was hit. Value edits draw straight from RGB and reset changeType to
    ''' None, so later repaints take the mouseState path. MouseMove is not reset here; it lasts
    ''' until the form's MouseUp handler clears it.
    ''' </summary>
    Private Sub ColorChooserForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Select Case changeType
            Case ColorChooserChangeMode.MouseMove
                If dragingMouse Then
                    myColorWheel.Draw(e.Graphics, selectedPoint, RGB, CurrentColorChooserMode)
                Else
                    myColorWheel.Draw(e.Graphics, ColorChooserMouseState.MouseUp, RGB, CurrentColorChooserMode)
                End If
            Case ColorChooserChangeMode.HSL, ColorChooserChangeMode.Reflectance, _
            ColorChooserChangeMode.RGB, ColorChooserChangeMode.Transmittance, _
            ColorChooserChangeMode.SpectralRadiantEmittance
                myColorWheel.Draw(e.Graphics, RGB, CurrentColorChooserMode)
                changeType = ColorChooserChangeMode.None
            Case ColorChooserChangeMode.MouseClick, ColorChooserChangeMode.None
                myColorWheel.Draw(e.Graphics, mouseState, RGB, CurrentColorChooserMode)
        End Select
    End Sub

    ''' <summary>
    ''' Records the click in mouseState so that the next Paint passes it to the wheel. The palette
    ''' outline is updated from RGB as it stands before that repaint.
    ''' </summary>
    Private Sub pnlPreviousColor_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlPreviousColor.MouseClick
        If e.Button = MouseButtons.Left Then
            changeType = ColorChooserChangeMode.MouseClick
            mouseState = ColorChooserMouseState.ClickOnPreviousColor
            If ShowColorPalette Then
                UpdateColorPalette(RGB)
            End If
            Me.Invalidate()
        End If
    End Sub

    Private Sub nudRed_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnRed.GotFocus, spnRed.MouseDown
        ' Selects the whole number on focus or mouse down so that typing replaces it. For example,
        ' a value of 128 selects three characters.
        spnRed.[Select](0, spnRed.Value.ToString().Length)
    End Sub

    Private Sub nudGreen_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnGreen.GotFocus, spnGreen.MouseDown
        spnGreen.[Select](0, spnGreen.Value.ToString().Length)
    End Sub

    Private Sub nudBlue_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnBlue.GotFocus, spnBlue.MouseDown
        spnBlue.[Select](0, spnBlue.Value.ToString().Length)
    End Sub

    Private Sub nudHue_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnHue.GotFocus, spnHue.MouseDown
        spnHue.[Select](0, spnHue.Value.ToString().Length)
    End Sub

    Private Sub nudSaturation_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnSaturation.GotFocus, spnSaturation.MouseDown
        spnSaturation.[Select](0, spnSaturation.Value.ToString().Length)
    End Sub

    Private Sub nudLuminance_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnLuminance.GotFocus, spnLuminance.MouseDown
        spnLuminance.[Select](0, spnLuminance.Value.ToString().Length)
    End Sub

    Private Sub nudReflectance_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnReflectance.GotFocus, spnReflectance.MouseDown
        ' While reflectance is locked, the text is left unselected.
        If Not ReflectanceIsLocked Then
            spnReflectance.[Select](0, spnReflectance.Value.ToString().Length)
        End If
    End Sub

    Private Sub nudTransmittance_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spnTransmittance.GotFocus, spnTransmittance.MouseDown
        ' Selects the first four characters, whatever the value's length.
        spnTransmittance.[Select](0, 4)
    End Sub

    ''' <summary>
    ''' Toggles the reflectance lock. Locking disables both the reflectance and transmittance
    ''' spinners and trackbars, shows the same-reflectance label and bolds the reflectance caption.
    ''' Unlocking reverses all of it. mouseState passes the click to the wheel on the next Paint.
    ''' </summary>
    Private Sub picLockBox_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLockBox.MouseClick
        If e.Button = MouseButtons.Left Then
            changeType = ColorChooserChangeMode.MouseClick
            mouseState = ColorChooserMouseState.ClickOnReflectanceLockBox
            If Me.ReflectanceIsLocked Then
                picLockBox.Image = My.Resources.Unlocked
                ReflectanceIsLocked = False
                ToggleSameReflectance(False)

                lblReflectance.Font = New Font(lblReflectance.Font, FontStyle.Regular)
                Me.spnReflectance.Enabled = True
                Me.spnTransmittance.Enabled = True
                Me.trkReflectance.Enabled = True
                Me.trkTransmittance.Enabled = True
            Else
                picLockBox.Image = My.Resources.Locked
                ReflectanceIsLocked = True
                ToggleSameReflectance(True)
                lblReflectance.Font = New Font(lblReflectance.Font, FontStyle.Bold)
                Me.spnReflectance.Enabled = False
                Me.trkReflectance.Enabled = False
                Me.spnTransmittance.Enabled = False
                Me.trkTransmittance.Enabled = False
            End If
            Me.Invalidate()
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        myColorWheel.Draw()
        ' Transmittance and Color are set before the form hides, so the caller can read them after
        ' the dialog closes. The typed description replaces RGB's description only when
        ' staticDescription is set.
        Transmittance = CDec(RGB.Transmittance)

        If staticDescription Then
            RGB.Description = Me.txtDescription.Text
        End If

        Color = RGB

        If ShowFavorites Then

            ' Moves the colour to the front of the recent list. Contains and Remove use the list's
            ' equality for ValrefenColor, so an equal entry that is already there is taken out
            ' first rather than duplicated.
            If ((recentList IsNot Nothing) AndAlso recentList.Contains(RGB)) Then
                recentList.Remove(RGB)
            End If

            ' Trims the oldest entry only when the list is full. For example, with
            ' MaxSizeOfRecentList 10: ten entries without RGB lose the last one before RGB is
            ' inserted, while ten entries that include RGB drop to nine on removal and reach ten
            ' again after the insert.
            If ((recentList IsNot Nothing) AndAlso recentList.Count >= MaxSizeOfRecentList) Then
                recentList.RemoveAt(recentList.Count - 1)
            End If

            If (recentList Is Nothing) Then
                recentList = New List(Of ValrefenColor)()
                recentList.Add(RGB)
            Else
                recentList.Insert(0, RGB)
            End If

            SaveRecentColors()
        End If

        ' The form is hidden rather than closed, so the instance and its state stay available to
        ' the caller.
        Me.Hide()
    End Sub

    Private Sub trkReflectance_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkReflectance.Scroll
        If Not isInUpdate Then
            If Not ReflectanceIsLocked Then
                changeType = ColorChooserChangeMode.Reflectance
                ' Scales the trackbar's position onto the colour's own maximum. For example, Value
                ' 50 of Maximum 100 gives half of RGB.MaxRgbReflectance.
                RGB.Reflectance = (CDbl(Me.trkReflectance.Value) / CDbl(Me.trkReflectance.Maximum)) * RGB.MaxRgbReflectance
                RGB.Description = Nothing
                UpdateRGB(RGB)
                UpdateHSL(RGB)
                UpdateReflectance(RGB)
                UpdateTransmittance(RGB)
                Me.Invalidate()
            End If
        End If
    End Sub

    Private Sub trkTransmittance_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkTransmittance.Scroll
        If Not isInUpdate Then
            changeType = ColorChooserChangeMode.Transmittance
            ' Uses the same scale as reflectance, RGB.MaxRgbReflectance. The lock is not checked
            ' here; locking disables this trackbar instead.
            RGB.Transmittance = (CDbl(Me.trkTransmittance.Value) / CDbl(Me.trkTransmittance.Maximum)) * RGB.MaxRgbReflectance
            RGB.Description = Nothing
            UpdateRGB(RGB)
            UpdateHSL(RGB)
            UpdateReflectance(RGB)
            UpdateTransmittance(RGB)
            Me.Invalidate()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        myColorWheel.Draw()
        ' Throws away the edits made to RGB and returns the wheel's lastColor. The recent list is
        ' left unchanged.
        Color = myColorWheel.lastColor
        Me.Hide()
    End Sub

    Private Sub lnklblTabs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnklblTabs.Click
        ' Only flips the flag. SetFavoritesFormElements and SetWindowSize read it to choose
        ' between MaxFormWidth and MinFormWidth.
        OpenFavorites = Not OpenFavorites
    End Sub

End Class
