#version 330
// One bit of the 32-bit stipple pattern per 1/32 of the pattern length (pixels along the segment):
// a set bit draws the fore colour, a clear one the back colour.
uniform vec4 ForeColor;
uniform vec4 BackColor;
uniform uint StipplePattern;
uniform float StipplePatternLength;

in vec2 SegmentStart;

out vec4 FragColor;

void main()
{
    float along = mod(distance(gl_FragCoord.xy, SegmentStart), StipplePatternLength) / StipplePatternLength;
    uint bit = min(uint(along * 32.0), 31u);
    FragColor = ((StipplePattern >> bit) & 1u) != 0u ? ForeColor : BackColor;
}
