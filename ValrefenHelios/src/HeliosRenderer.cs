/*
 * Updates rendering objects from a DisplayParameters and the Helios environment in stages, then
 * draws an image off screen. The public RenderingImage runs UpdateRenderer, then
 * UpdateViewRenderer, then an optional callback, and hands the view renderer to an
 * OffScreenRenderer that is created on first use. UpdateRenderer has Helios fill display.Renderer
 * and raises RendererUpdated. UpdateViewRenderer copies that renderer, rebuilds the overlays and
 * raises ViewRendererUpdated. UpdateViewer runs separately and copies the environment name,
 * inverse transform, default view and sky-dome clip box onto a viewer. Null inputs end a method
 * early with a log entry, and each outside call is wrapped so its exception is logged.
 */
using System;
using Valrefen.Core;
using Valrefen.Graphics.OpenGL;
using Valrefen.UI.OpenGL;
using System.Runtime.Versioning;

namespace Valrefen.Helios
{
    [SupportedOSPlatform("windows")]
    public class HeliosRenderer
    {
        /// <summary>
        /// Stays null until the first image is requested, then is reused for every later image from
        /// this instance.
        /// </summary>
        private OffScreenRenderer? OffscreenRenderer;
        public HeliosStandalone? Helios { get; set; }

        /// <summary>
        /// Each event is raised only at the end of its matching Update method, after the earlier
        /// steps have run without returning early.
        /// </summary>
        public event EventHandler<GenericEventArgs<Renderer>>? RendererUpdated;
        public event EventHandler<GenericEventArgs<ViewRenderer>>? ViewRendererUpdated;
        public event EventHandler<GenericEventArgs<Viewer>>? ViewerUpdated;

        public HeliosRenderer() { }

        /// <summary>
        /// A null helios is kept rather than rejected. UpdateRenderer and UpdateViewer then stop at
        /// their Helios check, and AddOverlays adds nothing.
        /// </summary>
        public HeliosRenderer(HeliosStandalone helios)
        {
            if (helios == null)
                StringExtensions.Log("HeliosRenderer constructor: helios is null, continuing but Helios property will be null");

            Helios = helios;
        }

        /// <summary>
        /// Helios.DisplayEnvironment is expected to fill display.Renderer. The event fires only if
        /// that property is non-null after the call, and never if the call throws.
        /// </summary>
        public void UpdateRenderer(DisplayParameters display)
        {
            if (display == null)
            {
                StringExtensions.Log("HeliosRenderer.UpdateRenderer: display is null, cannot update renderer");
                return;
            }

            if (Helios == null)
            {
                StringExtensions.Log("HeliosRenderer.UpdateRenderer: Helios is null, cannot update renderer");
                return;
            }

            try
            {
                Helios.DisplayEnvironment(display);
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.UpdateRenderer: Exception calling DisplayEnvironment");
                return;
            }

            // Checked after DisplayEnvironment because that call runs before the renderer is read,
            // and the event needs the result.
            if (display.Renderer == null)
            {
                StringExtensions.Log("HeliosRenderer.UpdateRenderer: display.Renderer is null after DisplayEnvironment, cannot invoke event");
                return;
            }

            try
            {
                RendererUpdated?.Invoke(this, new GenericEventArgs<Renderer>(display.Renderer));
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.UpdateRenderer: Exception invoking RendererUpdated event");
            }
        }

