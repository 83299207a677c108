' Shared constants that identify the vendor and product, name the settings folder, and give the
' XML file names holding each manager form's saved settings.
Namespace Valrefen.WeatherData
    Public Class Globals
        Public Const CompanyNameId As String = "Brightfield Photometrics"
        Public Const ProductNameId As String = "ElumTools"
        Public Const SettingsFolderPath As String = "Settings"
        Public Const WeatherSiteManagerFileName As String = "WeatherSiteManagerForm.xml"
        Public Const WeatherStationManagerFileName As String = "WeatherStationManagerForm.xml"
    End Class
End Namespace
