Imports System.Globalization
Imports Valrefen.Core

Public Enum UILanguage
    English
End Enum

Public Module Globals

    ''' <summary>
    ''' The three-letter Windows name of the current UI language when the library supports it
    ''' ("enu", "deu"); "enu" otherwise.
    ''' </summary>
    Public Function GetCurrentSupportedCulture() As String
        Dim culture = CultureInfo.CurrentUICulture.ThreeLetterWindowsLanguageName.ToLowerInvariant()
        Return If(culture = "deu", culture, "enu")
    End Function

    ''' <summary>
    ''' Shows the exceptions that ValrefenException.Show passes on in an ExceptionForm.
    ''' </summary>
    Public Sub EnableDefaultShowExceptionCallback()
        ValrefenExceptionSettings.ShowCallback = AddressOf ExceptionForm.ShowException
    End Sub

    ''' <summary>
    ''' ValrefenProfiler.ShowReport shows its report by itself (a message box), so there is no
    ''' callback to set yet.
    ''' </summary>
    Public Sub EnableDefaultValrefenProfilerShowReportCallback()
    End Sub
End Module
