/*
 * Wraps one character of a FontInfo typeface and derives its shapes from the typeface's glyph
 * outline on demand. The constructor resolves the character to a glyph index, and the metric
 * properties look up the typeface's per-glyph tables with that index. Outline is fetched once and
 * cached. BoundingBox and IsEmpty read it; Geometry flattens a copy into a Region3 with y pointing
 * up; SignedDistanceField scales that geometry into pixel space and renders it through
 * SignedDistanceFieldCreator. Each cached value is built on first access, so no shape is built for
 * glyphs whose shapes are never read.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valrefen.Core;
using Microsoft.VisualBasic;

namespace Valrefen.Graphics
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    [ImmutableObject(true)]
    public class FontGlyph
    {
        FontInfo _Font;
        char _Character;
        ushort _Glyph;
        bool _CharacterExistsInFont;
        /// <summary>
        /// The cached fields below start null and are filled by their properties on first read.
        /// </summary>
        AxisAlignedBoundingBox3 _BoundingBox;
        GraphicsPath _Outline;
        Region3 _Geometry;
        System.Drawing.Bitmap _SignedDistanceField;

        private static int Counter;

        public FontGlyph(char character, FontInfo font)
        {
            _Font = font;
            _Character = character;
            // AscW gives the character's code, which keys the typeface's character map. Whether
            // the lookup succeeded is kept in CharacterExistsInFont, and Glyph receives whatever
            // index the lookup yields.
            _CharacterExistsInFont = font.TypeFace.CharacterToGlyphMap.TryGetValue(Strings.AscW(character), out _Glyph);
        }

        private FontGlyph ShallowCopyWith(Action<FontGlyph> action)
        {
            // MemberwiseClone copies field references, so the copy shares the cached outline,
            // geometry and bitmap objects with this glyph unless the action replaces them.
            FontGlyph copyOtherGlyph = (FontGlyph)MemberwiseClone();
            action(copyOtherGlyph);
            return copyOtherGlyph;
        }

        //PROPERTIES

        public FontInfo Font
        {
            get { return _Font; }
        }

        public char Character
        {
            get { return _Character; }
        }

        public ushort Glyph
        {
            get { return _Glyph; }
        }

        public bool CharacterExistsInFont
        {
            get { return _CharacterExistsInFont; }
        }

        public double AdvanceWidth
        {
            get { return Font.TypeFace.AdvanceWidths[Glyph]; }
        }

        public double AdvanceHeight
        {
            get { return Font.TypeFace.AdvanceHeights[Glyph]; }
        }

        public double TopSideBearing
        {
            get { return Font.TypeFace.TopSideBearings[Glyph]; }
        }

        public double BottomSideBearing
        {
            get { return Font.TypeFace.BottomSideBearings[Glyph]; }
        }

        public double LeftSideBearing
        {
            get { return Font.TypeFace.LeftSideBearings[Glyph]; }
        }

        public double RightSideBearing
        {
            get { return Font.TypeFace.RightSideBearings[Glyph]; }
        }

        public double BaselineOffset
        {
            get { return Font.TypeFace.DistancesFromHorizontalBaselineToBlackBoxBottom[Glyph]; }
        }

        public AxisAlignedBoundingBox3 BoundingBox
        {
            get
            {
                if (_BoundingBox == null)
                {
                    // GetBounds works in the outline's own coordinates, so unlike Geometry this
                    // box keeps the outline's downward y axis.
                    RectangleF box = Outline.GetBounds();
                    // RectangleF.IsEmpty is true when the width or height is zero or negative, as
                    // for a blank character. That case yields a degenerate box at the origin.
                    if (box.IsEmpty)
                    {
                        _BoundingBox = new AxisAlignedBoundingBox3(Vector3.Origin, Vector3.Origin);
                    }
                    else
                    {
                        _BoundingBox = new AxisAlignedBoundingBox3(new Vector3(box.Left, box.Top, 0), new Vector3(box.Right, box.Bottom, 0));
                    }
                }

                return _BoundingBox;
            }
        }

        public bool IsEmpty
        {
            // Zero extents, such as the origin box built for an empty outline, make the glyph
            // count as empty.
            get { return BoundingBox.Extents.Magnitude() <= 0; }
        }

        public GraphicsPath Outline
        {
            get
            {
                if (_Outline == null)
                {
                    _Outline = Font.TypeFace.GetGlyphOutline(Glyph, 1, 1);
                }

                return _Outline;
            }
        }

        public Region3 Geometry
        {
            get
            {
                if (_Geometry == null)
                {
                    _Geometry = GetCharacterGeometry();
                }

                return _Geometry;
            }
        }

        /// <summary>
        /// Builds one Surface3 for each polygon whose normal is +Z, gathering the polygons that
        /// follow it until the next +Z polygon. For example, an "O" with an outer figure of normal
        /// +Z followed by an inner figure of the opposite normal yields one surface of two
        /// polygons. Figures before the first +Z polygon are dropped, because no surface list
        /// exists yet.
        /// </summary>
        private Region3 GetCharacterGeometry()
        {
            List<Surface3> outputSurfaces = new List<Surface3>();
            List<Polygon3> surface = null;

            // Flatten rewrites a path in place, so a clone is flattened to keep the cached
            // Outline's curves intact. A flatness of 0.001 bounds how far the line segments may
            // stray from the curves.
            GraphicsPath pg = (GraphicsPath)Outline.Clone();
            pg.Flatten(null, 0.001f);
            GraphicsPathIterator figures = new GraphicsPathIterator(pg);

            // NextSubpath reports start and end as inclusive point indices, so each figure takes
            // end - start + 1 points.
            for (int figure = 0; figure < figures.SubpathCount; figure++)
            {
                {
                    if (figures.NextSubpath(out int start, out int end, out bool closed) > 0)
                    {
                        List<Vector3> newVectors = new List<Vector3>();
                        // Y is negated to turn the outline's downward y axis upward, and the point
                        // order is reversed so the winding stays consistent after the flip.
                        newVectors.AddRange(pg.PathPoints.Skip(start).Take(end - start + 1).Select(p => new Vector3(p.X, -p.Y, 0)).Reverse());

                        //Create
                        Polygon3 polygon = new Polygon3(newVectors);

                        //Written clockwise
                        if (polygon.UnitNormal == Vector3.UnitZ)
                        {
                            if (surface != null)
                            {
                                outputSurfaces.Add(new Surface3(surface));
                            }

                            surface = new List<Polygon3>();
                        }

                        if (surface != null)
                        {
                            surface.Add(polygon);
                        }
                    }
                }
            }

            // Inside the loop a surface is only added when the next one begins, so the last one is
            // added here.
            if (surface != null)
            {
                outputSurfaces.Add(new Surface3(surface));
            }

            return new Region3(outputSurfaces);
        }

        public System.Drawing.Bitmap SignedDistanceField
        {
            get
            {
                if (_SignedDistanceField == null)
                {
                    _SignedDistanceField = CreateSignedDistanceField();
                }

                return _SignedDistanceField;
            }
        }

        private System.Drawing.Bitmap CreateSignedDistanceField()
        {
            // An empty glyph returns null, which leaves the cache null, so this check runs again
            // on every access.
            if (IsEmpty)
            {
                return null;
            }

            // The padding doubles as the spread, so distances saturate exactly at the margin left
            // around the glyph.
            SignedDistanceFieldCreator creator = new SignedDistanceFieldCreator(Font.Options.TextureCoordinatesPadding, 1);
            Vector3 padding = new Vector3(Font.Options.TextureCoordinatesPadding, Font.Options.TextureCoordinatesPadding, 0);

            // Moves the geometry's minimum corner to the origin, scales to texture pixels, then
            // shifts by the padding. For example, a glyph 0.5 units wide with TextureGlyphSize 64
            // and padding 4 spans x from 4 to 36.
            Transform3 transform = Transform3.CreateTranslation(-Geometry.BoundingBox.Minimum).Scale(Font.Options.TextureGlyphSize).Translate(padding);
            Region3 geometry2 = Geometry.Transform(transform);

            AxisAlignedBoundingBox3 newBox = geometry2.BoundingBox.Buffer(padding);

            // The buffered extents are rounded up to whole pixels, so a fractional right or top
            // edge still falls inside the bitmap.
            System.Drawing.Bitmap bitmap = creator.CreateFromRegion((int)Math.Round(Math.Ceiling(newBox.Extents.X)), (int)Math.Round(Math.Ceiling(newBox.Extents.Y)), geometry2);
            // Geometry y points up while bitmap rows run down, so the rows are flipped to put the
            // top of the glyph in the first row.
            bitmap.RotateFlip(System.Drawing.RotateFlipType.RotateNoneFlipY);

            return bitmap;
        }

        public override string ToString()
        {
            return string.Format("\"{0}\" {1} {2} {3}", Character, Glyph, CharacterExistsInFont, IsEmpty);
        }
    }
}
