using Valrefen.Core;

namespace Valrefen.Helios
{
    /// <summary>
    /// One material of a HELIOS attributes file (.att): its index, name, and diffuse reflectance
    /// and transmittance colours.
    /// </summary>
    public class HeliosMaterial
    {
        public int Index { get; set; }
        public string Name { get; set; }
        public Color4 Reflectance { get; set; } = new Color4(0.5, 0.5, 0.5);
        public Color4 Transmittance { get; set; } = new Color4(0.0, 0.0, 0.0);

        public string PrecisionFormat { get; set; } = "0.######";

        /// <summary>
        /// The comment line that names the material, its index padded to the format given.
        /// </summary>
        public string CommentString(string indexFormat) => $"COMMENT {Index.ToString(indexFormat)} {Name}";

        /// <summary>
        /// The attribute line: index, reflectance and transmittance (R G B each).
        /// </summary>
        public string AttributeString()
        {
            return string.Join(" ", Index.ToString(), Format(Reflectance), Format(Transmittance));
        }

        private string Format(Color4 color)
            => $"< {color.R.ToInvariantString(PrecisionFormat)} {color.G.ToInvariantString(PrecisionFormat)} {color.B.ToInvariantString(PrecisionFormat)} >";
    }
}
