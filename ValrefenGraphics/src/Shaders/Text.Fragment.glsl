#version 330
// White glyphs on the atlas pages, one sampler per page (Texture0 to Texture15, the 16 texture
// units GL 3.3 guarantees), tinted with the text colour.
uniform vec4 TextColor;
uniform sampler2D Texture0;
uniform sampler2D Texture1;
uniform sampler2D Texture2;
uniform sampler2D Texture3;
uniform sampler2D Texture4;
uniform sampler2D Texture5;
uniform sampler2D Texture6;
uniform sampler2D Texture7;
uniform sampler2D Texture8;
uniform sampler2D Texture9;
uniform sampler2D Texture10;
uniform sampler2D Texture11;
uniform sampler2D Texture12;
uniform sampler2D Texture13;
uniform sampler2D Texture14;
uniform sampler2D Texture15;

in vec3 Coordinate;

out vec4 FragColor;

vec4 Glyph(int page, vec2 coordinate)
{
    if (page == 0) return texture(Texture0, coordinate);
    if (page == 1) return texture(Texture1, coordinate);
    if (page == 2) return texture(Texture2, coordinate);
    if (page == 3) return texture(Texture3, coordinate);
    if (page == 4) return texture(Texture4, coordinate);
    if (page == 5) return texture(Texture5, coordinate);
    if (page == 6) return texture(Texture6, coordinate);
    if (page == 7) return texture(Texture7, coordinate);
    if (page == 8) return texture(Texture8, coordinate);
    if (page == 9) return texture(Texture9, coordinate);
    if (page == 10) return texture(Texture10, coordinate);
    if (page == 11) return texture(Texture11, coordinate);
    if (page == 12) return texture(Texture12, coordinate);
    if (page == 13) return texture(Texture13, coordinate);
    if (page == 14) return texture(Texture14, coordinate);
    return texture(Texture15, coordinate);
}

void main()
{
    FragColor = TextColor * Glyph(int(Coordinate.z + 0.5), Coordinate.xy);
}
