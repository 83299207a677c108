Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization

<ClassInterface(ClassInterfaceType.AutoDual)>
<DataContract(Namespace:="")>
Public Class ValrefenHelpTopicProvider
#Region " Constructors "
    Public Sub New()
    End Sub

    Public Sub New(ByVal topicId As Integer, ByVal webUrl As String, ByVal localFilePath As String, ByVal useLocalHelp As Boolean)
        Me.TopicId = topicId
        Me.WebUrl = webUrl
        Me.LocalFilePath = localFilePath
        Me.UseLocalHelp = useLocalHelp
    End Sub
#End Region

    ''' <summary>
    ''' Gets or sets the supplied topic Id.
    ''' </summary>
    ''' <value>The Id of the supplied topic Id.</value>
    <DataMember>
    Public Property TopicId() As Integer

    ''' <summary>
    ''' Gets the URL for where the Web version of help files are stored.
    ''' </summary>
    ''' <value>The URL where the Web version of the help files are stored.</value>
    <DataMember>
    Public Property WebUrl() As String

    <DataMember>
    Public Property LocalFilePath As String

    ''' <summary>
    ''' Gets a value indicating that the local help files should be used.
    ''' </summary>
    ''' <value><c>true</c> if the local help files should be used; otherwise, <c>false</c>.</value>
    <DataMember>
    Public Property UseLocalHelp() As Boolean

    ''' <summary>
    ''' Shows the help topic, from the local help file or from the Web.
    ''' </summary>
    Public Sub ShowHelp()
        If UseLocalHelp OrElse Not ValrefenWeb.InternetIsConnected() Then
            Help.ShowHelp(Nothing, LocalFilePath, HelpNavigator.TableOfContents)
            Help.ShowHelp(Nothing, LocalFilePath, HelpNavigator.TopicId, TopicId.ToString())
        Else
            Help.ShowHelp(Nothing, String.Format("{0}#{1}", WebUrl, TopicId))
        End If
    End Sub

    Public ReadOnly Property LinkPath As String
        Get
            Return IO.Path.Combine(LocalFilePath, TopicId.ToString())
        End Get
    End Property
End Class
