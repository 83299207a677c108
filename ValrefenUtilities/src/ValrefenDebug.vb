' Appends timestamped lines of text to the file in DebugOutputPath, and does nothing while no path
' is set. Each Add overload passes down to the level-and-text form.
Imports System.IO

Public Class ValrefenDebug

    Public Property DebugOutputPath As String
    Public ReadOnly Property TimeStamp As String
        Get
            ' CStr(Now) formats the time using the current culture.
            Return CStr(Now) & " : "
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal filePath As String, Optional ByVal clear As Boolean = False)
        DebugOutputPath = filePath
        If clear = True Then ClearFile()
    End Sub

    Public Sub ClearFile()
        If DebugOutputPath Is Nothing Then Return
        ' Writing empty text creates the file if it is missing, or empties it.
        File.WriteAllText(DebugOutputPath, "")
    End Sub

    Public Overloads Sub Add()
        ' Passing Nothing leads to a bare line break with no timestamp.
        Me.Add(Nothing)
    End Sub

    Public Overloads Sub Add(ByVal text As String)
        Me.Add(0, text)
    End Sub

    Public Overloads Sub Add(ByVal level As Integer, ByVal text As String)
        If DebugOutputPath Is Nothing Then Return

        If text Is Nothing Then
            File.AppendAllText(DebugOutputPath, vbNewLine)
        Else
            ' Each level adds two spaces after the timestamp, so level 3 puts six spaces before
            ' the text. Zero or negative levels add none.
            If level > 0 Then
                Dim tab As String = Nothing
                For i As Integer = 1 To level
                    tab &= "  "
                Next

                text = tab & text
            End If

            File.AppendAllText(DebugOutputPath, TimeStamp & text & vbNewLine)
        End If
    End Sub

End Class