        /// <summary>
        /// Does not check display.Renderer, so whatever UpdateRenderer left there, including null,
        /// is copied onto the view renderer. Only a failed assignment stops the later steps; a
        /// failed clear or overlay step is logged and the event still fires.
        /// </summary>
        public void UpdateViewRenderer(ViewRenderer viewRenderer, DisplayParameters display)
        {
            if (viewRenderer == null)
            {
                StringExtensions.Log("HeliosRenderer.UpdateViewRenderer: viewRenderer is null, cannot update");
                return;
            }

            if (display == null)
            {
                StringExtensions.Log("HeliosRenderer.UpdateViewRenderer: display is null, cannot update");
                return;
            }

            try
            {
                // If this assignment throws, the method returns before ClearOverlays, so the
                // previous overlays remain in place.
                viewRenderer.Renderer = display.Renderer;
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.UpdateViewRenderer: Exception setting viewRenderer.Renderer");
                return;
            }

            try
            {
                // Clearing first means each call leaves only the overlays that AddOverlays adds
                // this time, instead of stacking them on earlier ones.
                viewRenderer.ClearOverlays();
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.UpdateViewRenderer: Exception calling ClearOverlays");
            }

            try
            {
                AddOverlays(viewRenderer, display);
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.UpdateViewRenderer: Exception calling AddOverlays");
            }

            try
            {
                ViewRendererUpdated?.Invoke(this, new GenericEventArgs<ViewRenderer>(viewRenderer));
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.UpdateViewRenderer: Exception invoking ViewRendererUpdated event");
            }
        }

        /// <summary>
        /// The default view is read before Transform is replaced and applied again afterward, so it
        /// is applied on top of the new transform. Each step has its own try block, so one failed
        /// step does not stop the rest or the ViewerUpdated event.
        /// </summary>
        public void UpdateViewer(Viewer viewer, DisplayParameters display)
        {
            if (viewer == null)
            {
                StringExtensions.Log("HeliosRenderer.UpdateViewer: viewer is null, cannot update");
                return;
            }

            if (Helios == null)
            {
                StringExtensions.Log("HeliosRenderer.UpdateViewer: Helios is null, cannot update viewer");
                return;
            }

            if (display == null)
            {
                StringExtensions.Log("HeliosRenderer.UpdateViewer: display is null, cannot update viewer");
                return;
            }

            try
            {
                // A null environment name becomes an empty string instead of being passed through.
                viewer.ViewerName = Helios.EnvironmentName ?? string.Empty;
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.UpdateViewer: Exception setting ViewerName");
            }

            // Stays at its default value if reading viewer.View fails, and that value is skipped
            // by the check further down.
            DefaultView defaultView = default;
            try
            {
                defaultView = viewer.View;
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.UpdateViewer: Exception getting viewer.View");
            }

            try
            {
                if (Helios.Environment?.Transform != null)
                {
                    // The viewer receives the inverse of the environment transform. With a null
                    // Environment or Transform, the viewer keeps its current transform.
                    viewer.Transform = Helios.Environment.Transform.Inverse;
                }
                else
                {
                    StringExtensions.Log("HeliosRenderer.UpdateViewer: Helios.Environment or Transform is null, cannot set viewer Transform");
                }
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.UpdateViewer: Exception setting viewer.Transform");
            }

            try
            {
                // Only a view that differs from default(DefaultView) is applied again.
                if (defaultView != default(DefaultView))
                {
                    viewer.ApplyDefaultView(defaultView);
                }
            }
            catch (Exception ex)
            {
                ex.Log($"HeliosRenderer.UpdateViewer: Exception applying default view '{defaultView}'");
            }

            try
            {
                if (Helios.Daylighting != null)
                {
                    // A clip box is set only when both flags are true. For example,
                    // DaylightEnabled true with display.SkyDome false gives null, which clears any
                    // box set earlier.
                    viewer.CustomClipBoundingBox = (Helios.Daylighting.DaylightEnabled && display.SkyDome) ? Helios.Daylighting.SkyDomeBoundingBox : null;
                }
                else
                {
                    StringExtensions.Log("HeliosRenderer.UpdateViewer: Helios.Daylighting is null, setting CustomClipBoundingBox to null");
                    viewer.CustomClipBoundingBox = null;
                }
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.UpdateViewer: Exception setting CustomClipBoundingBox");
            }

            try
            {
                ViewerUpdated?.Invoke(this, new GenericEventArgs<Viewer>(viewer));
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.UpdateViewer: Exception invoking ViewerUpdated event");
            }
        }

