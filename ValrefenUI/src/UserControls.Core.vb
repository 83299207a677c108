Imports CoreLightLossFactor = Valrefen.Core.LightLossFactor
Imports CoreLightLossFactors = Valrefen.Core.LightLossFactors
Imports CoreSettingsProviderInfo = Valrefen.Core.ValrefenSettingsProviderInfo
Imports UtilitiesLightLossFactor = Valrefen.Utilities.LightLossFactor
Imports UtilitiesLightLossFactors = Valrefen.Utilities.LightLossFactors

' The Valrefen.UserControls forms keep their settings through Valrefen.Utilities, while the C#
' parts hand in those of Valrefen.Core: the forms below take the latter and pass on the former.

Public Class LuminanceCalculatorForm
    Inherits Valrefen.UserControls.LuminanceCalculatorForm

    ''' <summary>
    ''' The luminance value passes through unchanged; only the settings location is converted, and a
    ''' Nothing info reaches the base as Nothing.
    ''' </summary>
    Public Sub New(luminanceValue As Double, info As CoreSettingsProviderInfo, help As ValrefenHelpTopicProvider)
        MyBase.New(luminanceValue, SettingsConversion.ToUtilities(info), help)
    End Sub
End Class

Public Class ColorBleedForm
    Inherits Valrefen.UserControls.ColorBleedForm

    Public Sub New(value As Double, info As CoreSettingsProviderInfo, help As ValrefenHelpTopicProvider)
        MyBase.New(value, SettingsConversion.ToUtilities(info), help)
    End Sub
End Class

Public Class LightLossFactorsForm
    Inherits Valrefen.UserControls.LightLossFactorsForm

    ''' <summary>
    ''' The base form only ever sees the library's types: both the factors and the settings info are
    ''' converted before the base constructor runs.
    ''' </summary>
    Public Sub New(factors As CoreLightLossFactors, info As CoreSettingsProviderInfo, help As ValrefenHelpTopicProvider)
        MyBase.New(SettingsConversion.ToUtilities(factors), SettingsConversion.ToUtilities(info), help)
    End Sub

    ''' <summary>
    ''' Shadows the base property so callers get Core factors; each read runs ToCore on the base
    ''' form's current factors and so builds new objects, not the ones passed to the constructor.
    ''' </summary>
    Public Shadows ReadOnly Property LightLossFactors As CoreLightLossFactors
        Get
            Return SettingsConversion.ToCore(MyBase.LightLossFactors)
        End Get
    End Property
End Class

Public Module SettingsConversion

    ''' <summary>
    ''' The same settings file, named for Valrefen.Utilities.
    ''' </summary>
    Public Function ToUtilities(info As CoreSettingsProviderInfo) As Valrefen.Utilities.ValrefenSettingsProviderInfo
        If info Is Nothing Then Return Nothing
        ' An override path wins: when OverrideFilePath is non-empty, CompanyName, ProductName, the
        ' version, folder, file name and Upgrade are all ignored.
        If Not String.IsNullOrEmpty(info.OverrideFilePath) Then Return New Valrefen.Utilities.ValrefenSettingsProviderInfo(info.OverrideFilePath)
        Return New Valrefen.Utilities.ValrefenSettingsProviderInfo(info.CompanyName, info.ProductName, info.ProductVersion, info.RelativeFolderPath, info.Filename, info.Upgrade)
    End Function

    ''' <summary>
    ''' The factors (all but the total) and the mode; in simple mode also the given total.
    ''' </summary>
    Friend Function ToUtilities(factors As CoreLightLossFactors) As UtilitiesLightLossFactors
        Dim list As New Valrefen.Utilities.LoopedListWithEvents(Of UtilitiesLightLossFactor)
        ' The Total entry is dropped from the list; in simple mode its value goes across on its
        ' own below, and in advanced mode only the other factors do.
        For Each factor In factors.Factors.Where(Function(f) f.Type <> Valrefen.Core.LightLossFactorType.Total)
            list.Add(New UtilitiesLightLossFactor(ConvertEnum(Of Valrefen.Utilities.LightLossFactorType)(factor.Type), factor.Name, factor.Abbreviation, factor.Value))
        Next
        If factors.AdvancedMode Then Return New UtilitiesLightLossFactors(list)
        Dim result As New UtilitiesLightLossFactors(factors.TotalLightLossFactor.Value)
        ' The list is attached only when non-empty, so an empty Core list leaves the result's
        ' Factors as the simple-mode constructor set them.
        If list.Count > 0 Then result.Factors = list
        Return result
    End Function

    Friend Function ToCore(factors As UtilitiesLightLossFactors) As CoreLightLossFactors
        ' Each factor type is mapped by member name through ConvertEnum, so a Utilities type with
        ' no same-named Core member throws here.
        Dim list = factors.Factors.Select(Function(f) New CoreLightLossFactor(ConvertEnum(Of Valrefen.Core.LightLossFactorType)(f.FactorType), f.Name, f.Abbreviation, f.Value)).ToList()
        If factors.AdvancedMode Then Return New CoreLightLossFactors(list)
        ' Simple mode rebuilds a Total factor from the library's total beside the list; e.g. a
        ' total of 0.8 gives a Total factor of value 0.8 plus the converted factors.
        Return New CoreLightLossFactors(New CoreLightLossFactor(Valrefen.Core.LightLossFactorType.Total, "Total Light Loss Factor", "LLF", factors.TotalLightLossFactor), list)
    End Function

    ''' <summary>
    ''' Maps between the two libraries' enums by member name, not by number: ToString gives the name
    ''' and Enum.Parse looks it up in T, throwing when T has no member of that name.
    ''' </summary>
    Private Function ConvertEnum(Of T)(value As [Enum]) As T
        Return DirectCast([Enum].Parse(GetType(T), value.ToString()), T)
    End Function
End Module
