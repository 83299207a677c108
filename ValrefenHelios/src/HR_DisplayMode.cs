/*
 * Lists display modes whose values are not in declaration order: render modes take 0, 4, 5 and 6,
 * and plain modes take 1 to 3.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum HR_DisplayMode
    {
        RenderSmooth = 0,
        RenderFlat = 6,
        RenderWireframe = 4,
        RenderWireframeHidden = 5,
        Shaded = 1,
        Wireframe = 2,
        WireframeHidden = 3
    }
}
