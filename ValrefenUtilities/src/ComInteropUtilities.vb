' Exposes the ValrefenWeb helpers to COM clients through an automatically generated dual class
' interface. Each method forwards its arguments unchanged to the matching ValrefenWeb shared
' method and returns that method's result.
Imports System.Runtime.InteropServices

''' <summary>
''' AutoDual produces a class interface that supports both early binding and IDispatch late binding.
''' Because of this, the order of the members forms part of the COM layout that clients bind to.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class ComInteropUtilities

    Public Function ValrefenWeb_InternetIsConnected() As Boolean
        Return ValrefenWeb.InternetIsConnected()
    End Function
    Public Function ValrefenWeb_Post(url As String, data As String, ignoreErrors As Boolean) As String
        Return ValrefenWeb.Post(url, data, ignoreErrors)
    End Function
    ''' <summary>
    ''' This overload takes no data argument and forwards only the URL and the error flag.
    ''' </summary>
    Public Function ValrefenWeb_Post(url As String, ignoreErrors As Boolean) As String
        Return ValrefenWeb.Post(url, ignoreErrors)
    End Function
    Public Function ValrefenWeb_DownloadFileSynchronous(sourceUri As String, destinationFilepath As String) As Boolean
        Return ValrefenWeb.DownloadFileSynchronous(sourceUri, destinationFilepath)
    End Function
    Public Function ValrefenWeb_DownloadFileSynchronousWithUI(sourceUri As String, destinationFilepath As String) As Boolean
        Return ValrefenWeb.DownloadFileSynchronousWithUI(sourceUri, destinationFilepath)
    End Function
End Class
