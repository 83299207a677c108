' Converts data to and from zlib format, using ZlibStream from the Ionic library, and reads a text
' entry out of a zip archive. Text is turned into UTF-16 bytes, compressed, and returned as
' Base64. Decompress runs those steps in reverse, so the two must be used as a pair. The byte and
' file methods all push their source through CopyStream into a ZlibStream that wraps the
' destination. Every public method catches its own exceptions, passes them to ShowException, and
' returns Nothing or simply returns.
Imports System.IO
Imports Ionic
Imports Ionic.Zip
Imports Ionic.Zlib

Public NotInheritable Class ValrefenCompression
    Private Sub New()
    End Sub

#Region "Text"

    ''' <summary>
    ''' Compress a text and return a Base64 string.
    ''' </summary>
    Public Shared Function Compress(ByVal text As String) As String
        Try
            ' Encoding.Unicode is UTF-16, so each character takes two bytes before compression,
            ' and Decompress must decode with the same encoding.
            Dim byteData() As Byte = System.Text.Encoding.Unicode.GetBytes(text)
            Dim compressedData() As Byte = CompressData(byteData)
            Return Convert.ToBase64String(compressedData)
        Catch ex As Exception
            ex.ShowException("Could not compress text.")
        End Try

        ' Reached only after an exception has been handled, so callers must check for Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Decompress a Base64 string text to return a text.
    ''' </summary>
    Public Shared Function Decompress(ByVal text As String) As String
        Try
            Dim compressedData() As Byte = Convert.FromBase64String(text)
            Dim decompressedData() As Byte = DecompressData(compressedData)
            Return System.Text.Encoding.Unicode.GetString(decompressedData)
        Catch ex As Exception
            ex.ShowException("Could not decompress text.")
        End Try

        Return Nothing
    End Function

#End Region

#Region "Compress and Decompress Data"

    ''' <summary>
    ''' Compress raw bytes and returns compressed data.
    ''' </summary>
    Public Shared Function CompressData(ByVal data() As Byte) As Byte()
        'http://www.csharpfriends.com/Articles/getArticle.aspx?articleID=254

        Try
            Using sourceStream As New MemoryStream(data)
                Using destinationStream As New MemoryStream()
                    ' The ZlibStream wraps the destination, so bytes written into it come out
                    ' compressed in destinationStream.
                    Using compressor As New ZlibStream(destinationStream, CompressionMode.Compress, CompressionLevel.Default)
                        CopyStream(sourceStream, compressor)
                        ' Closing writes the final zlib block and checksum, so it must come before
                        ' ToArray, or the output would be cut short. ToArray still works on a
                        ' MemoryStream after it is closed.
                        compressor.Close()
                        Return destinationStream.ToArray()
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ex.ShowException("Could not compress data.")
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Decompress raw bytes and returns decompressed data.
    ''' </summary>
    Public Shared Function DecompressData(ByVal data() As Byte) As Byte()
        'http://www.csharpfriends.com/Articles/getArticle.aspx?articleID=254

        Try
            Using sourceStream As New MemoryStream(data)
                Using destinationStream As New MemoryStream
                    ' In Decompress mode the stream is written to, not read from: compressed bytes
                    ' go in and plain bytes land in destinationStream.
                    Using decompressor As New ZlibStream(destinationStream, CompressionMode.Decompress)
                        CopyStream(sourceStream, decompressor)
                        decompressor.Close()
                        Return destinationStream.ToArray
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ex.ShowException("Could not decompress data.")
        End Try

        Return Nothing
    End Function

#End Region

