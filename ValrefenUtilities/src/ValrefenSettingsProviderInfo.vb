Imports System.IO

''' <summary>
'''   Implements settings provider information for the user settings store used
'''   with the Settings framework. Stores an instance of the specified
'''   SettingsProviderInfo and provides read-only access to its properties. Also
'''   uses the specified information to determine the full file path to use for
'''   settings reading and writing.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class ValrefenSettingsProviderInfo

#Region "  Properties  "

    ''' <summary>
    ''' The fullpath to settings file.  By default, is built from the other properties.
    ''' </summary>
    ''' <returns></returns>
    Public Property OverrideFilePath As String

    ''' <summary>
    ''' Company or other umbrella-entity for use in paths
    ''' </summary>
    ''' <returns></returns>
    Public Property CompanyName As String

    ''' <summary>
    ''' Product or other user-friendly description for use in paths.
    ''' </summary>
    ''' <returns></returns>
    Public Property ProductName As String

    ''' <summary>
    ''' Version-number for use in paths.
    ''' </summary>
    ''' <returns></returns>
    Public Property ProductVersion As Version

    ''' <summary>
    ''' Relative path of settings-file below version-number.
    ''' </summary>
    ''' <returns></returns>
    Public Property RelativeFolderPath As String

    ''' <summary>
    ''' Fronting-convenience wrapper to ProductVersion.
    ''' </summary>
    ''' <returns></returns>
    Public Property ProductVersionString As String
        Get
            ' ProductVersion must be set before this is read. The override-path constructor leaves
            ' it Nothing.
            Return Me.ProductVersion.ToString
        End Get
        Set(value As String)
            ' The string must parse as a Version with two to four numeric parts, such as "2.1.0".
            ' A null or malformed value throws here instead of storing anything.
            Me.ProductVersion = New Version(value)
        End Set
    End Property

    ''' <summary>
    ''' Whether to upgrade settings from previous versions.
    ''' </summary>
    ''' <returns></returns>
    Public Property Upgrade As Boolean

    ''' <summary>
    ''' Name of settings file.
    ''' </summary>
    ''' <returns></returns>
    Public Property Filename As String

#End Region

#Region "  Read-Only Properties  "

    ''' <summary>
    ''' Gets the base file path as a combination of the local
    ''' application data folder and the 
    ''' company and product name.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Private ReadOnly Property BasePath() As String
        Get
            ' CompanyName and ProductName must both be set, because Path.Combine rejects a null
            ' part. Example: LocalApplicationData\CompanyName\ProductName.
            Dim fullPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), Me.CompanyName, Me.ProductName)

            Return fullPath
        End Get
    End Property

    ''' <summary>
    ''' Gets the full path to the settings file using the 
    ''' base path combined with the current product version.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property SettingsPath() As String
        Get
            ' An override path wins outright. Company, product, version and folder settings are
            ' then ignored.
            If String.IsNullOrEmpty(Me.OverrideFilePath) Then
                Return BuildFullPath(Me.ProductVersion)
            Else
                Return Me.OverrideFilePath
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the file path for the settings file for the 
    ''' previous version of the software.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property PreviousVersionSettingsPath() As String
        Get
            ' GetPreviousVersion returns an empty Version (0.0) when no earlier version folder
            ' exists. That is the value tested for below.
            Dim path As Version = GetPreviousVersion(Me.ProductVersion)

            ' Build the file path for the version.  Check
            ' to see if the new version is returned, in which
            ' case we have no prior version.
            If path Is Nothing OrElse path = New Version Then
                Return Nothing
            Else
                Return BuildFullPath(path)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the file path for the settings file for a specific software version.
    ''' </summary>
    ''' <param name="version">The software version for which to get the previous settings path.</param>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property PreviousVersionSettingsPath(ByVal version As Version) As String
        Get
            ' This only builds the path. It does not check that the version folder or file exists.
            Return BuildFullPath(version)
        End Get
    End Property

#End Region

