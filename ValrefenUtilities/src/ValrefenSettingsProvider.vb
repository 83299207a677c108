Imports Valrefen.Utilities.Serialization
Imports System.Runtime.Serialization
Imports System.IO

''' <summary>
''' A class for managing user settings
''' </summary>
''' <typeparam name="T">Specifies the setting object to use. This must be of type: DataContract.</typeparam>
<DataContract()>
Public Class ValrefenSettingsProvider(Of T As New)

    Private _Info As ValrefenSettingsProviderInfo

    Sub New(info As ValrefenSettingsProviderInfo)
        Me._Info = info
    End Sub

    Public ReadOnly Property Info As ValrefenSettingsProviderInfo
        Get
            Return Me._Info
        End Get
    End Property

    ''' <summary>
    ''' Returns the current user setting.
    ''' </summary>
    Function Load() As T
        ' Order: the current file first, then the previous version when Upgrade is set, then
        ' defaults.
        Dim s As T = Me.LoadSettings(Me._Info.SettingsPath)

        'If load fails, maybe migrate.
        If s Is Nothing Then
            If Me._Info.Upgrade Then s = Me.LoadSettings(Me._Info.PreviousVersionSettingsPath)

            'If still nothing, maybe reset to default.
            If s Is Nothing Then
                ' Defaults are saved immediately, so an unreadable current file is overwritten.
                s = ResetToDefaults()
            Else
                ' Migrated settings are written to the current path so the next Load reads them
                ' directly.
                Me.Save(s)
            End If
        End If

        Return s
    End Function

    Private Function LoadSettings(path As String) As T
        Try
            If IO.File.Exists(path) Then
                Dim valrefenSerializer As New Serialization.ValrefenDataContractSerializer(Of T)()
                ' On a corrupt file, LoadFile reports the error and returns Nothing. Reading
                ' DataObject then throws, which is caught below, so Load falls back.
                Return valrefenSerializer.LoadFile(path).DataObject
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Overwrites the current user setting.
    ''' </summary>
    Public Sub Save(settings As T)
        ' If creating the directory fails, the error is reported and the save is still attempted,
        ' which fails and reports a second time.
        Dim dir As String = IO.Path.GetDirectoryName(Me._Info.SettingsPath)
        If Not IO.Directory.Exists(dir) Then
            Try
                IO.Directory.CreateDirectory(dir)
            Catch ex As Exception
                ex.ShowException("Could not create directory: {0}{1}", vbNewLine, dir)
            End Try
        End If

        Dim valrefenSerializer As New Serialization.ValrefenDataContractSerializer(Of T)()
        ' The file is stamped with the running ProductVersion.
        valrefenSerializer.SaveFile(Me._Info.ProductVersion, settings, Me._Info.SettingsPath) 
    End Sub

    ''' <summary>
    ''' Overwrites the current user setting with the default values.
    ''' </summary>
    Public Function ResetToDefaults() As T
        Dim settings As New T
        Me.Save(settings)
        Return settings
    End Function

    ''' <summary>
    ''' Replaces the current user setting with the most recent previous version setting.
    ''' </summary>
    Function ResetToPreviousVersion() As T
        ' Starts from the version before the current product version.
        Return Me.ResetToPreviousVersion(Me._Info.GetPreviousVersion(Me._Info.ProductVersion))
    End Function

    ''' <summary>
    ''' Replaces the current user setting with the most recent previous version setting including the specified version.
    ''' </summary>
    Function ResetToPreviousVersion(version As Version) As T
        Dim valrefenSerializer As New Serialization.ValrefenDataContractSerializer(Of T)()
        Dim newestSettings As T

        Dim path As String = Me._Info.PreviousVersionSettingsPath(version)
        ' Only the given version and the one before it are tried. If neither file exists, Nothing
        ' is returned and nothing is saved.
        If version IsNot Nothing AndAlso IO.File.Exists(path) Then
            'Load the version specified.
            newestSettings = valrefenSerializer.LoadFile(path).DataObject
        Else
            'Otherwise, load the next older.
            Dim nextVersion As Version = Me._Info.GetPreviousVersion(version)
            Dim nextPath As String = Me._Info.PreviousVersionSettingsPath(nextVersion)
            If nextVersion IsNot Nothing AndAlso IO.File.Exists(nextPath) Then
                newestSettings = valrefenSerializer.LoadFile(nextPath).DataObject
            Else
                Return Nothing
            End If
        End If

        ' The loaded settings replace the current settings file.
        Me.Save(newestSettings)
        Return newestSettings
    End Function

End Class
