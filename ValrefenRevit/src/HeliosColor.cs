/*
 * Holds a changeable RGB colour as three doubles, set in the constructor or later by SetColor,
 * with no range checks on the values.
 */
namespace Valrefen.Revit
{
    public class HeliosColor
    {
        public double R { get; set; }
        public double G { get; set; }
        public double B { get; set; }

        /// <summary>
        /// Leaves R, G and B at zero, the default for double.
        /// </summary>
        public HeliosColor()
        {
        }
        public HeliosColor(double red, double green, double blue)
        {
            R = red;
            G = green;
            B = blue;
        }

        public void SetColor(double red, double green, double blue)
        {
            R = red;
            G = green;
            B = blue;
        }


    }
}
