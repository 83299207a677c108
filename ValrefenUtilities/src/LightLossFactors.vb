' Combines light loss factors into a total by multiplying their values. In advanced mode the total
' follows the factors: it is recomputed when the mode turns on, when the list is replaced, and
' when any item raises PropertyChanged through the list's ItemNotifyPropertyChanged event. Outside
' advanced mode the total is set directly and the factors do not affect it. Two flags mirror the
' mode, marking the total read-only and the factors enabled whenever the total is derived.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Public Class LightLossFactors
    Implements ComponentModel.INotifyPropertyChanged

#Region " INotifyPropertyChanged Implementation "
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Notifies listeners that a property has changed.
    ''' </summary>
    ''' <param name="propertyName">The name of the property that has changed.</param>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

#Region " Properties/Variables (Public) "
    Public Sub New(ByVal factors As LoopedListWithEvents(Of LightLossFactor))
        _Factors = factors
        _TotalLightLossFactor = Calculate()
        ' Setting the mode through the property rather than the field also sets the read-only and
        ' enabled flags to match.
        AdvancedMode = True
    End Sub
    ''' <summary>
    ''' Builds in simple mode with the seven default factors, each at 1, and a total given directly.
    ''' </summary>
    Public Sub New(ByVal totalLightLossFactor As Double)
        _Factors = CreateLightLossFactors()
        _TotalLightLossFactor = totalLightLossFactor
        ' Turning the mode off keeps the given total instead of replacing it with the product of
        ' the default ones.
        AdvancedMode = False
    End Sub

    Private _TotalLightLossFactor As Double
    Public Property TotalLightLossFactor As Double
        Get
            Return _TotalLightLossFactor
        End Get
        Set(value As Double)
            _TotalLightLossFactor = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name.RemoveLeft("set_"))
        End Set
    End Property
    ''' <summary>
    ''' WithEvents lets Factors_ItemNotifyPropertyChanged follow whichever list the field holds,
    ''' including one assigned later through Factors.
    ''' </summary>
    Private WithEvents _Factors As LoopedListWithEvents(Of LightLossFactor)
    Public Property Factors As LoopedListWithEvents(Of LightLossFactor)
        Get
            Return _Factors
        End Get
        Set(value As LoopedListWithEvents(Of LightLossFactor))
            _Factors = value
            ' In advanced mode a new list replaces the total with its product; for example, values
            ' 0.9 and 0.8 give 0.72.
            If AdvancedMode Then TotalLightLossFactor = Calculate()
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name.RemoveLeft("set_"))
        End Set
    End Property
    Private _AdvancedMode As Boolean
    Public Property AdvancedMode As Boolean
        Get
            Return _AdvancedMode
        End Get
        Set(value As Boolean)
            _AdvancedMode = value
            ' Turning advanced mode on sets the total to the factors' product through the property,
            ' so a bound total shows it. Turning advanced mode off keeps the last total.
            If _AdvancedMode Then TotalLightLossFactor = Calculate()

            ' Both flags always equal the mode: in advanced mode the total is derived, so it is
            ' marked read-only and the factors are enabled.
            TotalLightLossFactorReadOnly = _AdvancedMode
            FactorsEnabled = _AdvancedMode
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name.RemoveLeft("set_"))
        End Set
    End Property
    Private _TotalLightLossFactorReadOnly As Boolean
    Public Property TotalLightLossFactorReadOnly As Boolean
        Get
            Return _TotalLightLossFactorReadOnly
        End Get
        Private Set(value As Boolean)
            _TotalLightLossFactorReadOnly = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name.RemoveLeft("set_"))
        End Set
    End Property
    Private _FactorsEnabled As Boolean
    Public Property FactorsEnabled As Boolean
        Get
            Return _FactorsEnabled
        End Get
        Private Set(value As Boolean)
            _FactorsEnabled = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name.RemoveLeft("set_"))
        End Set
    End Property
    Public Property BallastFactor As LightLossFactor
        Get
            ' Finds the ballast entry by its type rather than its position; CreateLightLossFactors
            ' adds exactly one.
            Return Factors.First(Function(x) x.FactorType = LightLossFactorType.BallastFactor)
        End Get
        Set(value As LightLossFactor)
            Dim b As LightLossFactor = Factors.First(Function(x) x.FactorType = LightLossFactorType.BallastFactor)
            ' Puts the new factor at the old one's index, so the list order is kept.
            Me.Factors(Me.Factors.IndexOf(b)) = value
        End Set
    End Property
#End Region

#Region " Methods & Functions "
    ''' <summary>
    ''' Builds the seven standard factors, each starting at 1, so their product is 1 until values
    ''' are edited.
    ''' </summary>
    Public Shared Function CreateLightLossFactors() As LoopedListWithEvents(Of LightLossFactor)
        'Loss factors
        Dim lossFactors As New LoopedListWithEvents(Of LightLossFactor)
        lossFactors.Add(New LightLossFactor(LightLossFactorType.TemperatureFactor, "Temperature Factor", "TF"))
        lossFactors.Add(New LightLossFactor(LightLossFactorType.VoltageFactor, "Voltage Factor", "VF"))
        lossFactors.Add(New LightLossFactor(LightLossFactorType.BallastFactor, "Ballast Factor", "BF"))
        lossFactors.Add(New LightLossFactor(LightLossFactorType.LampTiltFactor, "Lamp Tilt Factor", "LTF"))
        lossFactors.Add(New LightLossFactor(LightLossFactorType.SurfaceDirtDepreciation, "Surface Dirt Depreciation", "SDD"))
        lossFactors.Add(New LightLossFactor(LightLossFactorType.LampLumenDepreciation, "Lamp Lumen Depreciation", "LLD"))
        lossFactors.Add(New LightLossFactor(LightLossFactorType.LuminaireDirtDepreciation, "Luminaire Dirt Depreciation", "LDD"))
        Return lossFactors
    End Function

    Private Sub ResetFactors()
        For Each factor As LightLossFactor In Factors
            factor.Value = 1
        Next
    End Sub
    ''' <summary>
    ''' Multiplies every factor value, starting from 1, so an empty list gives 1; for example, 0.95,
    ''' 0.9 and 0.8 give 0.684.
    ''' </summary>
    Private Function Calculate() As Double
        Dim returnval As Double = 1
        For Each factor As LightLossFactor In Factors
            returnval *= factor.Value
        Next

        Return returnval
    End Function
    Private Sub Factors_ItemNotifyPropertyChanged(ByVal sender As LightLossFactor, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _Factors.ItemNotifyPropertyChanged
        ' Item edits update the total only in advanced mode; otherwise the directly set total
        ' stands.
        If AdvancedMode Then TotalLightLossFactor = Calculate()
    End Sub
#End Region
End Class