#Region "Compress and Decompress Files"

    ''' <summary>
    ''' Compress a file.
    ''' </summary>
    Public Overloads Shared Sub CompressFile(ByVal fileName As String)
        'http://www.csharpfriends.com/Articles/getArticle.aspx?articleID=254

        CompressOrDecompressFile(fileName, fileName, True)
    End Sub

    ''' <summary>
    ''' Compress a file.
    ''' </summary>
    Public Overloads Shared Sub CompressFile(ByVal inputFileName As String, ByVal outputFileName As String)
        'http://www.csharpfriends.com/Articles/getArticle.aspx?articleID=254

        CompressOrDecompressFile(inputFileName, outputFileName, True)
    End Sub

    ''' <summary>
    ''' Decompress a file.
    ''' </summary>
    Public Overloads Shared Sub DecompressFile(ByVal fileName As String)
        'http://www.csharpfriends.com/Articles/getArticle.aspx?articleID=254

        CompressOrDecompressFile(fileName, fileName, False)
    End Sub

    ''' <summary>
    ''' Decompress a file.
    ''' </summary>
    Public Overloads Shared Sub DecompressFile(ByVal inputFileName As String, ByVal outputFileName As String)
        'http://www.csharpfriends.com/Articles/getArticle.aspx?articleID=254

        CompressOrDecompressFile(inputFileName, outputFileName, False)
    End Sub

    Private Shared Sub CompressOrDecompressFile(ByVal inputFileName As String, ByVal outputFileName As String, ByVal compress As Boolean)
        Dim overwrite As Boolean = False
        Try
            ' When input and output are the same path, the result goes to a temporary file first,
            ' because opening the output with FileMode.Create would empty the input before it is
            ' read.
            If inputFileName = outputFileName Then
                outputFileName = Path.GetTempFileName
                overwrite = True
            End If

            Using sourceStream As FileStream = New FileStream(inputFileName, FileMode.Open)
                Using destinationStream As FileStream = New FileStream(outputFileName, FileMode.Create)
                    Dim decompressor As ZlibStream

                    If compress = True Then
                        decompressor = New ZlibStream(destinationStream, CompressionMode.Compress, CompressionLevel.Default)
                    Else
                        decompressor = New ZlibStream(destinationStream, CompressionMode.Decompress)
                    End If

                    CopyStream(sourceStream, decompressor)
                    ' The ZlibStream is closed before the file stream so that its last block
                    ' reaches the file.
                    decompressor.Close()
                    destinationStream.Close()
                    sourceStream.Close()
                End Using
            End Using

            If overwrite = True Then
                ' The temporary result replaces the original only after the whole copy has worked,
                ' so a failure leaves the input file as it was.
                File.Copy(outputFileName, inputFileName, True)
                File.Delete(outputFileName)
            End If
        Catch ex As Exception
            ' Only a temporary file is removed on failure. An explicit output file is left behind,
            ' possibly partly written.
            If overwrite = True Then
                Try
                    File.Delete(outputFileName)
                Catch
                End Try
            End If

            If compress = True Then
                ex.ShowException("Could not compress file:  " & vbCrLf & inputFileName)
            Else
                ex.ShowException("Could not decompress file:  " & vbCrLf & inputFileName)
            End If
        End Try
    End Sub

#End Region

    Private Shared Sub CopyStream(ByRef input As Stream, ByRef output As Stream)
        ' A 32,768-byte buffer, which is 4096 times 8.
        Const BufferSize As Integer = (4096 * 8)
        Dim data(BufferSize - 1) As Byte

        Dim readCount As Integer = input.Read(data, 0, data.Length)

        ' Read returns 0 at the end of the stream, which ends the loop. A shorter read writes only
        ' readCount bytes, so stale buffer bytes are never copied.
        Do Until readCount <= 0
            output.Write(data, 0, readCount)
            readCount = input.Read(data, 0, data.Length)
        Loop

        output.Flush()
    End Sub


#Region "Extract Files From Archive"

    Public Shared Function GetFileContentsFromArchive(ByVal archiveFilePath As String, ByVal embeddedFileName As String) As String
        'http://dotnetzip.codeplex.com/wikipage?title=CS-Examples#filesInGlobalNamespace

        Try
            Using zip As ZipFile = ZipFile.Read(archiveFilePath)
                For Each e As ZipEntry In zip
                    ' Only the file-name part of embeddedFileName is compared, so
                    ' "docs\readme.txt" is matched against an entry named "readme.txt". The first
                    ' matching entry wins.
                    If e.FileName = Path.GetFileName(embeddedFileName) Then
                        Dim memoryStream As New System.IO.MemoryStream
                        e.Extract(memoryStream)
                        ' Extract leaves the position at the end, so it is rewound before reading.
                        memoryStream.Seek(0, System.IO.SeekOrigin.Begin)
                        ' StreamReader assumes UTF-8 unless the entry starts with a byte order
                        ' mark.
                        Dim reader As New System.IO.StreamReader(memoryStream)
                        Return reader.ReadToEnd
                    End If
                Next
            End Using

            ' No entry matched.
            Return Nothing
        Catch ex As Exception
            ex.ShowException("Could not extract file contents from archive.")
        End Try

        Return Nothing
    End Function

#End Region

End Class
