' Holds program-wide flags and folders. Initialize must run first: it enables visual styles and
' prepares the shared data folder before Initialized reports True.
Imports System.IO
Imports System.Windows.Forms

Namespace Globals
Public Module Globals
    Public DebugFlag As Boolean
    Public DebugText As String

    Private _ProgramDataFolder As DirectoryInfo
    Private _UserDataFolder As DirectoryInfo

    Private _Initialized As Boolean
    Public Sub Initialize()
        Application.EnableVisualStyles()

        _ProgramDataFolder = New IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))
        ' Reuses the subfolder if it already exists, and the field then points at that subfolder
        ' rather than the base folder.
        _ProgramDataFolder = _ProgramDataFolder.CreateSubdirectory(AssemblyData.Name)

        _Initialized = True
    End Sub
    Public ReadOnly Property Initialized As Boolean
        Get
            Return _Initialized
        End Get
    End Property
End Module
End Namespace
