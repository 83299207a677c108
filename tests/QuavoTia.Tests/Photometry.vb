Imports System.IO
Imports QuavoTia

''' <summary>
''' Small photometric files for the tests, written to a temporary folder, and the loaded state of
''' QuavoTia's module globals. Every test that loads photometry runs in this one collection, because
''' the library keeps the loaded file in shared state.
''' </summary>
<CollectionDefinition("QuavoTia globals", DisableParallelization:=True)>
Public Class QuavoTiaGlobals
End Class

Public Module Photometry

    ''' <summary>A 1000 lm cosine downlight: 10 vertical angles 0-90, one horizontal angle, metres.</summary>
    Public ReadOnly CosineLines As String() = {
        "IESNA:LM-63-2002", "[TEST] cosine", "TILT=NONE",
        "1 1000 1 10 1 1 2 0.2 0.2 0", "1 1 12",
        "0 10 20 30 40 50 60 70 80 90", "0",
        "318 313 299 276 244 205 159 109 55 0"}

    Public Function WriteFile(name As String, lines As IEnumerable(Of String)) As String
        Dim folder = Path.Combine(Path.GetTempPath(), "QuavoTia.Tests")
        Directory.CreateDirectory(folder)
        Dim fileName = Path.Combine(folder, name)
        File.WriteAllLines(fileName, lines)
        Return fileName
    End Function

    Public Class Loaded
        Public Ok As Boolean, Errors As String = "", Keywords() As String
        Public Lamps, PhotoType As Short, Multiplier As Single
        Public VertAngles(), HorAngles() As Single, Candela(,) As Double, MaxCd As Double, MaxCdVert As Single
    End Class

    ''' <summary>Reads a file through utilities.InputPhotoFileUniversal, as the example does.</summary>
    Public Function Load(calc As utilities, fileName As String) As Loaded
        Dim r As New Loaded
        Dim tiltAngles(), tiltFactors(), lumens, width, length, height, ballast, watts, maxCdHor As Single
        Dim tiltInclude As Boolean, lampGeo, units As Short
        r.Ok = calc.InputPhotoFileUniversal(fileName, r.Keywords, tiltInclude, lampGeo, tiltAngles, tiltFactors, r.Lamps, lumens, r.Multiplier, r.PhotoType, units, width, length, height, ballast, watts, r.VertAngles, r.HorAngles, r.Candela, r.MaxCd, r.MaxCdVert, maxCdHor, r.Errors)
        Return r
    End Function

    Public Function LoadLines(calc As utilities, lines As IEnumerable(Of String), Optional name As String = "test.ies") As Loaded
        Return Load(calc, WriteFile(name, lines))
    End Function

End Module
