using Valrefen.Core;

namespace Valrefen.Graphics;

/// <summary>
/// A printed line of text: a quad for each glyph, laid along the advance from the pen's start to
/// its end. FontInfo.Print gives it in ems with the baseline at y = 0.
/// </summary>
public class FontGlyphString
{
    public FontGlyphString(IEnumerable<FontGlyphQuad> glyphs, LineSegment3 textAdvance)
    {
        Glyphs = glyphs.ToList();
        TextAdvance = textAdvance;
    }

    public IReadOnlyList<FontGlyphQuad> Glyphs { get; }

    public LineSegment3 TextAdvance { get; }

    public AxisAlignedBoundingBox3 BoundingBox => new AxisAlignedBoundingBox3(Glyphs.SelectMany(glyph => glyph.Quad.Nodes));

    public FontGlyphString Transform(Transform3 transform)
    {
        return new FontGlyphString(Glyphs.Select(glyph => new FontGlyphQuad(glyph.Glyph, glyph.Quad.Transform(transform))), TextAdvance.Transform(transform));
    }
}

/// <summary>
/// A glyph and the quad it is drawn on: nodes bottom-left, bottom-right, top-right, top-left,
/// matching FontGlyphTextureInfo.TextureCoordinates.
/// </summary>
public class FontGlyphQuad
{
    public FontGlyphQuad(FontGlyph glyph, Polygon3 quad)
    {
        Glyph = glyph;
        Quad = quad;
    }

    public FontGlyph Glyph { get; }

    public Polygon3 Quad { get; }
}
