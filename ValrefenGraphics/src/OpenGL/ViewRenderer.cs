/*
 * Renders one view into the current OpenGL context: it clears to the background colour, draws an
 * optional gradient background quad, the main Renderer, each overlay and an optional axes icon,
 * with each overlay in its own sub-viewport. Draw is the entry point: it rejects re-entrant calls,
 * lets BeforeDraw handlers cancel, and picks an anti-aliasing path. With no anti-aliasing it draws
 * one pass; with the legacy path it sums jittered passes in the GL accumulation buffer; otherwise
 * it blends jittered passes into a float attachment of an offscreen framebuffer and blits the
 * result to framebuffer 0. Every child renderer gets this view as Parent, so context settings
 * resolve through the parent chain. A display setting change raises Redraw, and a background
 * colour change also discards the cached gradient renderer so that it is rebuilt on its next use.
 */
using OpenTK.Graphics.OpenGL;
using System;
using System.Collections.Generic;
using System.Linq;
using Valrefen.Core;
using System.Runtime.Versioning;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using MoreLinq;

namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    /// The Windows-only attribute matches the System.Drawing usage, so platform analyzers flag
    /// callers on other platforms.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class ViewRenderer : IRenderNode
    {
        /// <summary>
        /// This leaves Parent null, so Parent must be assigned before get_RenderContextSettings is
        /// called, because that method forwards to it.
        /// </summary>
        public ViewRenderer() : this(null) { }

        public ViewRenderer(IRenderNode parent)
        {
            Parent = parent;

            // The DisplaySettings setter copies into this same instance rather than replacing it,
            // so this subscription stays attached for the life of the view.
            DisplaySettings.PropertyChanged += OnDisplaySettingsChanged;
        }

        /// <summary>
        /// Every property change requests a redraw. Only a BackgroundColor change also drops the
        /// gradient renderer, because its corner colours are derived from the background colour
        /// once, at creation.
        /// </summary>
        private void OnDisplaySettingsChanged(object? sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == (nameof(DisplaySettings.BackgroundColor)))
            {
                _GradientBackgroundRenderer = null;
            }

            OnRedraw();
        }

        #region Parent Properties
        public IRenderNode Parent { get; set; }
        public RenderContextSettings get_RenderContextSettings(RenderContextSettings.Mode mode) => Parent.get_RenderContextSettings(mode);
        #endregion Parent Properties

        #region Properties
        public Viewport Viewport { get; set; }
        public Viewpoint Viewpoint { get; set; }

        private Renderer _Renderer;
        /// <summary>
        /// The setter reparents a non-null renderer to this view so that it resolves render context
        /// settings through this node; assigning null just clears it.
        /// </summary>
        public Renderer Renderer
        {
            get { return _Renderer; }
            set
            {
                _Renderer = value; 
                if (Renderer != null)
                {
                    _Renderer.Parent = this;
                }
            }
        }

        private List<Overlay> _Overlays = new();
        public IReadOnlyList<Overlay> Overlays => _Overlays;
        /// <summary>
        /// The overlay and its Renderer must be non-null. The same overlay can be added twice, and
        /// it is then drawn twice per pass.
        /// </summary>
        public void AddOverlay(Overlay overlay)
        {
            overlay.Renderer.Parent = this;
            _Overlays.Add(overlay);
        }
        /// <summary>
        /// A null sequence adds nothing; otherwise each overlay goes through AddOverlay so that it
        /// is reparented.
        /// </summary>
        public void AddOverlays(IEnumerable<Overlay>? overlays) => overlays.EmptyIfNullValrefen().ForEachValrefen(o => AddOverlay(o));
        /// <summary>
        /// Removed overlays are not disposed here, and DisposeOpenGL only reaches overlays that are
        /// still in the list.
        /// </summary>
        public void ClearOverlays() => _Overlays.Clear();
        
        private DisplaySettings _DisplaySettings = new();
        /// <summary>
        /// Assigning the property copies values into the existing instance through Update, which
        /// keeps the PropertyChanged subscription made in the constructor.
        /// </summary>
        public DisplaySettings DisplaySettings
        {
            get { return _DisplaySettings; }
            set { _DisplaySettings.Update(value); }
        }
        /// <summary>
        /// Anti-aliasing runs only when this flag and DisplaySettings.AntiAliasingEnabled are both
        /// true; see AntiAliasing().
        /// </summary>
        public bool AntiAliasingAllowed { get; set; }
        public void DisposeOpenGL()
        {
            if (Renderer != null)
            {
                Renderer.Dispose();
            }

            foreach (var overlay in Overlays)
            {
                overlay.Renderer.Dispose();
            }
        }
        #endregion Properties

        #region Events
        public event EventHandler? Redraw;
        private void OnRedraw() => Redraw?.Invoke(this, EventArgs.Empty);
        public event EventHandler<CancelEventArgs>? BeforeDraw;
        /// <summary>
        /// All handlers share one CancelEventArgs, so a later handler can reset a Cancel set by an
        /// earlier one, and the final value decides whether drawing goes ahead.
        /// </summary>
        private bool OnBeforeDraw()
        {
            var e = new CancelEventArgs();
            BeforeDraw?.Invoke(this, e);
            return !e.Cancel;
        }
        public event EventHandler? AfterDraw;
        private void OnAfterDraw() => AfterDraw?.Invoke(this, EventArgs.Empty);
        public event EventHandler? CustomDraw;
        private void OnCustomDraw() => CustomDraw?.Invoke(this, EventArgs.Empty);
        #endregion Events

        #region General Methods
        /// <summary>
        /// This is the re-entrancy guard for Draw: it is true only between setting up the viewport
        /// and the reset after GL.Finish.
        /// </summary>
        private bool _Drawing;
        public bool Drawing => _Drawing;

        /// <summary>
        /// A re-entrant call, for example from a Redraw or CustomDraw handler, returns at once
        /// without raising BeforeDraw or AfterDraw.
        /// </summary>
        public void Draw()
        {
            if (Drawing) return;
            if (!OnBeforeDraw()) return;

            _Drawing = true;
            Viewport.SetAsCurrentViewport();

            try
            {
                // Exceptions thrown while drawing are logged and swallowed, so GL.Finish, the
                // viewport reset, clearing the flag and AfterDraw still run.
                Draw(AntiAliasing());

            }
            catch (Exception ex)
            {
                ex.Log("Error Drawing...");
            }
            // GL.Finish blocks until all queued GL commands complete, so AfterDraw handlers see a
            // finished frame. The viewport is set again because overlays leave their own
            // sub-viewport current.
            GL.Finish();
            Viewport.SetAsCurrentViewport();

            _Drawing = false;
            OnAfterDraw();
        }
        /// <summary>
        /// Jitter00 means no anti-aliasing: one pass with a zero offset. Any other level goes
        /// through accumulation, and CanvasOpenGL.LegacyOpenGL chooses between the fixed-function
        /// and framebuffer variants.
        /// </summary>
        private void Draw(AntiAliasLevel antiAliasing)
        {
            if (antiAliasing == AntiAliasLevel.Jitter00)
            {
                Draw(Vector2.Origin);
            }
            else if (CanvasOpenGL.LegacyOpenGL)
            {
                DrawAntiAliasLegacyAccumulationBuffer();
            }
            else
            {
                DrawAntiAliasModernAccumulationBuffer();
            }
        }
        /// <summary>
        /// Each jittered pass is added to the accumulation buffer scaled by 1/n, and Return writes
        /// the sum back to the colour buffer. With 4 jitters each pass adds 0.25, so a pixel that
        /// is white in 2 of 4 passes returns 0.5.
        /// </summary>
        private void DrawAntiAliasLegacyAccumulationBuffer()
        {
            var list = AntiAliasingJitter.get_Values(AntiAliasing());
            var contribution = (float)(1.0 / (list.Count));

            GL.Clear(ClearBufferMask.AccumBufferBit);
            foreach (var jitter in list)
            {
                Draw(jitter);
                GL.Accum(AccumOp.Accum, contribution);
            }
            GL.Accum(AccumOp.Return, 1f);
        }
        /// <summary>
        /// Renders one unjittered pass into a multisampled framebuffer, then resolves it with a
        /// blit into framebuffer 0.
        /// </summary>
        private void DrawAntiAliasModernMultiSampling()
        {
            GL.Enable(EnableCap.Multisample);

            int multisamplingLevel = 0;
            // Maps the level to a sample count; the mapping is not always the suffix: Jitter15
            // gives 16, Jitter24 gives 32 and Jitter66 gives 64.
            switch (AntiAliasing())
            {
                case AntiAliasLevel.Jitter00:
                    multisamplingLevel = 0;
                    break;
                case AntiAliasLevel.Jitter02:
                    multisamplingLevel = 2;
                    break;
                case AntiAliasLevel.Jitter04:
                    multisamplingLevel = 4;
                    break;
                case AntiAliasLevel.Jitter08:
                    multisamplingLevel = 8;
                    break;
                case AntiAliasLevel.Jitter15:
                    multisamplingLevel = 16;
                    break;
                case AntiAliasLevel.Jitter24:
                    multisamplingLevel = 32;
                    break;
                case AntiAliasLevel.Jitter66:
                    multisamplingLevel = 64;
                    break;
            }

            var size = Viewport.Size.ToDrawingSize();
            // The buffer is created lazily with a colour and a depth renderbuffer, then resized or
            // re-levelled in place whenever the viewport size or the sample count changes.
            if (MultiSamplingBuffer == null)
            {
                var colorBuffer = new RenderBufferInfo(RenderbufferStorage.Rgba8, FramebufferAttachment.ColorAttachment0, size, multisamplingLevel);
                var depthBuffer = new RenderBufferInfo(RenderbufferStorage.DepthComponent, FramebufferAttachment.DepthAttachment, size, multisamplingLevel);
                MultiSamplingBuffer = new FrameBufferInfo(new RenderBufferInfo[] { colorBuffer, depthBuffer });
            }
            if (MultiSamplingBuffer.Size != size)
            {
                MultiSamplingBuffer.ChangeSize(size);
            }
            if (MultiSamplingBuffer.MultiSamplingLevel != multisamplingLevel)
            {
                MultiSamplingBuffer.ChangeMultiSamplingLevel(multisamplingLevel);
            }

            GL.BindFramebuffer(FramebufferTarget.Framebuffer, MultiSamplingBuffer.Id);
            Draw(Vector2.Origin);
            // The blit from the multisampled read framebuffer to framebuffer 0 resolves the
            // samples into single pixels.
            GL.BindFramebuffer(FramebufferTarget.ReadFramebuffer, MultiSamplingBuffer.Id);
            GL.BindFramebuffer(FramebufferTarget.DrawFramebuffer, 0);
            GL.DrawBuffer(DrawBufferMode.ColorAttachment0);
            GL.BlitFramebuffer(0, 0, MultiSamplingBuffer.Size.Width, MultiSamplingBuffer.Size.Height,
                0, 0, MultiSamplingBuffer.Size.Width, MultiSamplingBuffer.Size.Height,
                ClearBufferMask.ColorBufferBit,
                BlitFramebufferFilter.Linear);


            GL.Disable(EnableCap.Multisample);
        }

        /// <summary>
        /// This is created lazily by DrawAntiAliasModernAccumulationBuffer: the texture on
        /// attachment 0 holds one pass, and the float renderbuffer on attachment 1 holds the
        /// running sum.
        /// </summary>
        FrameBufferInfo? AccumulationBuffer;
        /// <summary>
        /// Each jittered pass is drawn into the texture, then that texture is drawn as a
        /// full-screen quad into attachment 1 with additive blending weighted by 1/n. After the
        /// last pass, attachment 1 holds the average, which is blitted to framebuffer 0.
        /// </summary>
        private void DrawAntiAliasModernAccumulationBuffer()
        {
            var size = Viewport.Size.ToDrawingSize();
            if (AccumulationBuffer == null)
            {
                var texture = new TextureBufferInfo(PixelInternalFormat.Rgba, FramebufferAttachment.ColorAttachment0, size, 0);
                // A float format keeps small fractional contributions that 8-bit channels would
                // round to 1/255 steps; with 24 passes each pass adds only 1/24 of its colour.
                var colorBuffer = new RenderBufferInfo(RenderbufferStorage.Rgb32f, FramebufferAttachment.ColorAttachment1, size, 0);
                var depthBuffer = new RenderBufferInfo(RenderbufferStorage.DepthComponent, FramebufferAttachment.DepthAttachment, size, 0);

                AccumulationBuffer = new FrameBufferInfo(new RenderBufferInfo[] { colorBuffer, depthBuffer }, new TextureBufferInfo[] { texture });
                FullScreenTextureRenderer = CreateFullScreenTextureRenderer(texture.Id);
            }
            if (AccumulationBuffer.Size != size)
            {
                AccumulationBuffer.ChangeSize(size);
            }

            var jitterList = AntiAliasingJitter.get_Values(AntiAliasing());

            // The blend constant depends on the pass count. The counter starts at 0, so the first
            // call always sets the blend and depth options.
            if (jitterList.Count != FullScreenTextureRendererSampleCount)
            {
                UpdateFullScreenTextureRenderer(jitterList.Count);
            }

            GL.BindFramebuffer(FramebufferTarget.Framebuffer, AccumulationBuffer.Id);
            GL.DrawBuffer(DrawBufferMode.ColorAttachment1);
            // Attachment 1 must start at zero before accumulating; Draw(jitter) sets the clear
            // colour back to the background colour for each pass.
            GL.ClearColor(0, 0, 0, 0);
            GL.Clear(ClearBufferMask.ColorBufferBit);


            foreach (var jitter in jitterList)
            {
                // Draw(jitter) clears colour and depth on attachment 0 at the start of every pass,
                // so passes do not mix in the texture.
                GL.DrawBuffer(DrawBufferMode.ColorAttachment0);
                Draw(jitter);

                GL.DrawBuffer(DrawBufferMode.ColorAttachment1);
                DrawFullScreenTexture();
            }

            // The sum is read from attachment 1 and copied to framebuffer 0 at the same size.
            GL.BindFramebuffer(FramebufferTarget.ReadFramebuffer, AccumulationBuffer.Id);
            GL.ReadBuffer(ReadBufferMode.ColorAttachment1);
            GL.BindFramebuffer(FramebufferTarget.DrawFramebuffer, 0);
            GL.DrawBuffer(DrawBufferMode.ColorAttachment0);
            GL.BlitFramebuffer(0, 0, size.Width, size.Height,
                0, 0, size.Width, size.Height,
                ClearBufferMask.ColorBufferBit,
                BlitFramebufferFilter.Linear);
            // Restores framebuffer 0 and the colour attachment 0 draw and read buffers for later
            // GL calls.
            GL.BindFramebuffer(FramebufferTarget.Framebuffer, 0);
            GL.DrawBuffer(DrawBufferMode.ColorAttachment0);
            GL.ReadBuffer(ReadBufferMode.ColorAttachment0);

        }


        /// <summary>
        /// One complete pass, in draw order: clear colour and depth, gradient background, main
        /// scene, user overlays, then the axes icon last. The same jitter is passed to every part
        /// so they shift together.
        /// </summary>
        private void Draw(Vector2 jitter)
        {
            GL.ClearColor(DisplaySettings.BackgroundColor.ToColor4f());
            GL.Clear(ClearBufferMask.ColorBufferBit | ClearBufferMask.DepthBufferBit);
            if (DisplaySettings.GradientBackgroundEnabled)
            {
                DrawBackground();
            }
            DrawMain(jitter);
            DrawOverlays(jitter);
            if (DisplaySettings.AxesIconVisible)
            {
                DrawOverlay(AxesIconOverlay, jitter);
            }
        }
        #endregion General Methods

        #region Main Methods
        /// <summary>
        /// Parent and BoundingBoxVisible are reapplied on every pass. The jitter goes into the
        /// view-projection matrix, and CustomDraw is raised even when there is no renderer.
        /// </summary>
        private void DrawMain(Vector2 jitter)
        {
            if (Renderer != null)
            {
                Renderer.Parent = this;
                Renderer.BoundingBoxVisible = DisplaySettings.BoundingBoxVisible;
                var viewProjection = Transform3.CalculateViewProjectionMatrix(Viewport, Viewpoint, jitter);
                Viewport.SetAsCurrentViewport();
                Renderer.Draw(viewProjection, Viewport, Viewpoint);
            }
            OnCustomDraw();
        }
        #endregion Main Methods

        #region Background Methods
        /// <summary>
        /// This is built on first use and reset to null by OnDisplaySettingsChanged when the
        /// background colour changes.
        /// </summary>
        private Renderer? _GradientBackgroundRenderer;
        private Renderer GradientBackgroundRenderer
        {
            get
            {
                if(_GradientBackgroundRenderer == null)
                {
                    _GradientBackgroundRenderer = CreateGradientBackgroundRenderer();
                }
                return _GradientBackgroundRenderer;
            }
        }
        /// <summary>
        /// Dark backgrounds (L &lt; 0.5) lighten the top corners; light ones darken the bottom
        /// corners. For L = 0.2 the top corners become 0.35 and 0.45 and the bottom corners stay at
        /// 0.2; the results stay within 0.25 to 0.75.
        /// </summary>
        private Renderer CreateGradientBackgroundRenderer()
        {
            var backgroundColor = DisplaySettings.BackgroundColor;
            var secondaryBottomColor = backgroundColor;
            var primaryBottomColor = backgroundColor;
            var primaryTopColor = backgroundColor;
            var secondaryTopColor = backgroundColor;
            if (backgroundColor.L < 0.5)
            {
                secondaryTopColor = backgroundColor.WithL(backgroundColor.L + 0.25);
                primaryTopColor = backgroundColor.WithL(backgroundColor.L + 0.15);
            }
            else
            {
                secondaryBottomColor = backgroundColor.WithL(backgroundColor.L - 0.25);
                primaryBottomColor = backgroundColor.WithL(backgroundColor.L - 0.15);
            }


            var gradientBackgroundRenderer = new Renderer("Gradient Background", this);

            // Using a depth just under 1 with the identity transform puts the quad almost on the
            // far plane, so scene geometry drawn afterwards lies in front of it.
            var maximumWorldDepth = 1 - Math.Pow(10, -6);
            var vertices = new Vector3[] {
                    new Vector3(-1, -1, maximumWorldDepth),
                    new Vector3(1, -1, maximumWorldDepth),
                    new Vector3(1, 1, maximumWorldDepth),
                    new Vector3(-1, 1, maximumWorldDepth) };

            // Colours pair with the vertices in order: bottom-left primary, bottom-right
            // secondary, top-right primary, top-left secondary.
            var colors = new Color4[] { primaryBottomColor, secondaryBottomColor, primaryTopColor, secondaryTopColor };

            var name = "Background";
            var surface = new Surface3(new Polygon3(vertices, colors: colors), name);
            var style = new SurfaceStyle(System.Drawing.Color.Purple.ToColor4());
            gradientBackgroundRenderer.AddSurfaces(surface);
            // The material is registered under the same name as the surface, which is how the
            // renderer links the two.
            gradientBackgroundRenderer.AddSurfaceMaterial(name, style);

            return gradientBackgroundRenderer;
        }

        private void DrawBackground()
        {
            Viewport.SetAsCurrentViewport();
            // With the identity transform, the quad's ±1 corners are clip coordinates, so it fills
            // the whole current viewport.
            GradientBackgroundRenderer.Draw(Transform3.Identity, Viewport, Viewpoint);
        }

        #endregion Background Methods

        #region Full Screen Texture Methods
        /// <summary>
        /// The quad's texture coordinates map (0,0) to the bottom-left and (1,1) to the top-right,
        /// so drawn with the identity transform the texture covers the viewport one-to-one.
        /// </summary>
        public Renderer CreateFullScreenTextureRenderer(int textureId)
        {
            var fullScreenTextureRenderer = new Renderer("FullScreenTextureRenderer", this);

            double maximumWorldDepth = 0;
            var vertices = new Vector3[] {
                    new Vector3(-1, -1, maximumWorldDepth),
                    new Vector3(1, -1, maximumWorldDepth),
                    new Vector3(1, 1, maximumWorldDepth),
                    new Vector3(-1, 1, maximumWorldDepth) };
            var texturePoints = new Vector2[] {
                    new Vector2(0, 0),
                    new Vector2(1, 0),
                    new Vector2(1, 1),
                    new Vector2(0, 1) };
            var surface = new Surface3(new Polygon3(vertices, textureCoordinates: texturePoints), "Texture");
            fullScreenTextureRenderer.AddSurfaces(surface);

            var style = new SurfaceStyle(new TextureOptions(textureId, TextureSamplingMode.Normal));
            fullScreenTextureRenderer.AddSurfaceMaterial("Texture", style);

            return fullScreenTextureRenderer;
        }

        int FullScreenTextureRendererSampleCount;
        /// <summary>
        /// The blend adds the source scaled by the constant alpha 1/n to the unchanged destination;
        /// with n = 4 each pass adds 25% of its colour. Depth is turned off through
        /// DepthOptions(false).
        /// </summary>
        public void UpdateFullScreenTextureRenderer(int sampleCount)
        {
            FullScreenTextureRenderer.BlendingOptions = new BlendingOptions(true, BlendingFactor.ConstantAlpha, BlendingFactor.One,
                BlendEquationMode.FuncAdd, new Color4(0, 0, 0, 1.0 / ((double)sampleCount)));
            FullScreenTextureRenderer.DepthOptions = new DepthOptions(false);
            FullScreenTextureRendererSampleCount = sampleCount;
        }

        /// <summary>
        /// This is created together with AccumulationBuffer and bound to its texture id; only the
        /// modern accumulation path uses it.
        /// </summary>
        Renderer FullScreenTextureRenderer;
        private void DrawFullScreenTexture()
        {
            Viewport.SetAsCurrentViewport();
            FullScreenTextureRenderer.Draw( Transform3.Identity, Viewport, Viewpoint);
        }
        #endregion Full Screen Texture Methods

        #region Axes Icon Methods
        private Overlay? _AxesIconOverlay;

        /// <summary>
        /// The size is recomputed on every access: one fifth of the smaller viewport side, bounded
        /// by 20 and 80, then rounded. A 300×600 viewport gives 60.
        /// </summary>
        private Overlay AxesIconOverlay
        {
            get
            {
                if(_AxesIconOverlay == null)
                {
                    _AxesIconOverlay = CreateAxesIconOverlay();
                }

                var overlayDimention = (int)Math.Round((Viewport.Size.MinimumValue() / 5).Bound(20, 80));
                _AxesIconOverlay.ViewableHeight = overlayDimention;
                _AxesIconOverlay.ViewableWidth = overlayDimention;

                return _AxesIconOverlay;
            }
        }
        /// <summary>
        /// This is created lazily by DrawAntiAliasModernMultiSampling and reused, with its size and
        /// sample count adjusted in place.
        /// </summary>
        private FrameBufferInfo MultiSamplingBuffer;

        /// <summary>
        /// The overlay is anchored bottom-left, follows the main camera's direction through
        /// DynamicViewpoint, and fits its content to one third of the overlay.
        /// </summary>
        private Overlay CreateAxesIconOverlay()
        {
            return new Overlay(CreateAxesIconRenderer())
            {
                DynamicViewpoint = true,
                ViewableWidth = 80,
                ViewableHeight = 80,
                AnchorVertical = AlignVertical.Bottom,
                AnchorHorizontal = AlignHorizontal.Left,
                ScaleFactor = 3.0 / 9.0
            };


        }
        /// <summary>
        /// The style names are the keys that tie each axis line and label to its line style and
        /// text style. The axes are 0.65 long, 2 wide, and labelled at distance 1.
        /// </summary>
        private Renderer CreateAxesIconRenderer()
        {
            var axesIcon = new Renderer("Axes Icon", this);
            var xLineStyleName = "Red";
            var yLineStyleName = "Green";
            var zLineStyleName = "Blue";


            var cxStyle = new Color4(1, 0, 0, 1);
            var cyStyle = new Color4(0, (double)3 / (double)4, 0, 1);
            var czStyle = new Color4(0, 0, 1, 1);

            double distance = 0.65;

            axesIcon.AddLines(new LineString3(new Vector3[] { Vector3.Origin, Vector3.UnitX * distance }, xLineStyleName));
            axesIcon.AddLines(new LineString3(new Vector3[] { Vector3.Origin, Vector3.UnitY * distance }, yLineStyleName));
            axesIcon.AddLines(new LineString3(new Vector3[] { Vector3.Origin, Vector3.UnitZ * distance }, zLineStyleName));
            axesIcon.AddLineStyle(xLineStyleName, new LineStyle(cxStyle, 2));
            axesIcon.AddLineStyle(yLineStyleName, new LineStyle(cyStyle, 2));
            axesIcon.AddLineStyle(zLineStyleName, new LineStyle(czStyle, 2));


            double axesTextDistance = 1;

            var vertical = AlignVertical.Middle;
            var horizontal = AlignHorizontal.Center;
            if (CanvasOpenGL.LegacyOpenGL)
            {
                // The legacy path adds two labels per axis: one only translated, and one also
                // rotated with CreateTranslationOrientation, using different angle arguments for
                // each axis.
                axesIcon.AddText(new TextCell("X", xLineStyleName, Transform3.CreateTranslation(Vector3.UnitX * axesTextDistance), vertical, horizontal));
                axesIcon.AddText(new TextCell("X", xLineStyleName, Transform3.CreateTranslationOrientation(Vector3.UnitX * axesTextDistance, 0, 0, 90, 0), vertical, horizontal));

                axesIcon.AddText(new TextCell("Y", yLineStyleName, Transform3.CreateTranslation(Vector3.UnitY * axesTextDistance), vertical, horizontal));
                axesIcon.AddText(new TextCell("Y", yLineStyleName, Transform3.CreateTranslationOrientation(Vector3.UnitY * axesTextDistance, 0, 90, 0, -90), vertical, horizontal));

                axesIcon.AddText(new TextCell("Z", zLineStyleName, Transform3.CreateTranslationOrientation(Vector3.UnitZ * axesTextDistance, 0, 0, 90, 0), vertical, horizontal));
                axesIcon.AddText(new TextCell("Z", zLineStyleName, Transform3.CreateTranslationOrientation(Vector3.UnitZ * axesTextDistance, 90, 0, 90, 0), vertical, horizontal));
            }
            else
            {
                axesIcon.AddText(new TextCell("X", xLineStyleName, Transform3.CreateTranslation(Vector3.UnitX * axesTextDistance), vertical, horizontal));
                axesIcon.AddText(new TextCell("Y", yLineStyleName, Transform3.CreateTranslation(Vector3.UnitY * axesTextDistance), vertical, horizontal));
                axesIcon.AddText(new TextCell("Z", zLineStyleName, Transform3.CreateTranslation(Vector3.UnitZ * axesTextDistance), vertical, horizontal));
            }

            float fontSize = 0.5f;
            axesIcon.AddTextStyle(xLineStyleName, new TextStyle(new FontSettings("Consolas", fontSize), cxStyle, TextMode.SingleSided));
            axesIcon.AddTextStyle(yLineStyleName, new TextStyle(new FontSettings("Consolas", fontSize), cyStyle, TextMode.SingleSided));
            axesIcon.AddTextStyle(zLineStyleName, new TextStyle(new FontSettings("Consolas", fontSize), czStyle, TextMode.SingleSided));

            return axesIcon;
        }

        #endregion Axes Icon Methods

        #region Overlays Methods
        /// <summary>
        /// Overlays are drawn in insertion order, each into its own sub-viewport.
        /// </summary>
        private void DrawOverlays(Vector2 jitter)
        {
            if (Overlays == null) return;
            foreach (var overlay in Overlays)
            {
                DrawOverlay(overlay, jitter);
            }
        }
        private void DrawOverlay(Overlay overlay, Vector2 jitter)
        {
            // No overlay is drawn while the main Viewpoint is invalid, because the dynamic camera
            // is derived from it.
            if (Viewpoint.IsValid == false) return;

            overlay.Renderer.Parent = this;

            double viewableWith = overlay.CalculateOverlayWidth(Viewport.Size.X);
            double viewableHeight = overlay.CalculateOverlayHeight(Viewport.Size.Y);
            double left = 0;
            // The horizontal anchor places the sub-viewport: with a viewport width of 800 and an
            // overlay width of 60, Right gives left = 740 and Center gives 370.
            switch (overlay.AnchorHorizontal)
            {
                case AlignHorizontal.Left:
                    left = 0;
                    break;
                case AlignHorizontal.Center:
                    left = (Viewport.Size.X - viewableWith) / 2;
                    break;
                case AlignHorizontal.Right:
                    left = Viewport.Size.X - viewableWith;
                    break;
            }
            double bottom = 0;
            switch (overlay.AnchorVertical)
            {
                case AlignVertical.Bottom:
                    bottom = 0;
                    break;
                case AlignVertical.Middle:
                    bottom = (Viewport.Size.Y - viewableHeight) / 2;
                    break;
                case AlignVertical.Top:
                    bottom = Viewport.Size.Y - viewableHeight;
                    break;
            }

            var viewport = new Viewport(left, bottom, viewableWith, viewableHeight, overlay.ViewableMargin);

            Viewpoint overlayViewpoint;
            // A dynamic overlay camera sits opposite the main view direction at distance
            // 1/ScaleFactor, looks at the origin with the main up vector, and so rotates with the
            // scene. A static overlay looks along Z with Y up. Both are orthographic with near and
            // far at 0.001 and 1000.
            if(overlay.DynamicViewpoint)
            {
                overlayViewpoint = new Viewpoint(new Camera(-Viewpoint.Camera.ViewDirection.Unit() / overlay.ScaleFactor, Vector3.Origin, Viewpoint.Camera.ViewUpDirection),
                ViewProjection.Orthographic, Math.Pow(10, -3), Math.Pow(10, 3), viewport.AspectRatio);
            }
            else
            {
                overlayViewpoint = new Viewpoint(new Camera(Vector3.UnitZ, Vector3.Origin, Vector3.UnitY), ViewProjection.Orthographic, Math.Pow(10, -3), Math.Pow(10, 3), viewport.AspectRatio);
            }

            var boundingBox = overlay.Renderer.BoundingBox;
            // Content with zero width or height is skipped, which also keeps the extent ratio
            // below from dividing by zero.
            if (boundingBox.Extents.X == 0 || boundingBox.Extents.Y == 0) return;

            double rx, ry;
            // The content is fitted along the limiting axis so that it fills ScaleFactor of the
            // view. For extents 2×1, aspect 1 and ScaleFactor 1/3, the ratio 2 ≥ 1, so rx = 3 and
            // ry = 3, and the box spans 2 of the 6 units.
            if (boundingBox.Extents.X / boundingBox.Extents.Y >= overlayViewpoint.AspectRatio)
            {
                rx = (boundingBox.Extents.X / 2 )/ overlay.ScaleFactor;
                ry = rx / overlayViewpoint.AspectRatio;
            }
            else
            {
                ry = (boundingBox.Extents.Y / 2) / overlay.ScaleFactor;
                rx = ry * overlayViewpoint.AspectRatio;
            }
            Vector3 minimum = new(-rx, -ry, boundingBox.Minimum.Z);
            Vector3 maximum = new(rx, ry, boundingBox.Maximum.Z);

            // This shifts the window so the content touches its anchored edge. In the example,
            // Left gives (1 − 2/6) × 3 = 2, so the window runs from −1 to 5 and the box's left
            // edge meets the window's left edge.
            double translationX = 0;
            double translationY = 0;
            switch (overlay.AnchorHorizontal)
            {
                case AlignHorizontal.Left:
                    translationX = 1 - (boundingBox.Extents.X / (maximum.X - minimum.X));
                    break;
                case AlignHorizontal.Center:
                    break;
                case AlignHorizontal.Right:
                    translationX = (boundingBox.Extents.X / (maximum.X - minimum.X)) - 1;
                    break;
            }
            switch (overlay.AnchorVertical)
            {
                case AlignVertical.Bottom:
                    translationY = 1 - (boundingBox.Extents.Y / (maximum.Y - minimum.Y));
                    break;
                case AlignVertical.Middle:
                    break;
                case AlignVertical.Top:
                    translationY = (boundingBox.Extents.Y / (maximum.Y - minimum.Y)) - 1;
                    break;
            }

            Vector3 translation = new Vector3(translationX, translationY, 0) * new Vector3(rx, ry, 0);

            // The window is re-centred on the bounding box in XY, while its Z range is taken from
            // the box.
            translation = (translation + boundingBox.Center.WithZ(0));
            minimum += translation;
            maximum += translation;

            viewport.SetAsCurrentViewport();
            Transform3 viewProjection;
            // Only the static branch passes the computed minimum and maximum; the dynamic branch
            // projects from its camera alone.
            if (overlay.DynamicViewpoint)
            {
                viewProjection = Transform3.CalculateViewProjectionMatrix(viewport, overlayViewpoint, jitter);
            }
            else
            {
                viewProjection = Transform3.CalculateViewProjectionMatrix(viewport, overlayViewpoint, jitter,
                minimum, maximum);
            }
            overlay.Renderer.Draw(viewProjection, viewport, overlayViewpoint);
        }
        #endregion Overlays Methods

        #region Private
        /// <summary>
        /// Returns Jitter00 (no anti-aliasing) unless AntiAliasingAllowed and
        /// DisplaySettings.AntiAliasingEnabled are both true.
        /// </summary>
        private AntiAliasLevel AntiAliasing() => AntiAliasingAllowed && DisplaySettings.AntiAliasingEnabled ? DisplaySettings.AntiAliasingLevel : AntiAliasLevel.Jitter00;
        #endregion Private
    }
}
