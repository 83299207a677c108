/*
 * Allocates an OpenGL texture meant as a framebuffer attachment and keeps its storage in step with
 * a size and a multisampling level. Every change goes through Update, which rebinds the texture,
 * reallocates its image with no pixel data, sets clamping and linear filtering, then unbinds it. A
 * positive level uses the multisample target, and a level of 0 or less uses the plain 2D target,
 * so switching between them needs a new texture id.
 */
using System;
using System.Drawing;

using OpenTK.Graphics.OpenGL;

namespace Valrefen.Graphics.OpenGL
{
    public class TextureBufferInfo
    {
        private int _Id = -1;
        private PixelInternalFormat _Storage;
        private FramebufferAttachment _Attachment;
        private Size _Size;
        /// <summary>
        /// Sample count per pixel; 0 or below selects a plain texture without multisampling.
        /// </summary>
        private int _MultiSamplingLevel;
        public TextureBufferInfo(PixelInternalFormat storage, FramebufferAttachment attachment, Size size, int multiSamplingLevel) 
        {
            _Storage = storage;
            _Attachment = attachment;
            _Size = size;
            _MultiSamplingLevel = multiSamplingLevel;
            _Id = GL.GenTexture();

            // Allocates the storage right away, so the texture is usable as soon as the object is
            // constructed.
            Update();
        }

        private void Update()
        { 
            if (Id == 0) { // If we haven't initialized this buffer, there's nothing to change.
                return;
            }

            if (MultiSamplingLevel > 0) {
                GL.BindTexture(TextureTarget.Texture2DMultisample, Id);  
                // Passes false for fixed sample locations, so the driver may place samples
                // differently for each pixel.
                GL.TexImage2DMultisample (TextureTargetMultisample.Texture2DMultisample, MultiSamplingLevel, Storage, Size.Width, Size.Height, false);
            } else { 
                GL.BindTexture(TextureTarget.Texture2D, Id);  
                // The null data pointer only reserves Width by Height texels; their contents stay
                // undefined until something is rendered into them.
                GL.TexImage2D (TextureTarget.Texture2D, 0, Storage, Size.Width, Size.Height, 0, PixelFormat.Bgra, PixelType.UnsignedByte, System.IntPtr.Zero);
            }

            GL.TexParameter (TextureTarget.Texture2D, TextureParameterName.TextureWrapS, (int) TextureWrapMode.Clamp);
            GL.TexParameter (TextureTarget.Texture2D, TextureParameterName.TextureWrapT, (int) TextureWrapMode.Clamp);
            GL.TexParameter (TextureTarget.Texture2D, TextureParameterName.TextureMinFilter, (int) TextureMinFilter.Linear);
            GL.TexParameter (TextureTarget.Texture2D, TextureParameterName.TextureMagFilter, (int) TextureMagFilter.Linear);
            if (MultiSamplingLevel > 0) {
                GL.BindTexture(TextureTarget.Texture2DMultisample, 0);  
            } else { 
                GL.BindTexture(TextureTarget.Texture2D, 0);  
            }
        }

        public int Id 
        { 
            get { return _Id; }
        }

        public PixelInternalFormat Storage
        { 
            get {  return _Storage; }
        }

        public FramebufferAttachment Attachment
        { 
            get { return _Attachment; }
        }

        public Size Size
        { 
            get {  return _Size; }
        }

        public void ChangeSize(Size size)
        {
            _Size = size;
            // Reallocates the image at the new size under the same Id, which discards the existing
            // contents.
            Update();
        }

        public int MultiSamplingLevel
        { 
            get {  return _MultiSamplingLevel; }
        }

        /// <summary>
        /// Switching between 0 and a positive level replaces the texture, so Id changes.
        /// </summary>
        public void ChangeMultiSamplingLevel(int level)
        { 
            if (_Id != 0 && (level > 0) != (_MultiSamplingLevel > 0)) {
                GL.DeleteTexture(_Id);
                _Id = GL.GenTexture();
            }
            _MultiSamplingLevel = level;
            Update();
        }
    }
}
