''' <summary>
''' Extension methods that pass an exception and a message to ValrefenException: Show may send a
''' report and then opens the dialog, while Report only sends. The ParamArray overloads first fill
''' the message with String.Format, so a stray brace in the message throws FormatException.
''' </summary>
Public Module ExceptionExtensions

    <System.Runtime.CompilerServices.Extension> _
     Public Sub ShowException(ex As Exception, message As String)
        ValrefenException.Show(ex, message)
    End Sub

    <System.Runtime.CompilerServices.Extension> _
     Public Sub ShowException(ex As Exception, message As String, ByVal ParamArray args() As Object)
        ShowException(ex, String.Format(message, args))
    End Sub

    <System.Runtime.CompilerServices.Extension> _
     Public Sub ReportException(ex As Exception, message As String)
        ValrefenException.Report(ex, message)
    End Sub

    <System.Runtime.CompilerServices.Extension> _
     Public Sub ReportException(ex As Exception, message As String, ByVal ParamArray args() As Object)
        ReportException(ex, String.Format(message, args))
    End Sub

End Module
