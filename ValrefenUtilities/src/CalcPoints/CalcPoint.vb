' Defines serialisable sets of calculation points, how meters at those points are aimed, and
' summary statistics over a sequence of values. CalcPointSet holds a mixed list of ICalcPoint,
' while CalcPointSet3 holds points of a single type. Both store an aiming mode plus one vector
' that means a direction or a target point depending on that mode. CalcPointsStatistics computes
' count, average, extremes and an in-range count once at construction. Its ratios and lookups are
' derived from those stored numbers on each read.
Imports System.Runtime.Serialization

Namespace CalcPoints

''' <summary>
''' Namespace "" keeps the serialised element names free of any XML namespace.
''' </summary>
<DataContract(Namespace:="")>
Public Class CalcPointSet

    <DataMember>
    Public Property Name As String
    <DataMember>
    Public Property Id As String
    <DataMember>
    Public Property Points As New CalcPointsList

    ' The serialiser for DataContracts will choke on mixes of properties and
    ' data members, so make sure they don't return or set either
    ' the same member or another member that writes thru to the same member.
    <DataMember>
    Public Property Metric As CalcPointsMetric
    ''' <summary>
    ''' Only these two private fields are serialised for aiming, under the names MeterAiming and
    ''' MeterAimingVector. The public aiming properties below are not data members and just read or
    ''' write these fields.
    ''' </summary>
    <DataMember(Name:="MeterAiming")>
    Private _MeterAiming As CalcPointMeterAiming = CalcPointMeterAiming.Uniform
    <DataMember(Name:="MeterAimingVector")>
    Private _MeterAimingVector As New Vector3
    Public Property MeterAiming As CalcPointMeterAiming
        Get
            Return _MeterAiming
        End Get
        Set(value As CalcPointMeterAiming)
            _MeterAiming = value
        End Set
    End Property
    ''' <summary>
    ''' The single stored vector is read as a direction only in Uniform mode. For example, after
    ''' MeterAimingPoint is set, this getter returns Nothing until the mode goes back to Uniform.
    ''' </summary>
    Public Property MeterDirection As Vector3
        Get
            If MeterAiming = CalcPointMeterAiming.Uniform Then
                Return _MeterAimingVector
            Else
                Return Nothing
            End If
        End Get
        Set(value As Vector3)
            ' Setting a direction also forces Uniform mode, so the stored vector and the mode
            ' always change together through this setter.
            _MeterAiming = CalcPointMeterAiming.Uniform
            _MeterAimingVector = value
        End Set
    End Property
    Public Property MeterAimingPoint As Vector3
        Get
            If MeterAiming = CalcPointMeterAiming.AtPoint Then
                Return _MeterAimingVector
            Else
                Return Nothing
            End If
        End Get
        Set(value As Vector3)
            ' Setting a point switches the mode to AtPoint. Setting MeterAiming directly instead
            ' leaves the vector untouched, so a stored direction would then be read as a point.
            _MeterAiming = CalcPointMeterAiming.AtPoint
            _MeterAimingVector = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the transformation to each point in place through ICalcPoint.Transform. The stored
    ''' meter aiming vector is left as it is.
    ''' </summary>
    Public Sub Transform(ByVal transformation As Transform3)
        For Each point As ICalcPoint In Points
            point.Transform(transformation)
        Next
    End Sub

End Class

''' <summary>
''' The DataContractSerializer replaces {0} with the type argument's contract name, so each point
''' type gets its own element name.
''' </summary>
<DataContract(Name:="CalcPointSet_Of_{0}", Namespace:="")>
Public Class CalcPointSet3(Of T As ICalcPoint)

    <DataMember>
    Public Property Name As String
    <DataMember>
    Public Property Id As String
    <DataMember>
    Public Property Points As New List(Of T)

    ' The serialiser for DataContracts will choke on mixes of properties and
    ' data members, so make sure they don't return or set either
    ' the same member or another member that writes thru to the same member.
    <DataMember>
    Public Property Metric As CalcPointsMetric
    <DataMember(Name:="MeterAiming")>
    Private _MeterAiming As CalcPointMeterAiming = CalcPointMeterAiming.Uniform
    <DataMember(Name:="MeterAimingVector")>
    Private _MeterAimingVector As New Vector3
    Public Property MeterAiming As CalcPointMeterAiming
        Get
            Return _MeterAiming
        End Get
        Set(value As CalcPointMeterAiming)
            _MeterAiming = value
        End Set
    End Property
    Public Property MeterDirection As Vector3
        Get
            If MeterAiming = CalcPointMeterAiming.Uniform Then
                Return _MeterAimingVector
            Else
                Return Nothing
            End If
        End Get
        Set(value As Vector3)
            ' Same rule as the non-generic set: MeterDirection and MeterAimingPoint share one
            ' field, and whichever is set last decides the mode.
            _MeterAiming = CalcPointMeterAiming.Uniform
            _MeterAimingVector = value
        End Set
    End Property
    Public Property MeterAimingPoint As Vector3
        Get
            If MeterAiming = CalcPointMeterAiming.AtPoint Then
                Return _MeterAimingVector
            Else
                Return Nothing
            End If
        End Get
        Set(value As Vector3)
            _MeterAiming = CalcPointMeterAiming.AtPoint
            _MeterAimingVector = value
        End Set
    End Property


    Public Sub Transform(ByVal transformation As Transform3)
        For Each point As T In Points
            point.Transform(transformation)
        Next
    End Sub

End Class