        /// <summary>
        /// Labels and the color scale are added only once the calculation reports Complete. Any
        /// other progress state returns quietly without a log entry.
        /// </summary>
        private void AddOverlays(ViewRenderer viewRenderer, DisplayParameters display)
        {
            if (viewRenderer == null)
            {
                StringExtensions.Log("HeliosRenderer.AddOverlays: viewRenderer is null, cannot add overlays");
                return;
            }

            if (display == null)
            {
                StringExtensions.Log("HeliosRenderer.AddOverlays: display is null, cannot add overlays");
                return;
            }

            if (Helios == null)
            {
                StringExtensions.Log("HeliosRenderer.AddOverlays: Helios is null, cannot add overlays");
                return;
            }

            try
            {
                if (Helios.Calculation == null)
                {
                    StringExtensions.Log("HeliosRenderer.AddOverlays: Helios.Calculation is null, cannot check ProgressState");
                    return;
                }

                if (Helios.Calculation.ProgressState != CalculationProgressState.Complete)
                    return;

                display.AddLabelsAndColorScaleOverlay(viewRenderer);
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.AddOverlays: Exception adding overlays");
            }
        }

        /// <summary>
        /// Returns null for null inputs or when a stage throws out to this method. Because
        /// UpdateRenderer and UpdateViewRenderer log and return on their own failures, drawing
        /// continues with whatever state they left.
        /// </summary>
        public System.Drawing.Bitmap? RenderingImage(ViewRenderer viewRenderer, DisplayParameters display, Action<ViewRenderer>? postDraw)
        {
            if (viewRenderer == null)
            {
                StringExtensions.Log("HeliosRenderer.RenderingImage: viewRenderer is null, returning null");
                return null;
            }

            if (display == null)
            {
                StringExtensions.Log("HeliosRenderer.RenderingImage: display is null, returning null");
                return null;
            }

            try
            {
                UpdateRenderer(display);
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.RenderingImage: Exception in UpdateRenderer");
                return null;
            }

            try
            {
                UpdateViewRenderer(viewRenderer, display);
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.RenderingImage: Exception in UpdateViewRenderer");
                return null;
            }

            // postDraw runs after the overlays are rebuilt and before the image is generated, so
            // changes it makes to the view renderer appear in the image. If it throws, the failure
            // is logged and the image is still produced.
            if (postDraw != null)
            {
                try
                {
                    postDraw(viewRenderer);
                }
                catch (Exception ex)
                {
                    ex.Log("HeliosRenderer.RenderingImage: Exception invoking postDraw callback");
                }
            }

            try
            {
                // Calls the private overload, which only draws and does not run any update step.
                return RenderingImage(viewRenderer);
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.RenderingImage: Exception generating image");
                return null;
            }
        }

        /// <summary>
        /// Creates the shared OffScreenRenderer on first use. If creation throws, the field stays
        /// null and the next call tries again.
        /// </summary>
        private System.Drawing.Bitmap? RenderingImage(ViewRenderer viewRenderer)
        {
            if (viewRenderer == null)
            {
                StringExtensions.Log("HeliosRenderer.RenderingImage (private): viewRenderer is null, returning null");
                return null;
            }

            try
            {
                if (OffscreenRenderer == null)
                {
                    try
                    {
                        OffscreenRenderer = new OffScreenRenderer();
                    }
                    catch (Exception ex)
                    {
                        ex.Log("HeliosRenderer.RenderingImage: Exception creating OffScreenRenderer");
                        return null;
                    }
                }

                if (OffscreenRenderer == null)
                {
                    StringExtensions.Log("HeliosRenderer.RenderingImage: OffscreenRenderer is still null after creation, returning null");
                    return null;
                }

                System.Drawing.Bitmap? img = null;
                try
                {
                    // A throwing GenerateImage returns null right away, without reaching the later
                    // null log.
                    img = OffscreenRenderer.GenerateImage(viewRenderer);
                }
                catch (Exception ex)
                {
                    ex.Log("HeliosRenderer.RenderingImage: Exception calling GenerateImage");
                    return null;
                }

                // A null image is logged but still returned, so callers get null both for failures
                // and for an empty result.
                if (img == null)
                {
                    StringExtensions.Log("HeliosRenderer.RenderingImage: GenerateImage returned null");
                }

                return img;
            }
            catch (Exception ex)
            {
                ex.Log("HeliosRenderer.RenderingImage: Unexpected exception generating image");
                return null;
            }
        }
    }
}
