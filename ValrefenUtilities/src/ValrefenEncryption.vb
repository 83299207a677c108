Imports System.Security.Cryptography

''' <summary> 
''' TripleDES encryption that incorporates Unicode strings and file i/o 
''' </summary> 
Public Class ValrefenEncryption
    Dim _TDESProvider As TripleDESCryptoServiceProvider
    Dim MyEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("Unicode")

    ''' <summary> 
    ''' The default constructor will generate both random key and random initialization vector (IV). 
    ''' </summary> 
    Public Sub New()
        _TDESProvider = New TripleDESCryptoServiceProvider()
    End Sub

    ''' <summary> 
    ''' If we have a key on hand (Generated previously) then use it with an IV taken from it, so a new instance with the same key decrypts what this one encrypted 
    ''' </summary> 
    Public Sub New(ByVal Key As String)
        Dim MD5 As New MD5CryptoServiceProvider
        _TDESProvider = New TripleDESCryptoServiceProvider()
        _TDESProvider.Key = MD5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(Key))
        _TDESProvider.IV = MD5.ComputeHash(_TDESProvider.Key).Take(8).ToArray()
    End Sub

    ''' <summary> 
    ''' If we have a key and IV on hand (Generated previously) then initialize both 
    ''' </summary> 
    Public Sub New(ByVal Key As String, ByVal IV As Byte())
        Dim MD5 As New MD5CryptoServiceProvider
        _TDESProvider = New TripleDESCryptoServiceProvider()
        _TDESProvider.Key = MD5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(Key))
        _TDESProvider.IV = IV
    End Sub

    ''' <summary> 
    ''' Encrypt a string and get a base64 string 
    ''' </summary> 
    ''' <param name="text"></param> 
    ''' <returns></returns> 
    Public Function Encrypt(ByVal text As String) As String
        Dim data() As Byte = MyEncoding.GetBytes(text)
        Return EncryptData(data)
    End Function

    ''' <summary> 
    ''' Encrypt array of bytes and get a encrypted base64 string 
    ''' </summary> 
    ''' <param name="data"></param> 
    ''' <returns></returns> 
    Public Function EncryptData(ByVal data() As Byte) As String
        Try
            Using _Mem As New IO.MemoryStream()
                Using CryptoStream As New CryptoStream(_Mem, _TDESProvider.CreateEncryptor(_TDESProvider.Key, _TDESProvider.IV), CryptoStreamMode.Write)
                    CryptoStream.Write(data, 0, data.Length)
                    CryptoStream.FlushFinalBlock()
                    Return Convert.ToBase64String((_Mem.ToArray()))
                End Using
            End Using
        Catch ex As Exception
            ex.ShowException("Could not encrypt text.")
            Return Nothing
        End Try
    End Function

    ''' <summary> 
    ''' Encrypt a string and write to the file 
    ''' </summary> 
    ''' <param name="text"></param> 
    ''' <returns></returns> 
    Public Function EncryptToFile(ByVal fpath As String, ByVal text As String) As Boolean
        Try
            IO.File.WriteAllText(fpath, Me.Encrypt(text))
            Return True
        Catch ex As Exception
            ex.ShowException("Could not write file.")
            Return False
        End Try
    End Function

    ''' <summary> 
    ''' Decrypt a string from Base64 
    ''' </summary> 
    ''' <param name="text"></param> 
    ''' <returns></returns> 
    Public Function Decrypt(ByVal text As String) As String
        Dim Data() As Byte = Convert.FromBase64String(text)
        Return DecryptData(Data)
    End Function

    ''' <summary> 
    ''' Decrypt array of bytes from Base64 
    ''' </summary> 
    ''' <param name="data"></param> 
    ''' <returns></returns> 
    Public Function DecryptData(ByVal data() As Byte) As String
        Try
            Using _Mem As New IO.MemoryStream(data)
                Using Crypto As New CryptoStream(_Mem, _TDESProvider.CreateDecryptor(_TDESProvider.Key, _TDESProvider.IV), CryptoStreamMode.Read)
                    Dim DecryptedData(0 To data.Length - 1) As Byte
                    Dim Total As Integer = 0
                    Dim Count As Integer = Crypto.Read(DecryptedData, 0, data.Length)
                    While Count > 0
                        Total += Count
                        Count = Crypto.Read(DecryptedData, Total, data.Length - Total)
                    End While
                    Return MyEncoding.GetString(DecryptedData, 0, Total)
                End Using
            End Using
        Catch ex As Exception
            ex.ShowException("Could not decrypt text.")
            Return Nothing
        End Try
    End Function

    ''' <summary> 
    ''' read from file and decrypt 
    ''' </summary> 
    ''' <param name="fpath"></param> 
    ''' <returns></returns> 
    Public Function DecryptFromFile(ByVal fpath As String) As String
        Dim Data As String = IO.File.ReadAllText(fpath)
        Return DecryptData(Convert.FromBase64String(Data))
    End Function

    ''' <summary> 
    ''' Encrypts a file and writes the output to the same file 
    ''' </summary> 
    ''' <param name="fileName"></param> 
    Public Sub EncryptFile(ByVal fileName As String)
        EncryptOrDecryptFile(fileName, fileName, True)
    End Sub

    ''' <summary> 
    ''' Encrypts a file and writes the output to another file 
    ''' </summary> 
    ''' <param name="inputFileName"> Source File </param> 
    ''' <param name="outputFileName"> Output File </param> 
    Public Sub EncryptFile(ByVal inputFileName As String, ByVal outputFileName As String)
        EncryptOrDecryptFile(inputFileName, outputFileName, True)
    End Sub

    ''' <summary> 
    ''' Decrypts a file and writes the output to the same file 
    ''' </summary> 
    ''' <param name="fileName"></param> 
    Public Sub DecryptFile(ByVal fileName As String)
        EncryptOrDecryptFile(fileName, fileName, False)
    End Sub

    ''' <summary> 
    ''' Decrypts a file and writes the output to another file 
    ''' </summary> 
    ''' <param name="inputFileName"> Source File </param> 
    ''' <param name="outputFileName"> Output File </param> 
    Public Sub DecryptFile(ByVal inputFileName As String, ByVal outputFileName As String)
        EncryptOrDecryptFile(inputFileName, outputFileName, False)
    End Sub

    Private Sub EncryptOrDecryptFile(ByVal inputFileName As String, ByVal outputFileName As String, ByVal encrypt As Boolean)
        Try
            Dim _SameFile As Boolean = inputFileName = outputFileName
            If _SameFile Then outputFileName = IO.Path.GetTempFileName()
            Dim _Data As String = IO.File.ReadAllText(inputFileName)
            If encrypt Then
                If Not EncryptToFile(outputFileName, _Data) Then
                    If _SameFile Then IO.File.Delete(outputFileName)
                    Exit Sub
                End If
            Else
                Dim _Result As String = Decrypt(_Data)
                If _Result Is Nothing Then
                    If _SameFile Then IO.File.Delete(outputFileName)
                    Exit Sub
                End If
                IO.File.WriteAllText(outputFileName, _Result)
            End If
            If _SameFile Then
                IO.File.Copy(outputFileName, inputFileName, True)
                IO.File.Delete(outputFileName)
            End If
        Catch ex As Exception
            If encrypt Then
                ex.ShowException("Could not encrypt file:  " & vbCrLf & inputFileName)
            Else
                ex.ShowException("Could not decrypt file:  " & vbCrLf & inputFileName)
            End If
        End Try
    End Sub
End Class
