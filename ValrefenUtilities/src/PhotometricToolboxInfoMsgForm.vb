' A modal notice explains that the external photometric program is missing or too old, and offers
' a link to more information. The constructors only record the message type and the two version
' strings through SetMessage. The text itself is built in the Load handler, so those values may be
' changed until the form is shown. The settings class is the data-contract type that the generic
' base form is built on, and it carries only window position settings.
Imports System.Runtime.Serialization

Public Class PhotometricToolboxInfoMsgForm
    Inherits ValrefenForm(Of PhotometricToolboxInfoMsgFormSettings)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal info As ValrefenSettingsProviderInfo)
        MyBase.New(info)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' This overload is the one used by the launcher's version check. The settings-provider
    ''' overload below passes the info to the base form before doing the same work.
    ''' </summary>
    Public Sub New(msgType As PTBInfoMessageType,
                   Optional installedVersion As String = Nothing,
                   Optional requiredVersion As String = Nothing)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        SetMessage(msgType, installedVersion, requiredVersion)
    End Sub
    Public Sub New(ByVal info As ValrefenSettingsProviderInfo,
                   msgType As PTBInfoMessageType,
                   Optional installedVersion As String = Nothing,
                   Optional requiredVersion As String = Nothing)
        MyBase.New(info)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        SetMessage(msgType, installedVersion, requiredVersion)
    End Sub


    Public Enum PTBInfoMessageType
        None
        NotInstalled
        WrongVersion
    End Enum
    ''' <summary>
    ''' Load overwrites this for each of the three defined message types, so setting it directly
    ''' does not change what is shown.
    ''' </summary>
    Public Property TextMessage As String = Nothing
    Public Property UseMessage As PTBInfoMessageType = PTBInfoMessageType.None
    Public Property InstalledVersion As String = Nothing
    Public Property RequiredVersion As String = Nothing

    ''' <summary>
    ''' This only stores values. The text box is filled later, when Load runs.
    ''' </summary>
    Public Sub SetMessage(
                   msgType As PTBInfoMessageType,
                   Optional installedVersion As String = Nothing,
                   Optional requiredVersion As String = Nothing)

        UseMessage = msgType
        Me.InstalledVersion = installedVersion
        Me.RequiredVersion = requiredVersion
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblMoreInfoLink.LinkClicked
        ' Process.Start with a web address hands it to the system's default handler.
        Process.Start("http://www.toolbox-vendor.example/index.php?id=12")
    End Sub

    Private Sub PhotometricToolboxInfoMsgForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Select Case UseMessage
            Case PTBInfoMessageType.None
                TextMessage = Nothing
            Case PTBInfoMessageType.NotInstalled
                TextMessage = "This product is not installed. Click the link below to download a trial version today!"
            Case PTBInfoMessageType.WrongVersion
                ' For example, installed "3.1" and required "3.2" produce a sentence naming v3.1
                ' and v3.2. vbNewLine puts the link hint on its own line.
                TextMessage = String.Format("The installed version of Photometric Toolbox (v{0}) is not compatible with this program. You must use Photometric Toolbox v{1} or greater." & vbNewLine &
                                            "Click the link below for upgrade information!", InstalledVersion, RequiredVersion)
        End Select
        tbxMessage.Text = TextMessage
    End Sub
End Class

''' <summary>
''' An empty namespace keeps the serialized elements free of any XML namespace.
''' </summary>
<DataContract(Namespace:="")> _
Public Class PhotometricToolboxInfoMsgFormSettings
    Implements IFormGeneralSettings
    Public Sub New()
        ' Creating this here means an instance built with New never has a null PositionSettings.
        PositionSettings = New FormPositionSettings
    End Sub

    <DataMember> _
    Public Property PositionSettings As FormPositionSettings Implements IFormGeneralSettings.PositionSettings

End Class
