using Valrefen.Core;
#region Imports

using System;
using System.Collections.Concurrent;
using System.Runtime.InteropServices;
using OpenTK;
using OpenTK.Graphics;
using OpenTK.Graphics.OpenGL;

#endregion

namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    ///     OpenGl extension methods used in the Helios printing engine.
    /// </summary>
    public static class Extensions
    {
        public static void SetAsCurrentViewport(this Viewport viewport)
        {
            // Viewport coordinates are rounded to whole pixels because GL viewports take integers.
            GL.Viewport(
                (int) Math.Round(viewport.Origin.X),
                (int) Math.Round(viewport.Origin.Y),
                (int) Math.Round(viewport.Size.X),
                (int) Math.Round(viewport.Size.Y));
        }

        #region Valrefen.Core to OpenTK Conversions

        /// <summary>
        ///     Converts instance to OpenTK format.
        /// </summary>
        /// <param name="vector"><see cref="Core.Vector2" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Vector2" /> instance.</returns>
        public static OpenTK.Vector2 ToVector2f(this Core.Vector2 vector)
        {
            // Double to float narrowing can lose precision for large or finely spaced coordinates.
            return new OpenTK.Vector2(
                (float) vector.X,
                (float) vector.Y
            );
        }

        /// <summary>
        ///     Converts instance to OpenTK format.
        /// </summary>
        /// <param name="vector"><see cref="Core.Vector2" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Vector2d" /> instance.</returns>
        public static Vector2d ToVector2d(this Core.Vector2 vector)
        {
            return new Vector2d(
                vector.X,
                vector.Y
            );
        }

        /// <summary>
        ///     Converts instance to OpenTK format ignoring Z component.
        /// </summary>
        /// <param name="vector"><see cref="Core.Vector3" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Vector2" /> instance.</returns>
        public static OpenTK.Vector2 ToVector2f(this Core.Vector3 vector)
        {
            // The Z component is dropped, so this only suits planar or screen-space use.
            return new OpenTK.Vector2(
                (float) vector.X,
                (float) vector.Y
            );
        }

        /// <summary>
        ///     Converts instance to OpenTK format ignoring Z component.
        /// </summary>
        /// <param name="vector"><see cref="Core.Vector3" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Vector2d" /> instance.</returns>
        public static Vector2d ToVector2d(this Core.Vector3 vector)
        {
            return new Vector2d(
                vector.X,
                vector.Y
            );
        }

        /// <summary>
        ///     Converts instance to OpenTK format.
        /// </summary>
        /// <param name="vector"><see cref="Core.Vector3" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Vector3" /> instance.</returns>
        public static OpenTK.Vector3 ToVector3f(this Core.Vector3 vector)
        {
            return new OpenTK.Vector3(
                (float) vector.X,
                (float) vector.Y,
                (float) vector.Z
            );
        }

        /// <summary>
        ///     Converts instance to OpenTK format.
        /// </summary>
        /// <param name="vector"><see cref="Core.Vector3" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Vector3d" /> instance.</returns>
        public static Vector3d ToVector3d(this Core.Vector3 vector)
        {
            return new Vector3d(
                vector.X,
                vector.Y,
                vector.Z
            );
        }

        /// <summary>
        ///     Converts instance to OpenTK format.
        /// </summary>
        /// <param name="vector"><see cref="Core.Vector4" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Vector4" /> instance.</returns>
        public static OpenTK.Vector4 ToVector4f(this Core.Vector4 vector)
        {
            return new OpenTK.Vector4(
                (float) vector.X,
                (float) vector.Y,
                (float) vector.Z,
                (float) vector.W
            );
        }

        /// <summary>
        ///     Converts instance to OpenTK format.
        /// </summary>
        /// <param name="vector"><see cref="Core.Vector4" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Vector4d" /> instance.</returns>
        public static Vector4d ToVector4d(this Core.Vector4 vector)
        {
            return new Vector4d(
                vector.X,
                vector.Y,
                vector.Z,
                vector.W
            );
        }

        /// <summary>
        ///     Converts instance to OpenTK format.
        /// </summary>
        /// <param name="vector"><see cref="Core.Color4" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Vector4" /> instance.</returns>
        public static OpenTK.Vector4 ToVector4f(this Core.Color4 vector)
        {
            // Colour channels map in X, Y, Z, W order, so X, Y, Z must hold red, green and blue,
            // with W holding alpha.
            return new OpenTK.Vector4(
                (float) vector.X,
                (float) vector.Y,
                (float) vector.Z,
                (float) vector.W
            );
        }

        /// <summary>
        ///     Converts instance to OpenTK format.
        /// </summary>
        /// <param name="vector"><see cref="Core.Color4" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Vector4d" /> instance.</returns>
        public static Vector4d ToVector4d(this Core.Color4 vector)
        {
            return new Vector4d(
                vector.X,
                vector.Y,
                vector.Z,
                vector.W
            );
        }

        /// <summary>
        ///     Converts instance to OpenTK format.
        /// </summary>
        /// <param name="color"><see cref="Core.Vector4" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Graphics.Color4" /> instance.</returns>
        public static OpenTK.Graphics.Color4 ToColor4f(this Core.Vector4 color)
        {
            return new OpenTK.Graphics.Color4(
                (float) color.X,
                (float) color.Y,
                (float) color.Z,
                (float) color.W
            );
        }

        /// <summary>
        ///     Converts instance to OpenTK format.
        /// </summary>
        /// <param name="color"><see cref="Core.Color4" /> instance to convert.</param>
        /// <returns>Resulting <see cref="OpenTK.Graphics.Color4" /> instance.</returns>
        public static OpenTK.Graphics.Color4 ToColor4f(this Core.Color4 color)
        {
            return new OpenTK.Graphics.Color4(
                (float) color.X,
                (float) color.Y,
                (float) color.Z,
                (float) color.W
            );
        }

        #endregion

        #region OpenGL Windowing Convenience Methods

        /// <summary>
        /// Gets a native device context handle for a context.
        /// </summary>
        /// <param name="context">Context.</param>
        /// <returns>Native handle.</returns>
        public static IntPtr DeviceContextHandle(this IGraphicsContext context)
        {
            // The device context is read through a private property of the context's
            // implementation, so this depends on the internals of the OpenTK version in use.
            return Reflection.PrivatePropertyGet<IGraphicsContext, IntPtr>(
                ((IGraphicsContextInternal) context).Implementation,
                "DeviceContext");
        }

        /// <summary>
        /// Gets a native render context handle for a context.
        /// </summary>
        /// <param name="context">Context.</param>
        /// <returns>Native handle.</returns>
        public static IntPtr RenderContextHandle(this IGraphicsContext context)
        {
            // This cast requires the context to implement the internal interface; any other
            // implementation throws InvalidCastException.
            return ((IGraphicsContextInternal) context).Context.Handle;
        }

        /// <summary>
        /// Gets an <see cref="bool" /> indicating whether hardware rendering is used
        /// to draw the current rendering context.
        /// </summary>
        /// <param name="renderContext">Render context.</param>
        /// <param name="deviceContext">Native device context handle.</param>
        /// <returns><see cref="bool"/> indicating whether hardware supported rendering mode is enabled.</returns>
        public static bool HardwareAccelerated(this IGraphicsContext renderContext, IntPtr deviceContext)
        {
            // Any failure, such as no pixel format index or a failed native call, is reported as
            // software rendering instead of an error.
            try
            {
                // DescribePixelFormat fills this struct in place, and its size is passed so the
                // native side knows the layout.
                Pfd.PixelFormatDescriptorWrapper.PixelFormatDescriptor pfd = default(Pfd.PixelFormatDescriptorWrapper.PixelFormatDescriptor);

                // Get the PFD
                Pfd.PixelFormatDescriptorWrapper.DescribePixelFormat(
                    deviceContext,
                    renderContext.GraphicsMode.Index.Value,
                    Marshal.SizeOf(pfd),
                    ref pfd
                );

                // Only a mode reported as hardware counts, so any other mode returns false.
                return pfd.Mode == Pfd.PixelFormatDescriptorWrapper.RenderingMode.Hardware;
            }
            catch (Exception e)
            {
                return false;
            }
        }
        #endregion
    }
}
