/*
 * Wraps an OpenGL framebuffer object built from a fixed set of render buffer and texture
 * attachments. The constructor snapshots both sequences and builds the framebuffer at once: it
 * binds a new id, attaches each render buffer and then each texture at mip level 0, checks
 * completeness and unbinds to 0. A GL context must therefore be current whenever an instance is
 * created. Size and MultiSamplingLevel report the first attachment's value, and the Change methods
 * forward new values to every attachment.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Diagnostics;

using OpenTK.Graphics;
using OpenTK.Graphics.OpenGL;
using BufferTarget = OpenTK.Graphics.OpenGL.BufferTarget;
using ErrorCode = OpenTK.Graphics.OpenGL.ErrorCode;
using FramebufferErrorCode = OpenTK.Graphics.OpenGL.FramebufferErrorCode;
using GenerateMipmapTarget = OpenTK.Graphics.OpenGL.GenerateMipmapTarget;
using GL = OpenTK.Graphics.OpenGL.GL;
using Image = System.Drawing.Image;
using PixelFormat = OpenTK.Graphics.OpenGL.PixelFormat;
using PixelInternalFormat = OpenTK.Graphics.OpenGL.PixelInternalFormat;
using PixelType = OpenTK.Graphics.OpenGL.PixelType;
using TextureParameterName = OpenTK.Graphics.OpenGL.TextureParameterName;
using TextureTarget = OpenTK.Graphics.OpenGL.TextureTarget;

namespace Valrefen.Graphics.OpenGL
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class FrameBufferInfo
    {
        private int _Id;
        private List<RenderBufferInfo> _Buffers;
        private List<TextureBufferInfo> _Textures;

        /// <summary>
        /// Framebuffer with render buffer attachments only.
        /// </summary>
        public FrameBufferInfo(IEnumerable<RenderBufferInfo> renderBuffers)
            : this(renderBuffers, Enumerable.Empty<TextureBufferInfo>())
        { }
        /// <summary>
        /// Framebuffer with texture attachments only.
        /// </summary>
        public FrameBufferInfo(IEnumerable<TextureBufferInfo> textures)
            : this(new List<RenderBufferInfo>(), textures)
        { }
        public FrameBufferInfo(IEnumerable<RenderBufferInfo> renderBuffers, IEnumerable<TextureBufferInfo> textures)
        {
            // ToList copies the sequences, so later changes to the caller's collections do not
            // alter the attachments.
            _Buffers = renderBuffers.ToList();
            _Textures = textures.ToList();
            CreateFrameBuffer();
        }
        private void CreateFrameBuffer()
        {
            _Id = GL.GenFramebuffer();
            // The attach and status calls below act on whichever framebuffer is bound, so this one
            // must be bound first.
            GL.BindFramebuffer(FramebufferTarget.Framebuffer, _Id);
            foreach (RenderBufferInfo b in Buffers)
            {
                GL.FramebufferRenderbuffer(FramebufferTarget.Framebuffer, b.Attachment, RenderbufferTarget.Renderbuffer, b.Id);
            }
            foreach (TextureBufferInfo t in Textures)
            {
                GL.FramebufferTexture(FramebufferTarget.Framebuffer, t.Attachment, t.Id, 0);
            }
            // Must run while this framebuffer is still bound, because the check queries the
            // currently bound target.
            CheckFrameBufferStatus();
            // Rebinds the default framebuffer (0), not whichever framebuffer was bound before the
            // call.
            GL.BindFramebuffer(FramebufferTarget.Framebuffer, 0);
        }
        public static void CheckFrameBufferStatus()
        {
            // An incomplete framebuffer is reported only by a message box with a debugger
            // attached; otherwise execution continues silently. Because the method is static, it
            // checks whatever framebuffer is bound at the time.
            if (GL.CheckFramebufferStatus(FramebufferTarget.Framebuffer) != FramebufferErrorCode.FramebufferComplete)
                if (Debugger.IsAttached)
                {
                    MessageBox.Show("GL.CheckFramebufferStatus not complete!");
                }
        }

        public int Id
        {
            get { return _Id; }
        }

        public IReadOnlyList<RenderBufferInfo> Buffers
        {
            get { return _Buffers; }
        }

        public IReadOnlyList<TextureBufferInfo> Textures
        {
            get { return _Textures; }
        }


        public System.Drawing.Size Size
        {
            get
            {
                // Returning inside the loop yields the first render buffer's size. Render buffers
                // take precedence over textures, and with no attachments the result is 0×0. For
                // example, with no render buffers and one 640×480 texture, the result is 640×480.
                foreach (RenderBufferInfo r in Buffers)
                {
                    return r.Size;
                }
                foreach (TextureBufferInfo t in Textures)
                {
                    return t.Size;
                }
                return new System.Drawing.Size(0, 0);
            }
        }
        public void ChangeSize(System.Drawing.Size size)
        {
            // No binding happens here and nothing is reattached, so attachment ids are relied on
            // to stay the same across a resize.
            foreach (RenderBufferInfo r in Buffers)
            {
                r.ChangeSize(size);
            }
            foreach (TextureBufferInfo t in Textures)
            {
                t.ChangeSize(size);
            }
        }


        public int MultiSamplingLevel
        {
            get
            {
                foreach (RenderBufferInfo r in Buffers)
                {
                    return r.MultiSamplingLevel;
                }
                foreach (TextureBufferInfo t in Textures)
                {
                    return t.MultiSamplingLevel;
                }
                // Zero when the framebuffer has no attachments.
                return 0;
            }
        }
        public void ChangeMultiSamplingLevel(int level)
        {
            // Render buffers are reattached neither before nor after this loop, so their ids are
            // relied on to stay the same.
            foreach (RenderBufferInfo r in Buffers)
            {
                r.ChangeMultiSamplingLevel(level);
            }
            // A texture switched to or from multisampling has a new id, so it is attached again.
            GL.BindFramebuffer(FramebufferTarget.Framebuffer, _Id);
            foreach (TextureBufferInfo t in Textures)
            {
                t.ChangeMultiSamplingLevel(level);
                GL.FramebufferTexture(FramebufferTarget.Framebuffer, t.Attachment, t.Id, 0);
            }
            // Unbinds to the default framebuffer, as in CreateFrameBuffer.
            GL.BindFramebuffer(FramebufferTarget.Framebuffer, 0);
        }
    }
}
