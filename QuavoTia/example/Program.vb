Imports QuavoTia

''' <summary>
''' Reads example.ies (or the file named on the command line) through QuavoTia.utilities, then
''' prints the illuminance under a luminaire mounted 3 m up and the zonal lumens of the file.
''' </summary>
Module Program

    Sub Main(args As String())
        Dim fileName As String = If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example.ies"))
        Dim calc As New utilities()
        Dim keywords() As String = Nothing, tiltAngles() As Single = Nothing, tiltFactors() As Single = Nothing
        Dim vertAngles() As Single = Nothing, horAngles() As Single = Nothing, candela(,) As Double = Nothing
        Dim tiltInclude As Boolean, lampGeo, lamps, photoType, unitsType As Short
        Dim lumensPerLamp, multiplier, width, length, height, ballastFactor, watts, maxCdVert, maxCdHor As Single
        Dim maxCd As Double, errors As String = ""

        If Not calc.InputPhotoFileUniversal(fileName, keywords, tiltInclude, lampGeo, tiltAngles, tiltFactors, lamps, lumensPerLamp, multiplier, photoType, unitsType, width, length, height, ballastFactor, watts, vertAngles, horAngles, candela, maxCd, maxCdVert, maxCdHor, errors) Then
            Console.WriteLine("Cannot read " & fileName & ": error codes " & errors)
            Environment.Exit(1)
        End If
        Console.WriteLine("Read {0}: {1} vertical x {2} horizontal angles, max {3} cd at {4} deg", IO.Path.GetFileName(fileName), vertAngles.Length - 1, horAngles.Length - 1, maxCd, maxCdVert)

        ' One luminaire 3 m above the origin, aimed straight down; meters face up on the floor.
        calc.InitPTxPT(0, 0, 0)
        calc.LuminaireLocation(0, 0, 3, 0, 0, 0, 0, 1)
        For Each x As Double In {0.0, 1.0, 2.0, 3.0}
            Console.WriteLine("Illuminance at ({0}, 0, 0): {1} lx", x, calc.CalcPtxPt(x, 0, 0, 0, 0))
        Next

        Dim percentUp, percentDown, totalPercentDown, totalLumens As Single
        Dim directRatio As Double, zones() As Single = Nothing, cieType As String = ""
        calc.CalcZonalLumens(1, percentUp, percentDown, totalPercentDown, directRatio, zones, cieType, totalLumens)
        For zone As Integer = 1 To 9
            Console.WriteLine("Zone {0,3}-{1,3} deg: {2,8:0.0} lm", (zone - 1) * 10, zone * 10, zones(zone))
        Next
        Console.WriteLine("Total {0:0.0} lm, {1:0.0}% down, CIE type {2}", totalLumens, percentDown * 100, cieType)
        calc.Dispose()
    End Sub

End Module
