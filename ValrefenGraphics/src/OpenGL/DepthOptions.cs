using Valrefen.Core;
using OpenTK.Graphics.OpenGL;

namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    /// Represents options for depth testing.
    /// </summary>
    public class DepthOptions
    {
        /// <summary>
        /// Defaults are enabled with Less, which matches the OpenGL default comparison.
        /// </summary>
        private bool _Enabled;
        private DepthFunction _Function;

        /// <summary>
        /// Initializes new instance of <see cref="DepthOptions"/>.
        /// </summary>
        public DepthOptions() : this(true)
        {
        }

        /// <summary>
        /// Initializes new instance of <see cref="DepthOptions"/>.
        /// </summary>
        /// <param name="enabled"><see cref="bool"/> indicating whether depth testing is enabled.</param>
        public DepthOptions(bool enabled) : this(enabled, DepthFunction.Less)
        {
        }

        /// <summary>
        /// Initializes new instance of <see cref="DepthOptions"/>.
        /// </summary>
        /// <param name="enabled"><see cref="bool"/> indicating whether depth testing is enabled.</param>
        /// <param name="depthFunction"><see cref="DepthFunction"/> specifying depth function to use.</param>
        public DepthOptions(bool enabled, DepthFunction depthFunction)
        {
            _Enabled = enabled;
            _Function = depthFunction;
        }

        /// <summary>
        /// Gets a <see cref="bool"/> indicating whether depth testing is enabled.
        /// </summary>
        public bool Enabled
        {
            get
            {
                return _Enabled;
            }
        }

        /// <summary>
        /// Gets the <see cref="DepthFunction"/> specifying depth function to use.
        /// </summary>
        public DepthFunction Function
        {
            get
            {
                return _Function;
            }
        }

        /// <summary>
        /// Sets up depth testing to use the specified depth testing options.
        /// </summary>
        public void EnableDepthTesting()
        {
            // This acts on the current GL context's global state, so it must be called on the
            // thread that owns that context.
            if (Enabled)
            {
                GL.Enable(EnableCap.DepthTest);
                GL.DepthFunc(Function);
            }
            else
            {
                // A disabled option actively turns depth testing off, so state left by an earlier
                // draw does not carry over.
                DisableDepthTesting();
            }
        }

        /// <summary>
        /// Disables depth testing.
        /// </summary>
        public void DisableDepthTesting()
        {
            GL.Disable(EnableCap.DepthTest);
        }
    }
}
