Imports System.Globalization
Imports Valrefen.Core

''' <summary>
''' Typed text is read in the display units, may be an expression over Parameters, and is bounded
''' by BoundingMode before it becomes the value, held in ValueUnits.
''' </summary>
Public Class NumericTextboxTests
    Implements IDisposable

    Private ReadOnly PreviousCulture As CultureInfo = CultureInfo.CurrentCulture

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = PreviousCulture
    End Sub

    Private Shared Function NewTextbox(valueUnits As Units, displayUnits As Units) As ValrefenNumericTextbox
        Return New ValrefenNumericTextbox With {.ValueUnits = valueUnits, .DisplayUnits = displayUnits, .ValueUpdateMode = ValueUpdateMode.Immediate}
    End Function

    ''' <summary>
    ''' Types into the textbox as a user would.
    ''' </summary>
    Friend Shared Sub Type(textbox As ValrefenNumericTextbox, text As String)
        textbox.Controls.OfType(Of TextBox)().Single().Text = text
    End Sub

    <Fact>
    Public Sub TypedText_IsReadInDisplayUnitsAndHeldInValueUnits()
        Dim textbox = NewTextbox(Units.Meters, Units.Feet)
        Dim changes = 0
        AddHandler textbox.ValueChanged, Sub() changes += 1

        Type(textbox, "10")

        Assert.Equal(3.048, textbox.Value, 9)
        Assert.Equal(10, textbox.DisplayValue, 9)
        Assert.Equal(1, changes)
    End Sub

    <Fact>
    Public Sub TypedExpression_UsesParameters_AndUnreadableTextKeepsTheValue()
        Dim textbox = NewTextbox(Units.None, Units.None)
        textbox.Parameters = New Dictionary(Of String, Double) From {{"width", 2.5}}

        Type(textbox, "width * 4")
        Assert.Equal(10, textbox.Value, 9)
        Assert.Equal("width * 4", textbox.Expression)

        Type(textbox, "ten")
        Assert.Equal(10, textbox.Value, 9)
    End Sub

    <Fact>
    Public Sub BoundingMode_ClampsToTheRange_UnlessTheRangeIsEmpty()
        Dim textbox = NewTextbox(Units.None, Units.None)
        textbox.BoundingMode = ValueBoundingMode.MinAndMaxInclusive

        Type(textbox, "5")
        Assert.Equal(5, textbox.Value)

        textbox.MaximumValue = 1
        Type(textbox, "7")
        Assert.Equal(1, textbox.Value)
        Type(textbox, "-3")
        Assert.Equal(0, textbox.Value)
    End Sub

    <Fact>
    Public Sub BoundingMode_ReadsFractionsAnglesAndRefusesNonPositiveValues()
        Dim fraction = NewTextbox(Units.None, Units.None)
        fraction.BoundingMode = ValueBoundingMode.Fraction
        Type(fraction, "50")
        Assert.Equal(0.5, fraction.Value, 9)

        Dim angle = NewTextbox(Units.Radians, Units.Degrees)
        angle.BoundingMode = ValueBoundingMode.Angle
        Type(angle, "-90")
        Assert.Equal(270, angle.DisplayValue, 6)

        Dim positive = NewTextbox(Units.None, Units.None)
        positive.BoundingMode = ValueBoundingMode.GreaterThanZero
        Type(positive, "2")
        Type(positive, "0")
        Assert.Equal(2, positive.Value)
    End Sub

    <Fact>
    Public Sub Text_FollowsFormatPrecisionAndHideText()
        Dim textbox = NewTextbox(Units.Meters, Units.Feet)
        textbox.PrecisionMode = DisplayPrecisionMode.FixedDecimals
        textbox.Precision = 2
        textbox.Value = 1

        Assert.Equal("3.28", textbox.FormatValue())
        textbox.Format = "0.0"
        Assert.Equal("3.3", textbox.FormatValue())
        textbox.HideText = True
        Assert.Equal("", textbox.FormatValue())
    End Sub
End Class
