Imports System.Runtime.CompilerServices
Imports DevExpress.XtraBars.Navigation

Public Module AccordionExtensions

    ''' <summary>
    ''' Localizes the captions of the accordion elements.
    ''' </summary>
    <Extension>
    Public Sub LocalizeAccordionControlElements(elements As IEnumerable(Of AccordionControlElement))
        For Each element In elements
            element.Text = element.Text.LocalizeOrDefault()
        Next
    End Sub
End Module
