Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text

Public Module StringExtensions
    ''' <summary>
    ''' Remove an initial text portion of a string and return the result.
    ''' </summary>
    ''' <param name="str"></param>
    ''' <param name="text"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension>
    Public Function RemoveLeft(str As String, text As String) As String
        ' StartsWith compares with the current culture here. Only one leading occurrence is
        ' removed, and an empty text leaves str unchanged.
        If str.StartsWith(text) Then
            Return str.Remove(0, text.Length)
        Else
            Return str
        End If
    End Function
    ''' <summary>
    ''' Remove a final text portion of a string and return the result.
    ''' </summary>
    ''' <param name="str"></param>
    ''' <param name="text"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension>
    Public Function RemoveRight(str As String, text As String) As String
        ' EndsWith compares with the current culture here. Only one trailing occurrence is
        ' removed.
        If str.EndsWith(text) Then
            Return str.Substring(0, str.Length - text.Length)
        Else
            Return str
        End If
    End Function
    ''' <summary>
    ''' Remove all characters in a file NAME that are not allowed. Does not check if the path is OK.
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension>
    Public Function RemoveInvalidFileNameCharacters(ByVal filename As String) As String
        Dim invalidChars() As Char = Path.GetInvalidFileNameChars

        For Each c In invalidChars
            ' Replacing with Nothing deletes the character. Directory separators are invalid in
            ' file names, so they are removed too. Example: "a:b?.txt" becomes "ab.txt".
            filename = filename.Replace(c.ToString, Nothing)
        Next

        Return filename
    End Function
    ''' <summary>
    ''' Remove all characters in a file PATH that are not allowed
    ''' </summary>
    ''' <param name="folderpath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension>
    Public Function RemoveInvalidFilePathCharacters(ByVal folderpath As String) As String
        Dim invalidChars() As Char = Path.GetInvalidPathChars

        For Each c In invalidChars
            folderpath = folderpath.Replace(c.ToString, Nothing)
        Next

        Return folderpath
    End Function
    ''' <summary>
    ''' Removes all characters from both the file path and the filename that are not allowed.
    ''' </summary>
    ''' <param name="filepath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension>
    Public Function RemoveInvalidFilePathAndFileNameCharacters(ByVal filepath As String) As String
        ' Each part is cleaned with its own rule set, then the parts are rejoined.
        Dim cleanPath As String = RemoveInvalidFilePathCharacters(filepath)
        Return IO.Path.Combine(RemoveInvalidFilePathCharacters(Path.GetDirectoryName(cleanPath)), _
                               RemoveInvalidFileNameCharacters(Path.GetFileName(cleanPath)))
    End Function
    ''' <summary>
    ''' Get the path of filepath relative to basepath
    ''' </summary>
    ''' <param name="filepath"></param>
    ''' <param name="basepath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension>
    Public Function GetRelativePath(ByVal filepath As String, ByVal basepath As String) As String
        ' Both paths must be absolute. The base is treated as a file unless it ends with a
        ' separator. From C:\a\b\ the file C:\a\b\c\d.txt is c/d.txt, but from C:\a\b it is
        ' b/c/d.txt.
        Dim baseUri As New Uri(basepath)
        Dim fileUri As New Uri(filepath)

        ' MakeRelativeUri uses forward slashes and escapes characters such as spaces as %20.
        ' Unescaping restores those characters, and the slashes stay.
        Dim relativePath As String = Uri.UnescapeDataString(baseUri.MakeRelativeUri(fileUri).ToString)
        Return relativePath
    End Function
    ''' <summary>
    ''' Extension that does some magic on a string to make it ASCII
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension>
    Public Function ToASCII(ByVal str As String) As String
        ' The ASCII encoder replaces each non-ASCII character with '?'. Leading and trailing white
        ' space is then trimmed.
        Return System.Text.Encoding.ASCII.GetString(System.Text.Encoding.ASCII.GetBytes(str)).Trim()
    End Function
    ''' <summary>
    ''' Write a string to a file, constructing necessary folders along the way.
    ''' </summary>
    ''' <param name="contents"></param>
    ''' <param name="filepath"></param>
    ''' <remarks></remarks>
    <Extension()>
    Public Function WriteToFile(contents As String, filepath As String) As Boolean
        Try
            ' AcquireFolder shows its own error and returns Nothing, so no second message is shown
            ' here.
            Dim folder As DirectoryInfo = PathUtilities.AcquireFolder(IO.Path.GetDirectoryName(filepath))
            If folder Is Nothing Then Return False

            ' Any existing file is overwritten.
            IO.File.WriteAllText(filepath, contents)
            Return True
        Catch ex As Exception
            Dim message As String = "Could not write file:"
            ' AddLine takes str ByRef, so message itself is extended.
            message.AddLine(filepath)
            ex.ShowException(message)
            Return False
        End Try
    End Function

    <Extension>
    Public Sub AddLine(ByRef str As String)
        ' ByRef lets the call change the caller's variable. When it is called on an expression
        ' rather than a variable, the result is lost.
        str &= vbCrLf
    End Sub
    <Extension>
    Public Sub AddLine(ByRef str As String, ByVal text As String)
        str &= vbCrLf & text
    End Sub
    <Extension>
    Public Sub AddLine(ByRef str As String, ByVal text As String, ByVal ParamArray args As Object())
        str &= vbCrLf & String.Format(text, args)
    End Sub
End Module
