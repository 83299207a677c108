' Captures an exception with a message, the product fields from ValrefenExceptionInfo, and the
' name, version and full path of the assembly whose method threw. It then posts this as a data
' contract, shows it in ExceptionForm, or both. The Shared Show and Report build an instance and
' post it only when ReportExceptions is set. Show then opens the dialog modally.
Imports System.IO
Imports Valrefen.Utilities.Serialization
Imports System.Runtime.Serialization

<DataContract([Namespace]:="")> _
Public Class ValrefenException


    ''' <summary>
    ''' This is not a DataMember, so the live exception is never serialized; ExceptionString carries
    ''' its text instead.
    ''' </summary>
    Public Property Exception As Exception


    <DataMember()> _
    Public Property ProductName As String

    <DataMember()> _
    Public Property ProductVersion As String


    <DataMember()> _
    Public Property AssemblyName As String

    <DataMember()> _
    Public Property AssemblyVersion As String

    <DataMember()> _
    Public Property AssemblyLocation As String

    <DataMember()> _
    Public Property ExceptionString As String


    <DataMember()> _
    Public Property Message As String


    Public Sub New(exception As Exception, message As String)
        Me.Exception = exception
        Me.Message = message
        Initialize()
    End Sub

    Private Sub Initialize()
        Me.ExceptionString = Exception.ToString()

        Me.ProductName = ValrefenExceptionInfo.ProductName
        Me.ProductVersion = ValrefenExceptionInfo.ProductVersion

        ' The assembly details come from the module of the method that threw, not from the
        ' assembly that called Show or Report.
        With Exception.TargetSite.Module.Assembly
            Me.AssemblyName = .GetName().Name
            Me.AssemblyVersion = .GetName().Version.ToString()
            Me.AssemblyLocation = System.IO.Path.GetFullPath(.Location)
        End With
    End Sub

#Region "  Instance Methods"


    Public Sub Report()
        ' Without complete settings, Report does nothing and sends nothing.
        If ValrefenExceptionInfo.Initialized Then
            Dim ser As New ValrefenDataContractSerializer(Of ValrefenException)
            Dim data As String = ser.Serialize(AssemblyData.Version, Me, False)
            Dim reportInstallUrl As String = ValrefenExceptionInfo.ReportingUrl
            ' A non-empty installation id is appended as a query string, for example
            ' reportingUrl?id=42.
            If Not String.IsNullOrEmpty(ValrefenExceptionInfo.InstallationId) Then
                reportInstallUrl &= String.Format("?id={0}", ValrefenExceptionInfo.InstallationId)
            End If
            ' The server's reply is only written to debug output; it is not checked.
            Dim response As String = ValrefenWeb.Post(reportInstallUrl, data, True)
            Debug.WriteLine("---- ValrefenException.Report ----")
            Debug.WriteLine(response)
        End If
    End Sub

    Public Sub Show()
        Using form As New ExceptionForm(Me)
            form.ShowDialog()
        End Using
    End Sub

#End Region

#Region "  Shared Methods"

    Public Shared Sub Report(ex As Exception, message As String)
        If ValrefenExceptionInfo.ReportExceptions Then
            Dim e As New ValrefenException(ex, message)
            e.Report()
        End If
    End Sub

    Public Shared Sub Show(ex As Exception, message As String)
        Dim e As New ValrefenException(ex, message)
        If ValrefenExceptionInfo.ReportExceptions Then
            e.Report()
        End If
        e.Show()
    End Sub


    ''' <summary>
    ''' The report argument can only suppress sending; it cannot force a report when
    ''' ReportExceptions is off.
    ''' </summary>
    Public Shared Sub Show(ex As Exception, message As String, report As Boolean)
        Dim e As New ValrefenException(ex, message)
        If report AndAlso ValrefenExceptionInfo.ReportExceptions Then
            e.Report()
        End If
        e.Show()
    End Sub

#End Region

End Class
