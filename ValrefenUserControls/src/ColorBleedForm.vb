' Lets the user choose a color-bleed fraction from 0 to 1 with a trackbar whose integer value is
' read as hundredths, and previews it with one of eleven sample images. The ColorBleed property
' holds the committed value: the value constructor sets it, OK writes the trackbar into it, and
' Cancel leaves it unchanged. Each activation moves the trackbar back to that stored value, so a
' reopened dialog drops any scrolling that was not confirmed. InitializeImages must fill the image
' list before DisplayColorBleedImage runs, and the value constructor calls it.
Imports System.Windows.Forms
Imports Valrefen.Utilities
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports Valrefen.Utilities.UtilityHelperFunctions

Partial Public Class ColorBleedForm
    Inherits ValrefenForm(Of ColorBleedFormSettings)

#Region "Properties"
    Const SampleIncrement As Integer = 10

    Private _ColorBleed As Double
    Public Property ColorBleed As Double
        Set(value As Double)
            ' Clamps into the 0 to 1 range, so 1.3 is stored as 1.0 and -0.2 as 0.0.
            _ColorBleed = Math.Min(Math.Max(value, 0.0), 1.0)
        End Set
        Get
            Return _ColorBleed
        End Get
    End Property

#End Region

#Region "Methods"

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(value As Double, info As ValrefenSettingsProviderInfo, help As ValrefenHelpTopicProvider)
        MyBase.New(info, help)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'value is 0 to 1.0
        ColorBleed = value
        InitializeImages()

    End Sub

#End Region

#Region "UI"

    Private Sub trkColorBleed_Scroll(sender As Object, e As EventArgs) Handles trkColorBleed.Scroll
        txtColorBleedValue.Text = FormatNumber(trkColorBleed.Value / 100.0, 2)
        DisplayColorBleedImage()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Converts the trackbar's hundredths into the stored fraction, so 37 becomes 0.37,
        ' matching the text shown while scrolling.
        ColorBleed = CSng(trkColorBleed.Value / 100.0)
        DialogResult = DialogResult.OK

    End Sub

    Private Sub ColorBleedForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Hide()
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        DisplayColorBleedImage()
    End Sub

    Private Sub Form1_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If trkColorBleed.Value <> ColorBleed * 100 Then
            trkColorBleed.Value = CInt(ColorBleed * 100) 'Set to last position on dialog box reopen
            txtColorBleedValue.Text = FormatNumber(trkColorBleed.Value / 100.0, 2)
        End If
        DisplayColorBleedImage()
    End Sub

    Private Sub DisplayColorBleedImage()
        ' Rounds the trackbar value to the nearest tenth to pick an image: 14 gives ceil(1.0)=1,
        ' 15 gives ceil(1.1)=2, 0 gives 0, and 100 gives ceil(9.6)=10, the last image.
        Dim ImageIndex As Integer = CInt(Math.Ceiling((trkColorBleed.Value - (SampleIncrement / 2.0) + 1) / SampleIncrement))
        picSampleImage.Image = ColorBleedImageList.Images(ImageIndex)
        picSampleImage.Visible = True
    End Sub

    Private Sub InitializeImages()
        picSampleImage.Visible = False
        ColorBleedImageList.ImageSize = New Drawing.Size(255, 255)
        ' Images must be added in ascending order, because the index computed in
        ' DisplayColorBleedImage is their position in the list.
        ColorBleedImageList.Images.Add(My.Resources.ColorBleed_000)
        ColorBleedImageList.Images.Add(My.Resources.ColorBleed_010)
        ColorBleedImageList.Images.Add(My.Resources.ColorBleed_020)
        ColorBleedImageList.Images.Add(My.Resources.ColorBleed_030)
        ColorBleedImageList.Images.Add(My.Resources.ColorBleed_040)
        ColorBleedImageList.Images.Add(My.Resources.ColorBleed_050)
        ColorBleedImageList.Images.Add(My.Resources.ColorBleed_060)
        ColorBleedImageList.Images.Add(My.Resources.ColorBleed_070)
        ColorBleedImageList.Images.Add(My.Resources.ColorBleed_080)
        ColorBleedImageList.Images.Add(My.Resources.ColorBleed_090)
        ColorBleedImageList.Images.Add(My.Resources.ColorBleed_100)
    End Sub

#End Region

End Class
