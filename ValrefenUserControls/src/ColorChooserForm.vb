' Declares part of a color chooser form that is built on ValrefenForm with
' ColorChooserFormSettings as its settings type. It releases the designer component container on
' disposal and declares a grid view with four columns, nine color palette panels and nine
' greyscale palette panels. It also holds private flags, saved-color state, three read-only path
' fields and public form size limits.
Imports Valrefen.Utilities
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Public Class ColorChooserForm
    Inherits ValrefenForm(Of ColorChooserFormSettings)

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base class dispose run even if disposing the component
        ' container throws.
        Try
            ' Components are disposed only on an explicit Dispose call (disposing True), and only
            ' when the designer created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses elsewhere in the class attach to this view and these
    ''' columns.
    ''' </summary>
    Friend WithEvents CommonView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colCommonColor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCommonReflectance As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCommonTransmittance As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCommonDescription As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents picHelp As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' The color palette panels are numbered 1 to 9; the greyscale panels below are declared from 9
    ''' down to 1.
    ''' </summary>
    Friend WithEvents pnlColorPalette1 As System.Windows.Forms.Panel
    Friend WithEvents pnlColorPalette2 As System.Windows.Forms.Panel
    Friend WithEvents pnlColorPalette3 As System.Windows.Forms.Panel
    Friend WithEvents pnlColorPalette4 As System.Windows.Forms.Panel
    Friend WithEvents pnlColorPalette5 As System.Windows.Forms.Panel
    Friend WithEvents pnlColorPalette6 As System.Windows.Forms.Panel
    Friend WithEvents pnlColorPalette7 As System.Windows.Forms.Panel
    Friend WithEvents pnlColorPalette8 As System.Windows.Forms.Panel
    Friend WithEvents pnlColorPalette9 As System.Windows.Forms.Panel
    Friend WithEvents pnlGreyScalePalette9 As System.Windows.Forms.Panel
    Friend WithEvents pnlGreyScalePalette8 As System.Windows.Forms.Panel
    Friend WithEvents pnlGreyScalePalette7 As System.Windows.Forms.Panel
    Friend WithEvents pnlGreyScalePalette6 As System.Windows.Forms.Panel
    Friend WithEvents pnlGreyScalePalette5 As System.Windows.Forms.Panel
    Friend WithEvents pnlGreyScalePalette4 As System.Windows.Forms.Panel
    Friend WithEvents pnlGreyScalePalette3 As System.Windows.Forms.Panel
    Friend WithEvents pnlGreyScalePalette2 As System.Windows.Forms.Panel
    Friend WithEvents pnlGreyScalePalette1 As System.Windows.Forms.Panel

#Region " Private Variables "

    ''' <summary>
    ''' These fields are private, so only members of this class can change them.
    ''' </summary>
    Private selectedPoint As Point
    Private isInUpdate As Boolean
    Private dragingMouse As Boolean

    Private ReflectanceIsLocked As Boolean
    Private savedRGBFlag As Boolean
    Private savedRGB As ValrefenColor

    ''' <summary>
    ''' Being ReadOnly, this field can be set only in a constructor of this class or by an
    ''' initializer.
    ''' </summary>
    Private ReadOnly staticDescription As Boolean

    '-------------------------------------------------------
    Private ShowReflectance As Boolean
    Private ShowSRE As Boolean
    Private ShowTransparency As Boolean
    Private ShowFavorites As Boolean
    Private ShowRecentTab As Boolean
    Private ShowFavoritesTab As Boolean
    Private ShowCommonTab As Boolean
    Private ShowColorPalette As Boolean
    '-------------------------------------------------------

    '-------------------------------------------------------
    Private ReadOnly recentColorsPath As String
    ''' <summary>
    ''' These path fields are ReadOnly, so they are fixed once construction finishes.
    ''' </summary>
    Private ReadOnly favoriteColorsPath As String
    Private ReadOnly commonColorsPath As String

    '-------------------------------------------------------

#End Region ' Private Variables

#Region " Properties "

#Region " Color Chooser Mode "

    ''' <summary>
    ''' These width limits are public constants, so other code can read them; the maximum exceeds
    ''' the minimum by 328 pixels.
    ''' </summary>
    Public Const MaxFormWidth As Integer = 925
    Public Const MinFormWidth As Integer = 597

    ''' <summary>
    ''' The height limits differ by 65 pixels (540 minus 475).
    ''' </summary>
    Public Const MaxFormHeight As Integer = 540
    Public Const MinFormHeight As Integer = 475

    ''' <summary>
    ''' These fields are private, so code outside this class cannot reach them directly.
    ''' </summary>
    Private _currentColorChooserMode As ColorChooserMode
    Private _openFavorites As Boolean

#End Region ' Color Chooser Mode

#Region " Maximum Size Of Recent List "

#End Region ' Maximum Size Of Recent List

#End Region ' Properties

End Class
