Imports System.IO

Public NotInheritable Class PathUtilities
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Tries to acquire a given directory and shows the user any errors.
    ''' </summary>
    ''' <param name="folderPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AcquireFolder(ByVal folderPath As String) As DirectoryInfo
        Try
            Dim folder As New DirectoryInfo(folderPath)
            ' Failures are shown to the user here. Callers only see Nothing and must check for it.
            If Not folder.Exists Then folder.Create()

            Return folder
        Catch ex As Exception
            ex.ShowException("Could not create directory:" & vbCrLf & folderPath)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True if the given path is on a fixed drive, False otherwise.
    ''' </summary>
    ''' <param name="checkPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function PathIsOnFixedDrive(ByVal checkPath As String) As Boolean
        Dim checkDrive As String = Path.GetPathRoot(checkPath)
        Dim drives() As DriveInfo = IO.DriveInfo.GetDrives()

        For Each d As DriveInfo In drives
            ' GetPathRoot gives a form like "C:\", which matches DriveInfo.Name, and the
            ' comparison ignores case. Relative and network share paths match no drive and
            ' return False.
            If String.Equals(d.Name, checkDrive, StringComparison.OrdinalIgnoreCase) Then
                Return (d.DriveType = DriveType.Fixed)
            End If
        Next

        Return False
    End Function
End Class
