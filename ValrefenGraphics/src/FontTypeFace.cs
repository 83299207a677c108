using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using Valrefen.Core;

namespace Valrefen.Graphics;

/// <summary>
/// The metrics and outlines of a font's glyphs for the characters of a set, taken from GDI+
/// (System.Drawing). Glyph indices count the characters from 1; lengths are in ems, outlines have
/// the baseline at y = 0 with y running down.
/// </summary>
public class FontTypeFace
{
    private readonly FontFamily Family;
    private readonly FontStyle Style;
    private readonly float EmHeight;
    private readonly List<char> Characters = new List<char>();

    public FontTypeFace(FontSettings font, string characterSet)
    {
        using (Font drawingFont = font.CreateDrawingFont())
        {
            Family = drawingFont.FontFamily;
            Style = drawingFont.Style;
        }
        EmHeight = Family.GetEmHeight(Style);
        Height = Family.GetLineSpacing(Style) / EmHeight;
        Baseline = Family.GetCellAscent(Style) / EmHeight;
        double advanceHeight = Baseline + Family.GetCellDescent(Style) / EmHeight;

        using var measureFont = new Font(Family, EmHeight, Style, GraphicsUnit.Pixel);
        using var bitmap = new Bitmap(1, 1);
        using var graphics = System.Drawing.Graphics.FromImage(bitmap);
        using var format = (StringFormat)StringFormat.GenericTypographic.Clone();
        format.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
        graphics.TextRenderingHint = TextRenderingHint.AntiAlias;

        foreach (char character in characterSet.Distinct())
        {
            Characters.Add(character);
            ushort glyph = (ushort)Characters.Count;
            CharacterToGlyphMap[character] = glyph;
            RectangleF box;
            using (GraphicsPath outline = GetGlyphOutline(glyph, 1, 1))
            {
                box = outline.GetBounds();
            }
            double advance = graphics.MeasureString(character.ToString(), measureFont, PointF.Empty, format).Width / EmHeight;
            AdvanceWidths[glyph] = advance;
            AdvanceHeights[glyph] = advanceHeight;
            LeftSideBearings[glyph] = box.Left;
            RightSideBearings[glyph] = advance - box.Right;
            TopSideBearings[glyph] = Baseline + box.Top;
            BottomSideBearings[glyph] = advanceHeight - Baseline - box.Bottom;
            DistancesFromHorizontalBaselineToBlackBoxBottom[glyph] = box.Bottom;
        }
    }

    /// <summary>Line spacing.</summary>
    public double Height { get; }

    /// <summary>Distance from the top of the line to the baseline.</summary>
    public double Baseline { get; }

    public IDictionary<int, ushort> CharacterToGlyphMap { get; } = new Dictionary<int, ushort>();
    public IDictionary<ushort, double> AdvanceWidths { get; } = new Dictionary<ushort, double>();
    public IDictionary<ushort, double> AdvanceHeights { get; } = new Dictionary<ushort, double>();
    public IDictionary<ushort, double> TopSideBearings { get; } = new Dictionary<ushort, double>();
    public IDictionary<ushort, double> BottomSideBearings { get; } = new Dictionary<ushort, double>();
    public IDictionary<ushort, double> LeftSideBearings { get; } = new Dictionary<ushort, double>();
    public IDictionary<ushort, double> RightSideBearings { get; } = new Dictionary<ushort, double>();
    public IDictionary<ushort, double> DistancesFromHorizontalBaselineToBlackBoxBottom { get; } = new Dictionary<ushort, double>();

    /// <summary>
    /// The glyph's outline at the given em size. It is taken at the font's design size, where
    /// GDI+ doesn't round it to the pixel grid, then scaled; hintingEmSize isn't used.
    /// </summary>
    public GraphicsPath GetGlyphOutline(ushort glyph, double renderingEmSize, double hintingEmSize)
    {
        var outline = new GraphicsPath();
        outline.AddString(Characters[glyph - 1].ToString(), Family, (int)Style, EmHeight, new PointF(0, -Family.GetCellAscent(Style)), StringFormat.GenericTypographic);
        using var scaling = new Matrix();
        scaling.Scale((float)(renderingEmSize / EmHeight), (float)(renderingEmSize / EmHeight));
        outline.Transform(scaling);
        return outline;
    }
}
