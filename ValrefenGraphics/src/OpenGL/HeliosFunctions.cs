using System.Collections.Concurrent;
using System.Runtime.Versioning;
using OpenTK;
using OpenTK.Graphics;
using OpenTK.Graphics.OpenGL;

namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    /// Contains code for various OpenGL functions used in the Helios printing engine.
    /// </summary>
    public sealed class HeliosFunctions
    {
        /// <summary>
        /// Private constructor to prevent instantiation.
        /// </summary>
        HeliosFunctions()
        {
        }

        /// <summary>
        /// Generates display list ID.
        /// </summary>
        /// <returns>Display list ID.</returns>
        public static int GenList()
        {
            // Display lists are legacy fixed-function objects, so a compatibility profile context
            // is required; zero is returned on failure.
            return GL.GenLists(1);
        }

        /// <summary>
        /// Gets the <see cref="int"/> value of the <see cref="EnableCap.PolygonOffsetFill"/>
        /// </summary>
        /// <returns><see cref="int"/> corresponding to polygon offset fill.</returns>
        public static int PolygonOffsetFill()
        {
            // This raw value is returned so callers can pass an int where a typed enum is not
            // accepted.
            return 0x8037;
        }
    }
}
