using Valrefen.Core;
#region Imports

using System.Collections.Concurrent;
using System.Drawing;
using OpenTK;
using OpenTK.Graphics;
using OpenTK.Graphics.OpenGL;

#endregion

namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    ///     Represents information about a render buffer when rendering graphics content
    ///     to an offscreen buffer.
    /// </summary>
    public class RenderBufferInfo
    {
        #region Private Fields

        /// <summary>
        /// The ID is zero when no renderbuffer name was generated, and Update then does nothing.
        /// </summary>
        private int _Id;
        private readonly RenderbufferStorage _Storage;
        private readonly FramebufferAttachment _Attachment;
        private Size _Size;
        private int _MultiSamplingLevel;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes new instance of <see cref="RenderBufferInfo"/>.
        /// </summary>
        /// <param name="storage">Renderbuffer storage format.</param>
        /// <param name="attachment">Framebuffer color attachment point.</param>
        /// <param name="size">Size of the buffer.</param>
        /// <param name="multiSamplingLevel">Number of samples taken per pixel.</param>
        public RenderBufferInfo(RenderbufferStorage storage, FramebufferAttachment attachment, Size size, int multiSamplingLevel)
        {
            this._Storage = storage;

            this._Attachment = attachment;

            this._Size = size;

            this._MultiSamplingLevel = multiSamplingLevel;

            // A current GL context is required; storage is allocated right away so the buffer can
            // be attached immediately.
            this._Id = GL.GenRenderbuffer();

            Update();
        }

        /// <summary>
        /// Updates buffer with current values for size, mode, multiSamplingLevel.
        /// </summary>
        private void Update()
        {
            // Abort if not a valid ID;
            if (this.Id == 0)
            {
                // With ID 0 there is no buffer to allocate, so the storage calls are skipped.
                return;
            }

            // Bind buffer.
            GL.BindRenderbuffer(RenderbufferTarget.Renderbuffer, this.Id);

            // Load data.
            if (this.MultiSamplingLevel > 0)
            {
                // Any level above zero selects multisampled storage, and the level must not exceed
                // the driver's maximum sample count.
                GL.RenderbufferStorageMultisample(RenderbufferTarget.Renderbuffer, this.MultiSamplingLevel, this.Storage,
                    this.Size.Width, this.Size.Height);

            }
            else
            {
                GL.RenderbufferStorage(RenderbufferTarget.Renderbuffer, this.Storage, this.Size.Width,
                this.Size.Height);
            }

            // Unbind buffer.
            GL.BindRenderbuffer(RenderbufferTarget.Renderbuffer, 0);
        }

        #endregion 

        #region Public Properties

        /// <summary>
        /// Gets an <see cref="int"/> containing the ID of the buffer.
        /// </summary>
        public int Id
        {
            get { return this._Id; }
        }

        /// <summary>
        /// Gets a <see cref="RenderbufferStorage"/> specifying the storage format for the render buffer.
        /// </summary>
        public RenderbufferStorage Storage
        {
            get { return this._Storage; }
        }

        /// <summary>
        /// Gets a <see cref="FramebufferAttachment"/> specifying the attachment point to which to attach the render buffer.
        /// </summary>
        public FramebufferAttachment Attachment
        {
            get { return this._Attachment; }
        }

        /// <summary>
        /// Gets a <see cref="Size"/> specifying the size of the renderable area- essentially, size of the offscreen image.
        /// </summary>
        public Size Size
        {
            get { return this._Size; }
        }

        /// <summary>
        /// Changes size of renderable area.
        /// </summary>
        /// <param name="size"><see cref="Size"/> specifying new size of the renderable area.</param>
        public void ChangeSize(Size size)
        {
            // Reallocating storage discards the previous contents, so the buffer must be redrawn
            // after a resize.
            this._Size = size;

            this.Update();
        }

       /// <summary>
       /// Gets an <see cref="int"/> specifying number of samples taken per pixel.
       /// </summary>
        public int MultiSamplingLevel
        {
            get { return this._MultiSamplingLevel; }
        }

        /// <summary>
        /// Changes multi-sampling level.
        /// </summary>
        /// <param name="level"><see cref="int"/> specifying new multi-sampling level.</param>
        public void ChangeMultiSamplingLevel(int level)
        {
            // Zero or a negative level falls back to single-sample storage.
            this._MultiSamplingLevel = level;

            this.Update();
        }
        #endregion
    }
}
