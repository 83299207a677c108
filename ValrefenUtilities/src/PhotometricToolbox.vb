' Launches an external photometric program that is found at one of two fixed install paths, after
' checking that it is installed and, if asked, that its version is new enough. Every Open overload
' ends in the single-path Open. That Open calls ValidPhotometricToolboxVersion first, which shows
' a modal message form and returns False if the check fails. Otherwise the path is quoted and the
' executable is started through Shell.
Imports System.IO

Public NotInheritable Class PhotometricToolbox
    Private Sub New()
    End Sub
    ''' <summary>
    ''' The disk is checked again on every read, and this property is read several times during one
    ''' Open call. The first of the two fixed paths that exists wins, and Nothing means the program
    ''' is not installed.
    ''' </summary>
    Public Shared ReadOnly Property PhotometricToolboxFileInfo As System.IO.FileInfo
        Get
            If File.Exists("C:\Program Files\Example Vendor\Photometric_Toolbox_PE\Photometric_Toolbox_PE.exe") Then
                Return New FileInfo("C:\Program Files\Example Vendor\Photometric_Toolbox_PE\Photometric_Toolbox_PE.exe")
            ElseIf File.Exists("C:\Program Files (x86)\Example Vendor\Photometric_Toolbox_PE\Photometric_Toolbox_PE.exe") Then
                Return New FileInfo("C:\Program Files (x86)\Example Vendor\Photometric_Toolbox_PE\Photometric_Toolbox_PE.exe")
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Shared ReadOnly Property PhotometricToolboxFileVersion As System.Version
        Get
            ' A missing program reports 0.0, which compares lower than any real required version.
            If PhotometricToolboxFileInfo Is Nothing Then Return New Version("0.0")

            Dim V As FileVersionInfo = FileVersionInfo.GetVersionInfo(PhotometricToolboxFileInfo.FullName)
            Dim v2 As New Version(V.FileVersion)
            Return New Version(v2.Major, v2.Minor)
        End Get
    End Property
    Public Shared Function Open(filePath As String) As Boolean
        Return Open(filePath, Nothing)
    End Function
    Public Shared Function Open(filePath As String, version As Version) As Boolean
        If Not ValidPhotometricToolboxVersion(version) Then Return False

        ' A null or empty path is passed through unchanged, so the program starts with no
        ' argument. Otherwise any embedded quotes are removed and the whole path is wrapped in
        ' quotes, so a path with spaces stays one argument.
        Dim arguments As String = If(String.IsNullOrEmpty(filePath), filePath, """" & filePath.Replace("""", "") & """")
        ' Shell does not wait for the program to exit, so True means only that it was launched.
        Shell(String.Format("""{0}"" {1}", PhotometricToolboxFileInfo.FullName, arguments), AppWinStyle.NormalFocus)

        Return True
    End Function
    Public Shared Function Open(filePaths As List(Of String)) As Boolean
        Return Open(filePaths, Nothing)
    End Function
    Public Shared Function Open(filePaths As List(Of String), version As Version) As Boolean
        ' Starting from Nothing means a null or empty list falls through to a launch with no file
        ' argument.
        Dim str As String = Nothing

        If filePaths IsNot Nothing Then
            For Each s As String In filePaths
                ' Each path is followed by a comma. For example, {"a.ies","b.ies"} becomes
                ' "a.ies,b.ies,", which is then quoted as one argument.
                str &= s & ","
            Next
        End If

        Return Open(str, version)
    End Function
    ''' <summary>
    ''' Besides returning a result, this shows a modal form when it fails. The install check comes
    ''' first, so a missing program is reported even when no version is required.
    ''' </summary>
    Public Shared Function ValidPhotometricToolboxVersion(version As Version) As Boolean
        If PhotometricToolboxFileInfo Is Nothing Then
            Using sf2 As New PhotometricToolboxInfoMsgForm(PhotometricToolboxInfoMsgForm.PTBInfoMessageType.NotInstalled)
                sf2.ShowDialog()
            End Using
            Return False
        ElseIf version Is Nothing Then
            Return True
        End If

        ' For example, installed 3.1 against required 3.2 gives -1, so the wrong-version form is
        ' shown. Installed 3.2 against required 3.1 gives 1, so the check passes.
        Select Case PhotometricToolboxFileVersion.CompareTo(version)
            Case -1
                Using sf As New PhotometricToolboxInfoMsgForm(PhotometricToolboxInfoMsgForm.PTBInfoMessageType.WrongVersion,
                                                              PhotometricToolboxFileVersion.ToString, version.ToString)
                    sf.ShowDialog()
                End Using
                Return False
            Case 0, 1
                Return True
            Case Else
                Return False
        End Select
    End Function
End Class
