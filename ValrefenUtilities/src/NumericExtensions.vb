Imports System.Runtime.CompilerServices

''' <summary>
''' Represents methods used to compare numeric values.
''' </summary>
Public Module NumericExtensions
    ''' <summary>
    ''' Compare a and b within the default accuracy of a Double.
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    <Extension()>
    Public Function AlmostEquals(ByVal a As Double, ByVal b As Double) As Boolean
        Return ValrefenMath.ValrefenMath.DoubleComparer.Compare(a, b) = 0
    End Function
    ''' <summary>
    ''' Compare a and b within the accuracy provided. For minimum accuracy of absolute error, set variable "absolute". For relative accuracy, set variable "relative".
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <param name="absoluteAllowableError">Total absolute allowable error between the two values regardless of magnitude.</param>
    ''' <param name="relativeAllowableError">Total allowable error, relative to the smaller magnitude of the two values, regardless of absolute accuracy.</param>
    <Extension()>
    Public Function AlmostEquals(ByVal a As Double, ByVal b As Double, ByVal absoluteAllowableError As Double, ByVal relativeAllowableError As Double) As Boolean
        Return ValueComparerDoublePrecision.Compare(a, b, absoluteAllowableError, relativeAllowableError) = 0
    End Function
    <Extension()>
    Public Function Bound(ByVal value As Double, ByVal min As Double, ByVal max As Double) As Double
        ' If min exceeds max, max wins because Math.Min runs last. Example: Bound(5, 10, 0) gives
        ' 0.
        Return Math.Min(Math.Max(value, min), max)
    End Function
    ''' <summary>
    ''' This overload is not an extension, so it is called as Bound(value, ...).
    ''' </summary>
    Public Function Bound(ByVal value As Double, ByVal minimum As Double, ByVal maximum As Double, ByVal exclusiveMinimum As Boolean, ByVal exclusiveMaximum As Boolean) As Double
        Return ValrefenMath.ValrefenMath.Bound(value, minimum, maximum, exclusiveMinimum, exclusiveMaximum)
    End Function
    <Extension()>
    Public Function Bound(ByVal value As Integer, ByVal min As Integer, ByVal max As Integer) As Integer
        ' The same ordering rule applies as in the Double overload.
        Return Math.Min(Math.Max(value, min), max)
    End Function
    <Extension()>
    Public Function BoundAngleDegrees(ByVal value As Double, ByVal min As Double, ByVal max As Double) As Double
        ' Both ends are inclusive. Example: -90 in 0..360 becomes 270, and 720 becomes 360. The
        ' window should span at least 360 degrees, or a value can end below min after the second
        ' loop. The loop count grows with the distance from the window.
        While value < min
            value += 360
        End While
        While value > max
            value -= 360
        End While

        Return value
    End Function
    <Extension()>
    Public Function BoundAngleRadians(ByVal value As Double, ByVal min As Double, ByVal max As Double) As Double
        ' The same rule as BoundAngleDegrees applies, in steps of 2π.
        While value < min
            value += 2 * Math.PI
        End While
        While value > max
            value -= 2 * Math.PI
        End While

        Return value
    End Function

    <Extension()>
    Public Function DecimalPlaces(ByVal value As Double) As Integer
        ' Element 3 of Decimal.GetBits holds the scale in bits 16 to 23. CDec keeps at most 15
        ' significant digits of the Double, and values outside Decimal range throw
        ' OverflowException. Example: 0.125 gives 3.
        Return Decimal.GetBits(CDec(value))(3) >> 16 And &HFF
    End Function
    <Extension()>
    Public Function ToNumericString(ByVal value As Double, Optional ByVal mode As DisplayPrecisionMode = DisplayPrecisionMode.Automatic, Optional ByVal precision As Integer = 2) As String
        ' A negative precision is treated as 0.
        precision = Math.Max(precision, 0)
        If mode = DisplayPrecisionMode.FixedDecimals Then
            Return value.ToString(String.Format("F{0}", precision))
        Else
            Dim rounded As Double = ValrefenMath.ValrefenMath.RoundToSignificantFigures(value, precision)
            ' This counts the integer digits of the rounded value. Log10 of zero is negative
            ' infinity, so zero is handled apart. Example: 1200 gives 4, and 0.012 gives -1.
            Dim digitsLeft As Double = If(rounded = 0, 0, Math.Floor(Math.Log10(Math.Abs(rounded))) + 1)
            ' These are the decimals needed to show precision significant digits. Example:
            ' precision 2 and digitsLeft -1 give 3; digitsLeft 4 gives 0.
            Dim decimalCount As Integer = CInt(Math.Max(precision - digitsLeft, 0))

            If mode = DisplayPrecisionMode.SignificantFigures Then
                Return rounded.ToString(String.Format("F{0}", decimalCount))
            Else
                ' Automatic caps decimals at precision and formats the unrounded value. Example:
                ' value 0.01234, precision 2 and rounded 0.012 give "0.01" here, where
                ' SignificantFigures mode gives "0.012".
                decimalCount = Math.Min(decimalCount, precision)
                Return value.ToString(String.Format("F{0}", decimalCount))
            End If
        End If
    End Function
    <Extension()>
    Public Function Round(ByVal value As Double, ByVal mode As DisplayPrecisionMode, ByVal precision As Integer) As Double
        ' Formatting and parsing both use the current culture, so the round trip matches.
        Return Double.Parse(value.ToNumericString(mode, precision))
    End Function
    <Extension()>
    Public Function ToInvariantString(ByVal value As Double, ByVal format As String) As String
        ' The decimal point is always '.', whatever the user's regional settings.
        Return value.ToString(format, Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Given a value in bytes, convert to the nearest appropriate byte units.
    ''' Returns in the largest units not exceeding the value, with up to 2 decimal places.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function ToByteString(ByVal value As Double) As String
        Dim suffixes() As String = {" B", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB"}
        ' The sign is set aside so units are chosen by magnitude, then reapplied.
        Dim sign As Integer = Math.Sign(value)
        value = Math.Abs(value)

        ' The search runs from the largest unit down. Because 1024^0 = 1, values below 1,
        ' including 0, match no unit and fall through unscaled. Example: 1536 is at least 1024^1,
        ' so it is shown as 1.5 with KB.
        For i As Integer = UBound(suffixes) To 0 Step -1
            If value >= Math.Pow(1024, i) Then
                Return (sign * (value / (Math.Pow(1024, i)))).ToNumericString(, 2) + " " + suffixes(i)
            End If
        Next

        value *= sign
        Return value.ToString
    End Function
    ''' <summary>
    ''' Given a value in the units of valueType, convert to the nearest appropriate byte units.
    ''' Returns in the largest units not exceeding the value, with up to 2 decimal places.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="valueType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function ToByteString(ByVal value As Double, ByVal valueType As ValrefenUnitType) As String
        ' These are binary multiples, each step 2^10. Bytes and any other unit pass through
        ' unchanged.
        Select Case valueType
            Case ValrefenUnitType.Bytes 'Bytes
            Case ValrefenUnitType.Kilobytes
                value *= 2 ^ 10
            Case ValrefenUnitType.Megabytes
                value *= 2 ^ 20
            Case ValrefenUnitType.Gigabytes
                value *= 2 ^ 30
            Case ValrefenUnitType.Terrabytes
                value *= 2 ^ 40
            Case ValrefenUnitType.Petabytes
                value *= 2 ^ 50
            Case ValrefenUnitType.Exabytes
                value *= 2 ^ 60
            Case ValrefenUnitType.Zettabytes
                value *= 2 ^ 70
            Case ValrefenUnitType.Yottabytes
                value *= 2 ^ 80
        End Select
        Return value.ToByteString
    End Function
    ''' <summary>
    ''' Given a value in bytes, convert to the nearest appropriate byte units.
    ''' Returns in the largest units not exceeding the value, with up to 2 decimal places.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function ToByteString(ByVal value As Integer) As String
        Return ToByteString(CDbl(value))
    End Function
    ''' <summary>
    ''' Given a value in the units of valueType, convert to the nearest appropriate byte units.
    ''' Returns in the largest units not exceeding the value, with up to 2 decimal places.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="valueType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function ToByteString(ByVal value As Integer, ByVal valueType As ValrefenUnitType) As String
        Return ToByteString(CDbl(value), valueType)
    End Function
End Module
