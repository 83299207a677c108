''' <summary>
''' Converts a Boolean to an Integer (True gives 1, False gives 0) and back (any nonzero Integer
''' gives True), and tests evenness by Mod 2, so -4 counts as even and -3 does not.
''' </summary>
Public Module BooleanExtensions

    <Runtime.CompilerServices.Extension> _
     Public Function ToInteger(x As Boolean) As Integer
        If x Then
            Return 1
        End If
        Return 0
    End Function

    <Runtime.CompilerServices.Extension> _
     Public Function ToBoolean(x As Integer) As Boolean
        Return (x <> 0)
    End Function

    <Runtime.CompilerServices.Extension> _
     Public Function IsEven(x As Integer) As Boolean
        Return (x Mod 2 = 0)
    End Function

End Module
