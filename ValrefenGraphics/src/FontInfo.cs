using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using Valrefen.Core;

namespace Valrefen.Graphics;

/// <summary>
/// A font made ready for drawing text with textures: the glyphs of a character set drawn white,
/// with their coverage as alpha, into texture pages; each glyph's place there; and Print, which
/// lays a string out as glyph quads in ems.
/// </summary>
public class FontInfo
{
    private readonly Dictionary<char, Polygon3> Quads = new Dictionary<char, Polygon3>();

    public FontInfo(FontSettings font, FontTextureOptions options)
    {
        Options = options;
        TypeFace = new FontTypeFace(font, options.CharacterSet);
        Glyphs = options.CharacterSet.Distinct().ToDictionary(character => character, character => new FontGlyph(character, this));
        CreateTextures();
    }

    public FontTextureOptions Options { get; }

    public FontTypeFace TypeFace { get; }

    public Dictionary<char, FontGlyph> Glyphs { get; }

    public List<Bitmap> Textures { get; } = new List<Bitmap>();

    public Dictionary<char, FontGlyphTextureInfo> GlyphTextureInfo { get; } = new Dictionary<char, FontGlyphTextureInfo>();

    /// <summary>
    /// Lays the text out from the origin along +X, each glyph after the advance of the ones before
    /// it. Every character must be in the character set.
    /// </summary>
    public FontGlyphString Print(string text)
    {
        var quads = new List<FontGlyphQuad>();
        double pen = 0;
        foreach (char character in text)
        {
            FontGlyph glyph = Glyphs[character];
            quads.Add(new FontGlyphQuad(glyph, Quads[character].Transform(Transform3.CreateTranslation(new Vector3(pen, 0, 0)))));
            pen += glyph.AdvanceWidth;
        }
        return new FontGlyphString(quads, new LineSegment3(Vector3.Origin, new Vector3(pen, 0, 0)));
    }

    /// <summary>
    /// Puts each glyph's black box, with the padding around it, in a cell of TextureGlyphSize
    /// pixels per em. Cells fill rows of the texture width; a full page starts the next one, or,
    /// without multiple textures, the one page grows down.
    /// </summary>
    private void CreateTextures()
    {
        int glyphSize = Options.TextureGlyphSize;
        int padding = Options.TextureCoordinatesPadding;
        int spacing = Options.TextureGlyphSpacing;
        var cells = new Dictionary<char, Rectangle>();
        var pages = new Dictionary<char, int>();
        var pageHeights = new List<int> { Options.TextureSize };
        int x = spacing, y = spacing, rowHeight = 0;
        foreach (var entry in Glyphs)
        {
            Vector3 extents = entry.Value.BoundingBox.Extents;
            var cell = new Size((int)Math.Ceiling(extents.X * glyphSize) + 2 * padding, (int)Math.Ceiling(extents.Y * glyphSize) + 2 * padding);
            if (x + cell.Width + spacing > Options.TextureSize)
            {
                x = spacing;
                y += rowHeight + spacing;
                rowHeight = 0;
            }
            if (y + cell.Height + spacing > Options.TextureSize && Options.MultipleTextures && y > spacing)
            {
                pageHeights.Add(Options.TextureSize);
                x = y = spacing;
                rowHeight = 0;
            }
            cells[entry.Key] = new Rectangle(new Point(x, y), cell);
            pages[entry.Key] = pageHeights.Count - 1;
            pageHeights[pageHeights.Count - 1] = Math.Max(pageHeights[pageHeights.Count - 1], y + cell.Height + spacing);
            x += cell.Width + spacing;
            rowHeight = Math.Max(rowHeight, cell.Height);
        }

        var canvases = new List<System.Drawing.Graphics>();
        foreach (int height in pageHeights)
        {
            var texture = new Bitmap(Options.TextureSize, height, PixelFormat.Format32bppArgb);
            Textures.Add(texture);
            System.Drawing.Graphics canvas = System.Drawing.Graphics.FromImage(texture);
            canvas.SmoothingMode = Options.AntiAliased ? SmoothingMode.AntiAlias : SmoothingMode.None;
            canvases.Add(canvas);
        }

        foreach (var entry in Glyphs)
        {
            FontGlyph glyph = entry.Value;
            Rectangle cell = cells[entry.Key];
            int page = pages[entry.Key];
            Vector3 minimum = glyph.BoundingBox.Minimum;
            using (var outline = (GraphicsPath)glyph.Outline.Clone())
            using (var placement = new Matrix())
            {
                placement.Translate(cell.X + padding, cell.Y + padding);
                placement.Scale(glyphSize, glyphSize);
                placement.Translate(-(float)minimum.X, -(float)minimum.Y);
                outline.Transform(placement);
                canvases[page].FillPath(Brushes.White, outline);
            }

            // The outline runs y down from the baseline and the quad y up, in ems.
            double left = minimum.X - (double)padding / glyphSize;
            double right = left + (double)cell.Width / glyphSize;
            double top = -(minimum.Y - (double)padding / glyphSize);
            double bottom = top - (double)cell.Height / glyphSize;
            Quads[entry.Key] = new Polygon3([new Vector3(left, bottom, 0), new Vector3(right, bottom, 0), new Vector3(right, top, 0), new Vector3(left, top, 0)], false);

            double width = Textures[page].Width;
            double height = Textures[page].Height;
            GlyphTextureInfo[entry.Key] = new FontGlyphTextureInfo(page,
            [
                new Vector2(cell.Left / width, cell.Bottom / height),
                new Vector2(cell.Right / width, cell.Bottom / height),
                new Vector2(cell.Right / width, cell.Top / height),
                new Vector2(cell.Left / width, cell.Top / height),
            ]);
        }

        canvases.ForEach(canvas => canvas.Dispose());
    }
}

/// <summary>
/// Where a glyph is in FontInfo's textures: the page, and the texture coordinates of its quad's
/// nodes (bottom-left, bottom-right, top-right, top-left), with v running down the bitmap.
/// </summary>
public class FontGlyphTextureInfo
{
    public FontGlyphTextureInfo(int texturePage, IReadOnlyList<Vector2> textureCoordinates)
    {
        TexturePage = texturePage;
        TextureCoordinates = textureCoordinates;
    }

    public int TexturePage { get; }

    public IReadOnlyList<Vector2> TextureCoordinates { get; }
}
