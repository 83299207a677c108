' Holds the settings for laying items out inside a region: boundary and mask regions with their
' offsets, item shape, insertion point and rotation, an item count criterion, a rectangular
' layout, layout rotation and offset, stagger, grid options and calculation options. The class is
' serialized through a data contract with an empty namespace, and property change notification
' comes from the NotifyPropertyChanged aspect rather than from the plain setters. Derived values
' such as the modified boundary, bounding rectangle and transforms are read-only and kept in
' private fields next to the stored results. Instances are created empty, cloned with the copy
' constructor, or overwritten in place with Set.
Imports Valrefen.Extensions

Imports System.Runtime.Serialization
Imports PostSharp.Toolkit.Domain
Imports System.Windows
Imports PostSharp.Aspects
Imports PostSharp.Aspects.Dependencies
Imports System.ComponentModel

#Region " PARTS "
'''
''' PART 1:
'''
''' Fields, layout properties, constructors, set methods.

<DataContract(Namespace:="")>
<NotifyPropertyChanged>
Partial Public Class RegionLayout

    '''
    ''' CONSTRUCTORS.
    '''
#Region "Constructors"
    ''' <summary>
    ''' Leaves all setup to Initialize, which the copy constructor also runs first.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub
    Public Sub New(layout As RegionLayout)
        ' Initialize runs before any copying, so each value assigned below replaces what it set.
        ' Members not assigned here, such as the derived boundary, the transforms, the regions and
        ' the results, keep their initialized state.
        Initialize()
        With layout
            ' Reference-typed settings are rebuilt through their own constructors, so the two
            ' layouts do not share the same Region3, Vector3WithEvents, Criterion or
            ' RectangularLayout objects. Doubles, booleans and the calculation depth are copied by
            ' value.
            Me.Boundary = New Region3(.Boundary)
            Me.ItemShape = New Region3(.ItemShape)
            Me.ItemInsertionPoint = New Vector3WithEvents(.ItemInsertionPoint)
            Me.ItemRotation = .ItemRotation
            ' Mask is optional. When the source has none, the new layout keeps whatever mask
            ' Initialize gave it, because Nothing is never copied over.
            If .Mask IsNot Nothing Then Me.Mask = New Region3(.Mask)
            Me.ItemCount = New Criterion(.ItemCount)
            Me.RectangularLayout = New RectangularLayout(.RectangularLayout)
            Me.BoundaryOffset = .BoundaryOffset
            Me.MaskOffset = .MaskOffset
            Me.LayoutRotation = .LayoutRotation
            Me.LayoutOffset = New Vector3WithEvents(.LayoutOffset)
            Me._LayoutOffsetEnabled = .LayoutOffsetEnabled
            Me.Stagger = .Stagger
            Me.ApplyGrid = .ApplyGrid
            Me.CenterGrid = .CenterGrid
            Me.GridSize = New Vector3WithEvents(.GridSize)
            Me.GridOrigin = New Vector3WithEvents(.GridOrigin)
            Me.GridOffset = New Vector3WithEvents(.GridOffset)
            Me.ReturnFirstValidResult = .ReturnFirstValidResult
            Me.CalculationDepth = .CalculationDepth
        End With
    End Sub

    '''
    ''' Set()
    '''
    Public Overloads Sub [Set](layout As RegionLayout)
        ' Changes this existing instance from layout through the aspect's factory. The copy
        ' constructor, by contrast, produces a separate object.
        NotifyPropertyChangedFactory.Instance.ChangeAndNotify(Me, layout)
    End Sub

    Public Overloads Sub [Set](layout As RegionLayout, result As RegionLayoutResult)
        NotifyPropertyChangedFactory.Instance.ChangeAndNotify(Me, layout)
        ' The result is stored after the change call, so mResult holds exactly this value when Set
        ' returns.
        Me.mResult = result
    End Sub
