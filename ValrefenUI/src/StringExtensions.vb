''' <summary>
''' Imported with "using static" by the layout-assistant forms.
''' </summary>
Public Module StringExtensions
End Module

Public Module ValrefenNumericTextboxExtensions
End Module
