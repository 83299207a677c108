using System.Drawing;
using System.Globalization;
using System.Resources;

namespace Valrefen.HeliosViewer.My.Resources
{
    /// <summary>
    /// The images of Resources.resx (blank placeholders for the missing art).
    /// </summary>
    internal static class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager => resourceMan ??= new ResourceManager("Valrefen.HeliosViewer.My.Resources.Resources", typeof(Resources).Assembly);

        internal static CultureInfo Culture { get; set; }

        private static Bitmap GetBitmap(string name) => (Bitmap)ResourceManager.GetObject(name, Culture);

        internal static Bitmap Calculate => GetBitmap(nameof(Calculate));
        internal static Bitmap CalculationPoints => GetBitmap(nameof(CalculationPoints));
        internal static Bitmap CancelCalculation => GetBitmap(nameof(CancelCalculation));
        internal static Bitmap Copy => GetBitmap(nameof(Copy));
        internal static Bitmap DaylightingElectricEnabled_Large => GetBitmap(nameof(DaylightingElectricEnabled_Large));
        internal static Bitmap DaylightingElectricEnabled_Small => GetBitmap(nameof(DaylightingElectricEnabled_Small));
        internal static Bitmap DaylightingEnabled_Large => GetBitmap(nameof(DaylightingEnabled_Large));
        internal static Bitmap DaylightingEnabled_Small => GetBitmap(nameof(DaylightingEnabled_Small));
        internal static Bitmap DefaultFormIcon_Small => GetBitmap(nameof(DefaultFormIcon_Small));
        internal static Bitmap DirectionU => GetBitmap(nameof(DirectionU));
        internal static Bitmap DirectionV => GetBitmap(nameof(DirectionV));
        internal static Bitmap DisplayOptions => GetBitmap(nameof(DisplayOptions));
        internal static Bitmap GrayScale => GetBitmap(nameof(GrayScale));
        internal static Bitmap Help => GetBitmap(nameof(Help));
        internal static Bitmap Layout => GetBitmap(nameof(Layout));
        internal static Bitmap MeshOverlay => GetBitmap(nameof(MeshOverlay));
        internal static Bitmap NextCalculationStep => GetBitmap(nameof(NextCalculationStep));
        internal static Bitmap PatchElementMeshOverlay => GetBitmap(nameof(PatchElementMeshOverlay));
        internal static Bitmap PauseCalculation => GetBitmap(nameof(PauseCalculation));
        internal static Bitmap PseudoColorMeshOverlay => GetBitmap(nameof(PseudoColorMeshOverlay));
        internal static Bitmap PsuedoColor => GetBitmap(nameof(PsuedoColor));
        internal static Bitmap Raytrace_Large => GetBitmap(nameof(Raytrace_Large));
        internal static Bitmap Raytrace_Small => GetBitmap(nameof(Raytrace_Small));
        internal static Bitmap Save => GetBitmap(nameof(Save));
        internal static Bitmap ShowIsolinesCommand => GetBitmap(nameof(ShowIsolinesCommand));
    }
}
