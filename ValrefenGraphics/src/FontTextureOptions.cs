namespace Valrefen.Graphics;

/// <summary>
/// How FontInfo draws the glyphs of a character set into textures: the texture width and the
/// glyph size in pixels (pixels per em), the padding around each glyph's black box and the
/// spacing between glyphs, anti-aliasing, and whether glyphs may spread over several textures
/// (else one texture grows to hold them all).
/// </summary>
public class FontTextureOptions
{
    public FontTextureOptions(string characterSet, int textureSize, int textureGlyphSize, int textureCoordinatesPadding, int textureGlyphSpacing, bool antiAliased, bool multipleTextures)
    {
        CharacterSet = characterSet;
        TextureSize = textureSize;
        TextureGlyphSize = textureGlyphSize;
        TextureCoordinatesPadding = textureCoordinatesPadding;
        TextureGlyphSpacing = textureGlyphSpacing;
        AntiAliased = antiAliased;
        MultipleTextures = multipleTextures;
    }

    public string CharacterSet { get; }
    public int TextureSize { get; }
    public int TextureGlyphSize { get; }
    public int TextureCoordinatesPadding { get; }
    public int TextureGlyphSpacing { get; }
    public bool AntiAliased { get; }
    public bool MultipleTextures { get; }
}
