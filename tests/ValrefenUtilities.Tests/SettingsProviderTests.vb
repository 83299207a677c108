Imports System.IO
Imports System.Runtime.Serialization

<DataContract(Namespace:="")>
Public Class TestSettings
    <DataMember> Public Property Value As Integer = 1
End Class

''' <summary>
''' Settings are stored per product version; a new version takes over the newest older file.
''' </summary>
Public Class SettingsProviderTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID suffix gives each test instance its own settings folder under local application
    ''' data, so runs never read each other's files and Dispose can delete that whole folder.
    ''' </summary>
    Private ReadOnly company As String = "ValrefenTests" & Guid.NewGuid().ToString("N")

    ''' <summary>
    ''' The upgrade flag goes straight into the provider info; in the first test it decides whether
    ''' a version with no file of its own takes over an older file.
    ''' </summary>
    Private Function Provider(version As String, upgrade As Boolean) As ValrefenSettingsProvider(Of TestSettings)
        Return New ValrefenSettingsProvider(Of TestSettings)(New ValrefenSettingsProviderInfo(company, "Product", New Version(version), "settings.xml", upgrade))
    End Function

    <Fact>
    Public Sub Load_UpgradesFromThePreviousVersionAndSavesIt()
        Provider("1.0", False).Save(New TestSettings With {.Value = 7})

        Dim current = Provider("2.0", True)
        ' With upgrade on, 2.0 reads the 1.0 file and then writes its own file. With upgrade off,
        ' 3.0 still gets the default Value of 1.
        Assert.Equal(7, current.Load().Value)
        Assert.True(File.Exists(current.Info.SettingsPath))
        Assert.Equal(1, Provider("3.0", False).Load().Value)
    End Sub

    <Fact>
    Public Sub ResetToPreviousVersion_FallsBackToTheNextOlderFile()
        Provider("1.0", False).Save(New TestSettings With {.Value = 5})
        Dim current = Provider("3.0", False)

        ' Only 1.0 has a file, so resetting 3.0 to versions before 2.0 finds it and returns 5.
        ' Load afterwards also gives 5.
        Assert.Equal(5, current.ResetToPreviousVersion(New Version("2.0")).Value)
        Assert.Equal(5, current.Load().Value)
        ' Nothing older than 0.4 exists, so the reset returns Nothing.
        Assert.Null(Provider("0.5", False).ResetToPreviousVersion(New Version("0.4")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), company)
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub
End Class