''' <summary>
''' Each set in the list is written as a CalcPointSet element with no namespace.
''' </summary>
<CollectionDataContract(Namespace:="",
                        ItemName:="CalcPointSet")>
Public Class CalcPointSetList
    Inherits List(Of CalcPointSet)
End Class

''' <summary>
''' The KnownType entries let the serialiser read and write these concrete point classes through the
''' ICalcPoint element type. Serialising a point of any other class would need another entry here.
''' </summary>
<KnownType(GetType(IlluminanceCalcPoint))>
<KnownType(GetType(SingleValueCalcPoint))>
<KnownType(GetType(SingleValueDirectionalCalcPoint))>
<CollectionDataContract(Namespace:="", ItemName:="CalcPoint")>
<KnownType(GetType(MultiValueCalcPoint))>
<KnownType(GetType(MultiValueDirectionalCalcPoint))>
Public Class CalcPointsList
    Inherits List(Of ICalcPoint)
End Class

<CollectionDataContract(Namespace:="", ItemName:="Value")>
Public Class ValuesList
    Inherits List(Of Double)

End Class

End Namespace

''' <summary>
''' All values are fixed at construction; nothing here recomputes if the source sequence changes
''' later.
''' </summary>
Public Class CalcPointsStatistics

    Private _Count As Integer

    Private _RangeMin As Double, _RangeMax As Double
    Private _PointsInRange As Integer


    Private _Average, _Minimum, _Maximum As Double

    ''' <summary>
    ''' Without explicit bounds the range is 0 to 0, so PointsInRange counts only values exactly
    ''' equal to zero.
    ''' </summary>
    Public Sub New(values As IEnumerable(Of Double))
        Calculate(values)
    End Sub
    Public Sub New(values As IEnumerable(Of Double), rangeMin As Double, rangeMax As Double)
        _RangeMin = rangeMin
        _RangeMax = rangeMax
        Calculate(values)
    End Sub
    ''' <summary>
    ''' The sequence is enumerated once per aggregate, so a lazily produced sequence must yield the
    ''' same items each time. With no values, every statistic stays at zero.
    ''' </summary>
    Private Sub Calculate(values As IEnumerable(Of Double))
        _Count = values.Count
        If _Count > 0 Then
            _Average = values.Average
            _Minimum = values.Min
            _Maximum = values.Max
            ' Both bounds are inclusive. For example, values 1, 5, 10 with range 5 to 10 give 2.
            _PointsInRange = values.Count(Function(x) x >= _RangeMin AndAlso x <= _RangeMax)
        End If

    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _Count
        End Get
    End Property

    Public ReadOnly Property Average As Double
        Get
            Return _Average
        End Get
    End Property

    Public ReadOnly Property Minimum As Double
        Get
            Return _Minimum
        End Get
    End Property

    Public ReadOnly Property Maximum As Double
        Get
            Return _Maximum
        End Get
    End Property

    ''' <summary>
    ''' For example, with average 300 and minimum 150 this gives 2.0, and MinAvgRatio gives 0.5.
    ''' </summary>
    Public ReadOnly Property AvgMinRatio As Double?
        Get
            Return CalculateRatio(Average, Minimum)
        End Get
    End Property

    Public ReadOnly Property MinAvgRatio As Double?
        Get
            Return CalculateRatio(Minimum, Average)
        End Get
    End Property

    Public ReadOnly Property AvgMaxRatio As Double?
        Get
            Return CalculateRatio(Average, Maximum)
        End Get
    End Property

    Public ReadOnly Property MaxAvgRatio As Double?
        Get
            Return CalculateRatio(Maximum, Average)
        End Get
    End Property

    Public ReadOnly Property MaxMinRatio As Double?
        Get
            Return CalculateRatio(Maximum, Minimum)
        End Get
    End Property

    Public ReadOnly Property MinMaxRatio As Double?
        Get
            Return CalculateRatio(Minimum, Maximum)
        End Get
    End Property

    ''' <summary>
    ''' A zero denominator yields Nothing rather than an infinity or NaN. This includes every ratio
    ''' of an empty sequence.
    ''' </summary>
    Private Function CalculateRatio(numerator As Double, denominator As Double) As Double?
        If denominator = 0.0 Then
            Return Nothing
        Else
            Return numerator / denominator
        End If

    End Function

    Public ReadOnly Property RangeMin As Double
        Get
            Return _RangeMin
        End Get
    End Property

    Public ReadOnly Property RangeMax As Double
        Get
            Return _RangeMax
        End Get
    End Property

    Public ReadOnly Property PointsInRange As Integer
        Get
            Return _PointsInRange
        End Get
    End Property

    ''' <summary>
    ''' VB's / operator produces a Double here. With a count of zero, the result is NaN rather than
    ''' an exception.
    ''' </summary>
    Public ReadOnly Property PointsInRangeFraction As Double
        Get
            Return _PointsInRange / _Count
        End Get
    End Property

    ''' <summary>
    ''' Lets callers pick a statistic by enum value, which suits callers that choose the statistic
    ''' at run time.
    ''' </summary>
    Default Public ReadOnly Property Value(statistic As StatisticType) As Double?
        Get
            Select Case statistic
                Case StatisticType.Average
                    Return Average
                Case StatisticType.Minimum
                    Return Minimum
                Case StatisticType.Maximum
                    Return Maximum
                Case StatisticType.AvgMinRatio
                    Return AvgMinRatio
                Case StatisticType.MinAvgRatio
                    Return MinAvgRatio
                Case StatisticType.AvgMaxRatio
                    Return AvgMaxRatio
                Case StatisticType.MaxAvgRatio
                    Return MaxAvgRatio
                Case StatisticType.MaxMinRatio
                    Return MaxMinRatio
                Case StatisticType.MinMaxRatio
                    Return MinMaxRatio
            End Select
            ' Any StatisticType not matched above, such as a value with no case here, gives
            ' Nothing.
            Return Nothing
        End Get
    End Property

End Class
