/*
 * Exposes one bitmap from the generated Images resource class through a static property.
 */
using System.Drawing;

namespace Valrefen.Revit
{
    public class ResourceReader
    {
        public static Bitmap RenderingManagerCommand_Large { get
            {
                // Nothing is cached here, so each get reads the resource class again.
                return Valrefen.Revit.My.Resources.Images.RenderingManagerCommand_Large;
            } }
    }
}
