Imports sw = System.Windows
Imports System.Windows.Media
Imports System.Windows.Documents
Imports System.Windows.Controls
Imports sd = System.Drawing
Imports Valrefen.Utilities.WPF
Imports System.ComponentModel
Imports System.Runtime.Serialization

Partial Public Class RegionLayout
    Implements INotifyPropertyChanged

#Region "Properties"

    ''' <summary>
    ''' Unlike the grid settings below, this flag is not marked DataMember and so is not saved with
    ''' them.
    ''' </summary>
    Public Property LayoutOffsetEnabled As Boolean

    <DataMember()> _
    Public Property Stagger As StaggerSpacing

    ''' <summary>
    ''' Caches/saves the layout grid
    ''' </summary>
    <DataMember()> _
    Public Property ApplyGrid As Boolean

    ''' <summary>
    ''' Caches/saves the center grid option for .ApplyGrid
    ''' </summary>
    <DataMember()> _
    Public Property CenterGrid As Boolean

    ''' <summary>
    ''' Caches/saves the grid size in region units
    ''' </summary>
    <DataMember()> _
    Public Property GridSize As Vector3WithEvents

    ''' <summary>
    ''' Caches/saves the grid origin in region units, relative to each items zero point
    ''' </summary>
    <DataMember()> _
    Public Property GridOrigin As Vector3WithEvents

    ''' <summary>
    ''' Caches/saves the grid offset in region units
    ''' </summary>
    <DataMember()> _
    Public Property GridOffset As Vector3WithEvents
    ''' <summary>
    ''' Kept apart from the GridOffset vector and not marked DataMember, so these values are not
    ''' saved along with GridOffset.
    ''' </summary>
    Public Property GridOffsetX As Double
    Public Property GridOffsetY As Double

    ''' <summary>
    ''' Maintains a systematic grid of Region3 structures representing the space occupied
    ''' by the layout
    ''' </summary>
    <DataMember>
    Public Property Grid As List(Of Region3)

    ''' <summary>
    ''' Indicates whether the calculation will
    ''' return the best result (false, default value) that will fit all members
    ''' or the result returned from the first permutation of sides to grid fill
    ''' (True)
    ''' </summary>
    <DataMember>
    Public Property ReturnFirstValidResult As Boolean

    ''' <summary>
    ''' Indicates how thorough the calculation will be of the minimum size of grid cells, offer increased
    ''' layout precision at the cost of performance of calculation time
    ''' </summary>
    <DataMember()> _
    Public Property CalculationDepth As RegionLayoutCalculationDepth

    ''' <summary>
    ''' Exposes no setter, so only code inside this class can give it a value.
    ''' </summary>
    Private ReadOnly Property InitialIterationCount As Integer

    ''' <summary>
    ''' Exposes no setter, so only code inside this class can give it a value.
    ''' </summary>
    Private ReadOnly Property SecondaryIterationRange As Integer

    ''' <summary>
    ''' Result
    ''' </summary>
    Public ReadOnly Property Result As RegionLayoutResult

#End Region

End Class
