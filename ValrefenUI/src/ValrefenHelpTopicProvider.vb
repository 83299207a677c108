Imports System.Runtime.Serialization

''' <summary>
''' The help topic of a form. Besides the topic id of a help file or web help, it may hold the
''' whole address of a web topic. It is the Valrefen.Utilities provider, so the forms of both
''' libraries take it.
''' </summary>
<DataContract(Namespace:="")>
Public Class ValrefenHelpTopicProvider
    Inherits Valrefen.Utilities.ValrefenHelpTopicProvider

    <DataMember(Name:="TopicUrl")>
    Private _TopicUrl As String

    Public Sub New()
    End Sub

    Public Sub New(topicUrl As String)
        _TopicUrl = topicUrl
        WebUrl = topicUrl
    End Sub

    Public Sub New(topicId As Integer, webUrl As String, localFilePath As String, useLocalHelp As Boolean)
        MyBase.New(topicId, webUrl, localFilePath, useLocalHelp)
    End Sub

    ''' <summary>
    ''' The address given to the constructor; else the topic in the local help file or on the web.
    ''' </summary>
    Public ReadOnly Property TopicUrl As String
        Get
            If Not String.IsNullOrEmpty(_TopicUrl) Then Return _TopicUrl
            Return If(UseLocalHelp, LinkPath, String.Format("{0}#{1}", WebUrl, TopicId))
        End Get
    End Property

    ''' <summary>
    ''' Opens the address given to the constructor in the browser; without one, the topic id in the
    ''' local or web help.
    ''' </summary>
    Public Shadows Sub ShowHelp()
        If String.IsNullOrEmpty(_TopicUrl) Then
            MyBase.ShowHelp()
        Else
            Process.Start(_TopicUrl)
        End If
    End Sub
End Class
