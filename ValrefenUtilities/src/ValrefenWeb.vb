' Wraps synchronous HTTP posting and file downloading, and each of these operations is first gated
' by InternetIsConnected, which asks wininet for the connected state and then for a connection
' attempt. Post sends an optional XML body and returns the trimmed response text, or Nothing when
' offline or after a failure. Its ignoreErrors flag decides whether that failure is shown through
' ShowException. For URLs containing "https" it installs ValidateServerCertificate on
' ServicePointManager before sending. The two download methods return True only when DownloadFile
' completes without an exception.
Option Explicit On
Option Strict On
Option Infer On

Imports System

Public Class ValrefenWeb

	#Region "Methods"

	Public Shared Function Post(url As String, data As String, ignoreErrors As Boolean) As String
		Dim result As String = Nothing
		Try
			If Not InternetIsConnected() Then
				Return result
			End If

			Dim request = DirectCast(System.Net.WebRequest.Create(url), System.Net.HttpWebRequest)
			request.Method = "POST"
			request.ContentType = "text/xml"

			' The callback is assigned on the shared ServicePointManager, so it stays in force for
			' later HTTPS requests made anywhere in the process, not just this one.
			If url.Contains("https") Then
				System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
			End If

			If data IsNot Nothing Then
				Using writer = New System.IO.StreamWriter(request.GetRequestStream())
					writer.Write(data)
				End Using
			End If

			Using response = DirectCast(request.GetResponse(), System.Net.HttpWebResponse)
				Using reader = New System.IO.StreamReader(response.GetResponseStream())
					Dim returnValue = reader.ReadToEnd()

					result = returnValue.Trim()
				End Using
			End Using

		Catch ex As Exception
			If Not ignoreErrors Then ex.ShowException("Error posting web request:  " & url)
		End Try
		Return result
	End Function

	Public Shared Function Post(url As String, ignoreErrors As Boolean) As String
		Return Post(url, Nothing, ignoreErrors)
	End Function

	Private Shared Function ValidateServerCertificate(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
		' Flags are compared as whole values, so a name mismatch combined with a chain error
		' matches neither branch above and reaches the last one, which returns False.
		If sslPolicyErrors = System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors Then
			Return False
		ElseIf sslPolicyErrors = System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch Then
			' This is allowed for intranet and localhost
			Dim zone = System.Security.Policy.Zone.CreateFromUrl(DirectCast(sender, System.Net.HttpWebRequest).RequestUri.ToString())
			If zone.SecurityZone = System.Security.SecurityZone.Intranet Or zone.SecurityZone = System.Security.SecurityZone.MyComputer Then
				Return True
			Else
				Return False
			End If
		Else
			Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
		End If
	End Function

	Public Shared Function DownloadFileSynchronous(sourceUri As String, destinationFilepath As String) As Boolean
		If Not InternetIsConnected() Then Return False
		Dim downloader As New System.Net.WebClient
		Try
			downloader.DownloadFile(sourceUri, destinationFilepath)
			Return True
		Catch ex As Exception
			ex.ShowException("Could not download file:" & vbNewLine & sourceUri)
			Return False
		End Try

	End Function

	Public Shared Function DownloadFileSynchronousWithUI(sourceUri As String, destinationFilepath As String) As Boolean
		If Not InternetIsConnected() Then Return False
		Try
			' Shows progress UI, times out after 100000 ms and overwrites the destination. It
			' throws OperationCanceledException when the user cancels, and the next Catch turns
			' that into a silent False.
			My.Computer.Network.DownloadFile(sourceUri, destinationFilepath, Nothing, Nothing, True, 100000, True, FileIO.UICancelOption.ThrowException)
			Return True
		Catch ex As OperationCanceledException
			Return False
		Catch ex As Exception

			ex.ShowException("Could not download file:  " & vbNewLine & sourceUri)
			Return False
		End Try
	End Function

	Public Shared Function InternetIsConnected() As Boolean
		If Not InternetGetConnectedState(0, 0) Then Return False
		' Both checks must pass, and any nonzero result from the connection attempt counts as
		' offline.
		If InternetAttemptConnect(0) <> INTERNET_CONNECTION_ERROR_SUCCESS Then Return False
		Return True
	End Function

	Private Declare Function InternetGetConnectedState Lib "wininet.dll" (ByVal flags As Int32, ByVal reserved As Int32) As Boolean
	Private Declare Function InternetAttemptConnect Lib "wininet.dll" (ByVal res As UInt32) As Int32
	Private Shared INTERNET_CONNECTION_ERROR_SUCCESS As Int32 = 0

	#End Region 'Methods

End Class ' ValrefenWeb