#End Region

    '''
    ''' PROPERTIES AND PRIVATE FIELDS.
    '''
#Region "Public properties and private fields"

#Region " Layout Properties "

    Private mBoundary As Region3
    ''' <summary>
    ''' Only properties marked DataMember form the serialized state. ModifiedBoundary,
    ''' BoundingRectangle, Transform and ItemTransform carry no such mark and are not written out.
    ''' </summary>
    <DataMember>
    Public Property Boundary As Region3
        Get
            Return Me.mBoundary
        End Get
        Set(value As Region3)
            Me.mBoundary = value
        End Set
    End Property

    Private mModifiedBoundary As Region3
    ''' <summary>
    ''' It has no public setter, so only code inside the class can change the backing field.
    ''' </summary>
    Public ReadOnly Property ModifiedBoundary As Region3
        Get
            Return Me.mModifiedBoundary
        End Get
    End Property

    Private mBoundingRectangle As Polygon3
    Public ReadOnly Property BoundingRectangle As Polygon3
        Get
            Return Me.mBoundingRectangle
        End Get
    End Property

    Private mTransform As Transform3
    <NotifyPropertyChangedSafe>
    Public ReadOnly Property Transform As Transform3
        Get
            Return Me.mTransform
        End Get
    End Property
    ''' <summary>
    ''' The identity transform leaves every coordinate unchanged, so applying Transform has no
    ''' effect on the regions.
    ''' </summary>
    Private Function CalculateTransform() As Transform3
        '
        ' The ModifiedBoundary was moved to the middle of previous region, so I don't need to shift these two regions anymore.
        '
        Return Transform3.Identity
    End Function

    Private mItemTransform As Transform3
    <NotifyPropertyChangedSafe>
    Public ReadOnly Property ItemTransform As Transform3
        Get
            Return Me.mItemTransform
        End Get
    End Property
    ''' <summary>
    ''' Builds a new transform from the current insertion point and item rotation on every call.
    ''' ItemTransform, by contrast, returns whatever was last stored in mItemTransform.
    ''' </summary>
    Private Function CalculateItemTransform() As Transform3
        Return BuildTransform(Me.ItemInsertionPoint, Me.ItemRotation)
    End Function

    Private mItemShape As Region3
    <DataMember>
    Public Property ItemShape As Region3
        Get
            Return Me.mItemShape
        End Get
        Set(value As Region3)
            Me.mItemShape = value
        End Set
    End Property

    Private mItemInsertionPoint As Vector3WithEvents
    <DataMember>
    Public Property ItemInsertionPoint As Vector3WithEvents
        Get
            Return Me.mItemInsertionPoint
        End Get
        Set(value As Vector3WithEvents)
            Me.mItemInsertionPoint = value
        End Set
    End Property

    Private mItemRotation As Double
    <DataMember>
    Public Property ItemRotation As Double
        Get
            Return Me.mItemRotation
        End Get
        Set(value As Double)
            Me.mItemRotation = value
        End Set
    End Property

    ''' <summary>
    ''' Can be Nothing, which is why the copy constructor tests it before copying.
    ''' </summary>
    Private mMask As Region3
    <DataMember>
    Public Property Mask As Region3
        Get
            Return Me.mMask
        End Get
        Set(value As Region3)
            Me.mMask = value
        End Set
    End Property

    Private mItemCount As Criterion
    <DataMember>
    Public Property ItemCount As Criterion
        Get
            Return Me.mItemCount
        End Get
        Set(value As Criterion)
            Me.mItemCount = value
        End Set
    End Property

    Private mRectangularLayout As RectangularLayout
    <DataMember>
    Public Property RectangularLayout As RectangularLayout
        Get
            Return Me.mRectangularLayout
        End Get
        Set(value As RectangularLayout)
            Me.mRectangularLayout = value
        End Set
    End Property

    Private mBoundaryOffset As Double
    <DataMember>
    Public Property BoundaryOffset As Double
        Get
            Return Me.mBoundaryOffset
        End Get
        Set(value As Double)
            Me.mBoundaryOffset = value
        End Set
    End Property

    Private mMaskOffset As Double
    <DataMember>
    Public Property MaskOffset As Double
        Get
            Return Me.mMaskOffset
        End Get
        Set(value As Double)
            Me.mMaskOffset = value
        End Set
    End Property

    Private mLayoutRotation As Double
    <DataMember>
    Public Property LayoutRotation As Double
        Get
            Return Me.mLayoutRotation
        End Get
        Set(value As Double)
            Me.mLayoutRotation = value
        End Set
    End Property

    Private mLayoutOffset As Vector3WithEvents
    <DataMember>
    Public Property LayoutOffset As Vector3WithEvents
        Get
            Return Me.mLayoutOffset
        End Get
        Set(value As Vector3WithEvents)
            Me.mLayoutOffset = value
        End Set
    End Property

    Private mLayoutOffsetEnabled As Boolean

    Private mStagger As StaggerSpacing

#End Region

#Region " Grid Level of Detail Properties "

    Private mApplyGrid As Boolean

    Private mCenterGrid As Boolean

    Private mGridSize As Vector3WithEvents

    Private mGridOrigin As Vector3WithEvents

    Private mGridOffset As Vector3WithEvents

#End Region

#Region " Calculation Properties "

    ''' <summary>
    ''' These fields hold calculation state rather than settings and carry no DataMember mark.
    ''' </summary>
    Private mRegions As List(Of Region3)
    Private mReturnFirstValidResult As Boolean

    Private mCalculationDepth As RegionLayoutCalculationDepth

    Private mResult As RegionLayoutResult
    ''' <summary>
    ''' Holds several results keyed by string, while mResult holds the single result passed to Set.
    ''' </summary>
    Private Results As Dictionary(Of String, RegionLayoutResult)

#End Region

#End Region

End Class
#End Region
