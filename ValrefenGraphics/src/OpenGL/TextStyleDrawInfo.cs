/*
 * Pairs a text style with the shader uniform locations for its colour and billboard mode; the
 * one-argument constructor sets both to -1, the value OpenGL uses for no location.
 */
using Valrefen.Core;

namespace Valrefen.Graphics.OpenGL
{
    public class TextStyleDrawInfo
    {
        public TextStyleDrawInfo(TextStyle style) : this(style, -1, -1) { }
        public TextStyleDrawInfo(TextStyle style, int textColorUniformLocation, int billboardModeEnabledUniformLocation)
        { 
            Style = style;
            TextColorUniformLocation = textColorUniformLocation;
            BillboardModeEnabledUniformLocation = billboardModeEnabledUniformLocation;
        }

        public TextStyle Style { get; set; }
        public int TextColorUniformLocation { get; set; }
        public int BillboardModeEnabledUniformLocation { get; set; }
    }
}
