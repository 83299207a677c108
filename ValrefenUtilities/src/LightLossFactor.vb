' Represents one named light loss multiplier of a given kind. Type, name and abbreviation are
' fixed at construction, and only Value can change. Each change to Value raises PropertyChanged,
' so a containing list can react, as LightLossFactors does when it recomputes its product.
Imports System.Runtime.CompilerServices

Public Class LightLossFactor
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
    Private _FactorType As LightLossFactorType
    Public ReadOnly Property FactorType As LightLossFactorType
        Get
            Return _FactorType
        End Get
    End Property
    Private _Name As String
    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property
    Private _Abbreviation As String
    Public ReadOnly Property Abbreviation As String
        Get
            Return _Abbreviation
        End Get
    End Property
    Private _Value As Double
    Public Property Value As Double
        Get
            Return _Value
        End Get
        Set(value As Double)
            _Value = value
            ' Inside the setter the current method is named set_Value, so stripping the prefix
            ' gives Value, the property name listeners expect.
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name.RemoveLeft("set_"))
        End Set
    End Property
#End Region

#Region " Methods & Functions (Public) "
    Public Sub New(ByVal factortype As LightLossFactorType, ByVal name As String, ByVal abbreviation As String)
        _FactorType = factortype
        _Name = name
        _Abbreviation = abbreviation
        ' A value of 1 leaves a product of factors unchanged, so a factor built without a value
        ' starts neutral.
        _Value = 1
    End Sub
    Public Sub New(ByVal factortype As LightLossFactorType, ByVal name As String, ByVal abbreviation As String, ByVal value As Double)
        _FactorType = factortype
        _Name = name
        _Abbreviation = abbreviation
        ' Set through the field, so no PropertyChanged is raised during construction.
        _Value = value
    End Sub
#End Region
End Class
