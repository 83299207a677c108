''' <summary>
''' Specifies how a Valrefen UpDown button is being pressed, if at all.
''' </summary>
Public Enum ValrefenNumericUpDownMode
    None
    Wrap
    Magnitude
End Enum

''' <summary>
''' Mode for <see cref="ValueChangedTextBox"/>  
''' </summary>
Public Enum ValueUpdateMode
    ''' <summary>
    ''' Updates the value when the text is changed.
    ''' </summary>
    OnTextChange
    ''' <summary>
    ''' Updates the value when the pressKeyPauseTime has passed or the return is pressed.
    ''' </summary>
    OnDelay
    ''' <summary>
    ''' Updates the value only when the return is pressed.
    ''' </summary>
    OnLostFocusOnly
End Enum


''' <summary>
''' Specifies the location of the selected color point selector for the Saturation/Lightness point selector control.
''' </summary>
Public Enum SatLumPointerLocation
    ''' <summary>
    ''' Middle is 0, so it is the value of any unassigned field of this type.
    ''' </summary>
    Middle
    TopLeftCorner
    TopEdge
    TopRightCorner
    RightEdge
    BottomRightCorner
    BottomEdge
    BottomLeftCorner
    LeftEdge
End Enum

''' <remarks>Unlike <see cref="ColorChooserMode"/> the members of this enum can be ORed.</remarks>
<Flags()> _
Public Enum BoundingMode
    ''' <summary>
    ''' Flag bits combine with Or. MinAndMaxInclusive is 3, the same as MinimumInclusive Or
    ''' MaximumInclusive (1 Or 2), so test a bit with And rather than by equality.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Only minimum bounding</summary>
    MinimumInclusive = 1
    ''' <summary>
    ''' Only maximum bounding</summary>
    MaximumInclusive = 2
    ''' <summary>
    ''' Both minimum and maximum bounding</summary>
    MinAndMaxInclusive = 3
    ''' <summary>
    ''' Only positive values allowed</summary>
    GreaterThanZero = 4
    ''' <summary>
    ''' Values should range from 0 to 1, simultaneously min and max bounded, and modified such that the display value is in percent.</summary>
    Fraction = 8
    ''' <summary>
    ''' Both minimum and maximum bounding defined by <see cref="ValrefenNumericTextbox.AngleMeasurementMode"/>, and modified such that the display value is in degrees.</summary>
    Angle = 16
End Enum

Public Enum NumericTextboxValueMode
    Textbox
    UpDown
    Trackbar
End Enum

Public Enum NumericTextboxLabelMode
    Label
    Button
    Checkbox
    ToggleButton
End Enum

''' <summary>
''' None is 0 and so the default. Members take their values from their position, so inserting one
''' renumbers all that follow.
''' </summary>
Public Enum ColorChooserChangeMode
    None
    MouseMove ' selected color too
    MouseClick 'this only raises a selected color changed event
    RGB
    HSL
    Reflectance
    Transmittance
    SpectralRadiantEmittance
    Transparency
End Enum

Public Enum ColorChooserMode
    Standard
    StandardWithFavorites
    Reflectance
    SpectralRadiantEmittance
    Transparency
End Enum

''' <summary>
''' InitialGrayScale is 0, so a new field of this type starts in it.
''' </summary>
Public Enum ColorChooserMouseState
    InitialGrayScale
    MouseUp
    ClickOnSelectedColor
    ClickOnPreviousColor
    ClickOnColor
    DragInColor
    ClickOnSatLum
    DragInSatLum
    ClickOutsideRegion
    DragOutsideRegion
    ClickOnGrayScale
    DragInGrayScale
    ClickOnReflectanceLockBox
    MouseDown
    ReleaseOutsideRegion
    DoubleClickInColor
    CalculateTransmittance
End Enum
