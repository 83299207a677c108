/*
 * Holds four independent on/off switches: surface fills, surface edges, lines and text. They are
 * fixed at construction, since only getters are exposed, and the parameterless constructor leaves
 * all four off.
 */
namespace Valrefen.Graphics.OpenGL
{
    public class RendererDrawOptions
    {
        private bool _SurfaceFillsEnabled = false;
        private bool _SurfaceEdgesEnabled = false;
        private bool _LinesEnabled = false;
        private bool _TextEnabled = false;

        /// <summary>
        /// Every flag stays at its false field default, so a renderer given this instance has
        /// nothing enabled.
        /// </summary>
        public RendererDrawOptions() { }

        public RendererDrawOptions(bool surfaceFillsEnabled, bool surfaceEdgesEnabled, bool linesEnabled, bool textEnabled)
        { 
            _SurfaceFillsEnabled = surfaceFillsEnabled;
            _SurfaceEdgesEnabled = surfaceEdgesEnabled;
            _LinesEnabled = linesEnabled;
            _TextEnabled = textEnabled;
        }

        public bool SurfaceFillsEnabled
        { 
            get { return _SurfaceFillsEnabled; }
        }

        public bool SurfaceEdgesEnabled
        { 
            get { return _SurfaceEdgesEnabled; }
        }

        public bool LinesEnabled
        {
            get {  return _LinesEnabled; }
        }

        public bool TextEnabled
        { 
            get { return _TextEnabled; }
        }
    }
}
