''' <summary>
''' These are process-wide Shared settings, filled by Initialize and read by ValrefenException and
''' ExceptionForm.
''' </summary>
Public Class ValrefenExceptionInfo

    Public Shared Property ProductNameId As String


    Public Shared Property ProductName As String


    Public Shared Property ProductVersion As String


    Public Shared Property ReportingUrl As String


    Public Shared Property ReportingKey As String


    ''' <summary>
    ''' This setting gates automatic sending in the Shared Report and Show. ExceptionForm shows its
    ''' manual Report button only when this is False and the settings are complete.
    ''' </summary>
    Public Shared Property ReportExceptions As Boolean


    Public Shared Property InstallationId As String


    ''' <summary>
    ''' Returns True only when all five strings are non-empty. ReportExceptions and InstallationId
    ''' are not checked, so an empty id still counts as initialized and only drops the ?id query.
    ''' </summary>
    Public Shared ReadOnly Property Initialized As Boolean
        Get
            If String.IsNullOrEmpty(ProductNameId) Then Return False
            If String.IsNullOrEmpty(ProductName) Then Return False
            If String.IsNullOrEmpty(ProductVersion) Then Return False
            If String.IsNullOrEmpty(ReportingUrl) Then Return False
            If String.IsNullOrEmpty(ReportingKey) Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Overwrites every setting at once, so a later call replaces all of them, with Nothing
    ''' wherever Nothing is passed.
    ''' </summary>
    Public Shared Sub Initialize(productNameId As String, productName As String, productVersion As String,
                          reportingUrl As String, reportingKey As String, reportExceptions As Boolean, installationId As String)
        ValrefenExceptionInfo.ProductNameId = productNameId
        ValrefenExceptionInfo.ProductName = productName
        ValrefenExceptionInfo.ProductVersion = productVersion
        ValrefenExceptionInfo.ReportingUrl = reportingUrl
        ValrefenExceptionInfo.ReportingKey = reportingKey
        ValrefenExceptionInfo.ReportExceptions = reportExceptions
        ValrefenExceptionInfo.InstallationId = installationId
    End Sub

End Class