#Region "  Constructors  "

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The last string becomes Filename. RelativeFolderPath stays empty, so the file sits directly
    ''' under the version folder.
    ''' </summary>
    Public Sub New(ByVal companyName As String, ByVal productName As String, ByVal productVersion As Version, ByVal relativeSettingsPath As String, ByVal upgrade As Boolean)
        Me.CompanyName = companyName
        Me.ProductName = productName
        Me.ProductVersion = productVersion
        Me.Upgrade = upgrade
        Me.Filename = relativeSettingsPath

    End Sub

    Public Sub New(ByVal companyName As String, ByVal productName As String, ByVal productVersion As Version, ByVal folderName As String, ByVal relativeSettingsPath As String, ByVal upgrade As Boolean)
        Me.CompanyName = companyName
        Me.ProductName = productName
        Me.ProductVersion = productVersion
        Me.RelativeFolderPath = folderName
        Me.Upgrade = upgrade
        Me.Filename = relativeSettingsPath

    End Sub

    ''' <summary>
    ''' Only SettingsPath is meaningful from this constructor. Company, product and version are
    ''' never set.
    ''' </summary>
    Public Sub New(ByVal overrideFilePath As String)
        Me.OverrideFilePath = overrideFilePath

    End Sub

#End Region

#Region "  Methods  "

    ''' <summary>
    ''' Builds the full path for the configuration file that the client
    ''' uses with the specified version.  
    ''' </summary>
    ''' <param name="version">The version for which to build the path.</param>
    ''' <returns>The path for the configuration file.</returns>
    ''' <remarks></remarks>
    Private Function BuildFullPath(ByVal version As Version) As String
        Dim fullPath As String
        If String.IsNullOrEmpty(Me.RelativeFolderPath) Then
            fullPath = Path.Combine(Me.BasePath, version.ToString, Me.Filename)
        Else
            fullPath = Path.Combine(Me.BasePath, version.ToString, Me.RelativeFolderPath, Me.Filename)
        End If

        Return fullPath
    End Function

    ''' <summary>
    ''' Given a starting version number, returns the last known version
    ''' number in the local application data folder.  This is used
    ''' when migrating users settings when deploying a new version of the 
    ''' software.
    ''' </summary>
    ''' <param name="startVersion">The version to use as the starting point.  This is most often
    ''' the Me.ProductVersion value.</param>
    ''' <returns>The most recently used Version number before the starting version, or an empty
    ''' <c cref="Version">version</c>
    ''' if no previous versions exist.</returns>
    ''' <remarks></remarks>
    Public Function GetPreviousVersion(ByVal startVersion As Version) As Version
        ' A Nothing start yields Nothing, not the empty Version that PreviousVersionSettingsPath
        ' compares against.
        If startVersion Is Nothing Then
            Return Nothing
        End If

        Dim dir As DirectoryInfo
        ' Starting from 0.0 means any parsed folder beats it. If none qualifies, 0.0 is returned
        ' as the "no previous version" marker.
        Dim ver As Version = New Version
        Dim newVer As Version
        Dim verDir As DirectoryInfo

        dir = New DirectoryInfo(Me.BasePath)

        ' Only look if the directory exists
        If dir.Exists Then
            ' Enumerate through the folders, finding the most 
            ' recent version number before this one
            For Each verDir In dir.GetDirectories
                ' The directory must contain at least one period
                ' to be at least a two-part version number 
                ' (ie, 1.0), otherwise we would get false "versions"
                ' for any folder in there with a number in it.
                ' we also don't care about older versions, so look only
                ' for newer version numbers.
                If verDir.Name.Contains(".") Then
                    Try
                        newVer = New Version(verDir.Name)
                        ' The match must be strictly below startVersion, so the current version's
                        ' own folder is never chosen. Example: folders 1.0, 1.2 and 2.0 with start
                        ' 1.5 give 1.2. Unset parts compare lowest, so 1.2 sorts below 1.2.0.0.
                        If ((newVer > ver) AndAlso (newVer < startVersion)) Then
                            ver = newVer
                        End If

                    Catch ex As Exception
                        ' An exception is thrown if the directory name
                        ' cannot be converted to a valid version number,
                        ' which isn't a big deal ... Just means we skip
                        ' this folder.
                    End Try
                End If
            Next
        End If

        ' If the base folder is missing, or holds no earlier version, this is still 0.0.
        Return ver

    End Function

#End Region

End Class
