/*
 * Collects surfaces, line strings and text cells together with their styles, turns them into
 * OpenGL draw data and draws them, then draws its child renderers with the same camera values. The
 * Add methods only store geometry or styles and mark the geometry stale. Draw saves the matrix,
 * viewport and camera vectors and calls Initialize, which rebuilds style-grouped vertex and index
 * buffers, or compiled display lists when CanvasOpenGL.LegacyOpenGL is set, and then issues the
 * draw calls. Render settings and shader programs come lazily from the Parent node. GL objects are
 * freed by CleanUpResources, and every GL call needs a current context on the calling thread.
 */
using System;
using Valrefen.Core;
using MoreLinq;
using System.Collections.Generic;
using System.Linq;
using OpenTK.Graphics.OpenGL;
using Valrefen.Core.CalcPoints;
using System.Drawing.Imaging;
using System.Runtime.Versioning;
using System.Drawing;

namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    /// System.Drawing bitmaps, used here to upload textures and font atlases, are supported on
    /// Windows only, so the whole class carries the same platform mark.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public class Renderer : IRenderNode, IAxisAlignedBoundingBox3, IDisposable
    {
        private string _Name;
        private RenderContextSettings.Mode _SettingsMode;
        private RenderContextSettings _Settings;
        /// <summary>
        /// Read from CanvasOpenGL.LegacyOpenGL whenever Initialize finds the renderer stale. True
        /// selects fixed-function display lists and immediate-mode calls; false selects shader
        /// programs with vertex array objects and buffers.
        /// </summary>
        private bool LegacyOpenGL;
        /// <summary>
        /// Last matrix passed to Draw, kept as a Transform3 for the legacy GL.LoadMatrix call, for
        /// Draw(Viewport) and for the bounding box renderer.
        /// </summary>
        private Transform3 ModelViewProjection;
        /// <summary>
        /// The same matrix as 16 floats in column-major order, the layout ProgramUniformMatrix4
        /// expects when its transpose argument is false.
        /// </summary>
        private float[] ModelViewProjectionMatrix;
        private Viewport Viewport;
        private Viewpoint Viewpoint;
        /// <summary>
        /// Viewport origin X and Y followed by size X and Y, as floats, uploaded to any shader that
        /// declares a Viewport uniform.
        /// </summary>
        private float[] ViewportVector;
        /// <summary>
        /// Camera position, up and right vectors as float arrays, refreshed on every Draw and sent
        /// to shaders that declare the matching uniforms.
        /// </summary>
        private float[] CameraPosition;
        private float[] CameraUp;
        private float[] CameraRight;
        /// <summary>
        /// Zero means the GL limit has not been queried yet; see MaxTextureSize.
        /// </summary>
        private int _MaxTextureSize;
        /// <summary>
        /// Bytes per element of the uint index buffers. DrawGroup multiplies a group's StartIndex
        /// by this to get a byte offset, so index 6 starts at byte 24.
        /// </summary>
        private const int IndexSize = 4;
        /// <summary>
        /// The largest uint, appended after each strip in the continuous edge and line index lists.
        /// The modern path enables primitive restart with this value, while the legacy list
        /// builders end the current strip and begin a new one when they meet it, so no index into
        /// real vertex data may reach this value.
        /// </summary>
        private const uint PrimitiveRestartIndex = 0xFFFFFFFF;   // (2^32)-1

        /// <summary>
        /// A renderer built without a parent must receive one, for instance through AddRenderer,
        /// before the first Draw, because Settings reads from Parent on first use.
        /// </summary>
        public Renderer(string name) : this(name, RenderContextSettings.Mode.Default)
        {
        }
        public Renderer(string name, IRenderNode parent) : this(name, parent, RenderContextSettings.Mode.Default)
        {
        }
        
        // Constructors
        public Renderer(string name, RenderContextSettings.Mode settingsMode) : this(name, null, settingsMode)
        {
        }
        /// <summary>
        /// Only stores name, parent and mode; no GL call is made here, so construction needs no
        /// current context.
        /// </summary>
        public Renderer(string name, IRenderNode parent, RenderContextSettings.Mode settingsMode)
        {
            _Name = name;
            this.Parent = parent;
            _SettingsMode = settingsMode;
        }

        // Renderer
        public string Name { get { return _Name; } }
        /// <summary>
        /// Mode handed to the parent when Settings is first resolved.
        /// </summary>
        public RenderContextSettings.Mode SettingsMode { get { return _SettingsMode; } }
        /// <summary>
        /// Answers a child's request with this renderer's own Settings, which in turn come from its
        /// Parent, so nested renderers share whatever settings the chain of parents supplies.
        /// </summary>
        private RenderContextSettings SettingsInternal(RenderContextSettings.Mode mode)
        {
            return Settings;
        }
        /// <summary>
        /// Explicit interface implementation, so children can ask through IRenderNode without this
        /// method appearing on the public surface of Renderer.
        /// </summary>
        RenderContextSettings IRenderNode.get_RenderContextSettings(RenderContextSettings.Mode mode)
        {
            return SettingsInternal(mode);
        }
        /// <summary>
        /// Looked up from Parent once and cached. If the parent returns null, the lookup is
        /// repeated on the next read, and InitializeRenderer keeps waiting until a non-null value
        /// arrives.
        /// </summary>
        public RenderContextSettings Settings
        {
            get 
            {
                if (_Settings == null)
                {
                    _Settings = Parent.get_RenderContextSettings(SettingsMode);
                }
                return _Settings; 
            }
        }
        public IRenderNode Parent { get; set; }
        /// <summary>
        /// Queries the GL maximum texture size on first read and caches it, so the first read must
        /// happen with a current context.
        /// </summary>
        private int MaxTextureSize
        {
            get
            {
                if (_MaxTextureSize == 0)
                {
                    GL.GetInteger(GetPName.MaxTextureSize, out _MaxTextureSize);
                }
                return _MaxTextureSize;
            }
        }
        /// <summary>
        /// Edge length for font atlas pages: the GL limit, but no more than 1024. A limit of 16384
        /// gives 1024; a limit of 512 gives 512.
        /// </summary>
        private int TextTextureSize
        {
            get { return Math.Min(MaxTextureSize, 1024); }
        }
        /// <summary>
        /// Glyph size passed to the font texture options when atlases are built; it also appears in
        /// the atlas name string.
        /// </summary>
        private int TextGlyphSize
        {
            get { return 128; }
        }
        private Random Random = new Random();
        /// <summary>
        /// Blending is switched on at the start of each of this renderer's draw passes and off at
        /// the end, in both paths.
        /// </summary>
        public BlendingOptions BlendingOptions
        {
            get;
            set;
        } = new BlendingOptions();
        /// <summary>
        /// Depth testing is switched on and off around each of this renderer's draw passes in the
        /// same way as blending.
        /// </summary>
        public DepthOptions DepthOptions
        {
            get;
            set;
        } = new DepthOptions();

        // Renderers
        public override string ToString()
        {
            return string.Format("Renderer:  {0}", Name);
        }
        /// <summary>
        /// Child renderers. They are drawn after this renderer's own geometry, add their nodes to
        /// Nodes and have their GL objects released by CleanUpResources.
        /// </summary>
        private List<Renderer> Renderers = new List<Renderer>();
        /// <summary>
        /// Making this renderer the child's parent lets the child resolve its Settings from here.
        /// The list allows duplicates, so a renderer added twice is drawn twice.
        /// </summary>
        public void AddRenderer(Renderer renderer)
        {
            renderer.Parent = this;
            Renderers.Add(renderer);
        }
        public void AddRenderers(IEnumerable<Renderer> renderers)
        {
            // A null sequence adds nothing.
            renderers.EmptyIfNullValrefen().ForEach(r => AddRenderer(r));
        }
        /// <summary>
        /// Removes only the first matching entry; the child's Parent and its GL objects are left as
        /// they are.
        /// </summary>
        public void RemoveRenderer(Renderer renderer)
        {
            Renderers.Remove(renderer);
        }
        public void Clear()
        {
            // Only geometry and styles are cleared here; GL objects are released by
            // CleanUpResources. Registered calc point styles are kept, with the point, indicator
            // and text styles stored under their ids, and geometry is rebuilt on the next Draw.
            Renderers.Clear();
            Surfaces.Clear();
            LineStrings.Clear();
            TextCells.Clear();
            SurfaceMaterials.Clear();
            LineStyles.Clear();
            TextStyles.Clear();
            CalcPointStyles.ToList().ForEach(s => AddCalcPointsStyle(s.Key, s.Value));
            _BoundingBox = null;
            InvalidateGeometry();
        }
        private void InvalidateGeometry()
        {
            // This sets a flag and drops the cached bounding box. Buffers are refilled and display
            // lists rebuilt on the next Initialize.
            GeometryInitialized = false;
            // Clearing the box also drops the bounding box child, so its outline is rebuilt from
            // the new extents when next drawn.
            ClearBoundingBox();
        }
        private void InvalidateRenderer()
        {
            RendererInitialized = false;
        }

        // Add Geometry
        private List<Surface3> Surfaces = new List<Surface3>();
        /// <summary>
        /// Stored geometry keeps only style ids. The ids are resolved through the dictionaries
        /// below when the geometry is rebuilt, so a style registered after its geometry still
        /// applies.
        /// </summary>
        private List<LineString3> LineStrings = new List<LineString3>();
        private List<TextCell> TextCells = new List<TextCell>();
        /// <summary>
        /// Style dictionaries keyed by id; a later registration under the same id replaces the
        /// earlier style.
        /// </summary>
        private Dictionary<string, SurfaceStyle> SurfaceMaterials = new Dictionary<string, SurfaceStyle>();
        private Dictionary<string, LineStyle> LineStyles = new Dictionary<string, LineStyle>();
        private Dictionary<string, TextStyle> TextStyles = new Dictionary<string, TextStyle>();
        /// <summary>
        /// Whole calc point styles, kept so Clear can register their parts again and so
        /// AddCalcPoints can read marker size, visibility flags and text placement.
        /// </summary>
        private Dictionary<string, CalcPointsDisplayStyle> CalcPointStyles = new Dictionary<string, CalcPointsDisplayStyle>();
        /// <summary>
        /// Fallback styles returned when an id is null or not registered.
        /// </summary>
        private CalcPointsDisplayStyle DefaultCalcPointsStyle = new CalcPointsDisplayStyle();
        private SurfaceStyle DefaultSurfaceMaterial = new SurfaceStyle();
        private LineStyle DefaultLineStyle = new LineStyle();
        private TextStyle DefaultTextStyle = new TextStyle();

        /// <summary>
        /// A null surface is ignored; otherwise the geometry is marked stale so the next Draw
        /// rebuilds all buffers.
        /// </summary>
        public void AddSurfaces(Surface3 surface)
        {
            if (surface == null) { return; }
            Surfaces.Add(surface);
            InvalidateGeometry();
        }
        public void AddSurfaces(IEnumerable<Surface3> surfaces)
        {
            if (surfaces == null) { return; }
            // AddRange enumerates the sequence immediately, which also runs the deferred Select
            // projections passed in by the overloads below. Unlike AddLines, an empty sequence
            // still marks the geometry stale.
            Surfaces.AddRange(surfaces);
            InvalidateGeometry();
        }
        public void AddSurfaces(ISurfaceGeometry surfaces)
        {
            if (surfaces == null) { return; }
            // Delegates with the surfaces of the geometry.
            AddSurfaces(surfaces.Surfaces);
        }
        public void AddSurfaces(IEnumerable<ISurfaceGeometry> surfaces)
        {
            if (surfaces == null) { return; }
            // Flattens the surfaces of every geometry into one sequence before adding them.
            AddSurfaces(surfaces.SelectManyIgnoreNullsValrefen(x => x.Surfaces));
        }
        public void AddSurfaces(Surface3 surface, string materialId)
        {
            if (surface == null) { return; }
            // The surface is stored as returned by WithMaterialId, so its fill and edge styles
            // resolve through materialId.
            AddSurfaces(surface.WithMaterialId(materialId));
        }
        public void AddSurfaces(IEnumerable<Surface3> surfaces, string materialId)
        {
            if (surfaces == null) { return; }
            AddSurfaces(surfaces.Select(x => x.WithMaterialId(materialId)));
        }
        public void AddSurfaces(ISurfaceGeometry surfaces, string materialId)
        {
            if (surfaces == null) { return; }
            AddSurfaces(surfaces.Surfaces, materialId);
        }
        public void AddSurfaces(IEnumerable<ISurfaceGeometry> surfaces, string materialId)
        {
            if (surfaces == null) { return; }
            AddSurfaces(surfaces.SelectManyIgnoreNullsValrefen(x => x.Surfaces), materialId);
        }
        public void AddSurfaces(Surface3 surface, string materialId, SurfaceStyle material)
        {
            if (surface == null) { return; }
            // Geometry and material may be added in either order, since style lookup happens only
            // at rebuild time; both calls mark the geometry stale.
            AddSurfaces(surface.WithMaterialId(materialId));
            AddSurfaceMaterial(materialId, material);
        }
        public void AddSurfaces(IEnumerable<Surface3> surfaces, string materialId, SurfaceStyle material)
        {
            if (surfaces == null) { return; }
            AddSurfaces(surfaces.Select(x => x.WithMaterialId(materialId)));
            AddSurfaceMaterial(materialId, material);
        }
        public void AddSurfaces(ISurfaceGeometry surfaces, string materialId, SurfaceStyle material)
        {
            if (surfaces == null) { return; }
            AddSurfaces(surfaces.Surfaces, materialId, material);
        }
        public void AddSurfaces(IEnumerable<ISurfaceGeometry> surfaces, string materialId, SurfaceStyle material)
        {
            if (surfaces == null) { return; }
            AddSurfaces(surfaces.SelectManyIgnoreNullsValrefen(x => x.Surfaces), materialId, material);
        }
        public void AddLines(LineString3 lineString)
        {
            if (lineString == null) { return; }
            LineStrings.Add(lineString);
            InvalidateGeometry();
        }
        public void AddLines(IEnumerable<LineString3> lineStrings)
        {
            // Null or empty sequences return without marking the geometry stale.
            if (lineStrings.IsNullOrEmptyValrefen()) { return; }
            LineStrings.AddRange(lineStrings);
            InvalidateGeometry();
        }
        public void AddLines(LineString3 lineString, string lineStyleId)
        {
            if (lineString == null) { return; }
            // The line string is stored as returned by WithMaterialId, so it is drawn with the
            // line style registered under lineStyleId, or with the default style if none is.
            AddLines(lineString.WithMaterialId(lineStyleId));
        }
        public void AddLines(IEnumerable<LineString3> lineStrings, string lineStyleId)
        {
            if (lineStrings == null) { return; }
            AddLines(lineStrings.Select(x => x.WithMaterialId(lineStyleId)));
        }
        public void AddLines(LineString3 lineString, string lineStyleId, LineStyle lineStyle)
        {
            if (lineString == null) { return; }
            AddLines(lineString.WithMaterialId(lineStyleId));
            // The style is registered after the geometry; the order does not matter because lookup
            // happens when the geometry is rebuilt.
            AddLineStyle(lineStyleId, lineStyle);
        }
        public void AddLines(IEnumerable<LineString3> lineStrings, string lineStyleId, LineStyle lineStyle)
        {
            if (lineStrings == null) { return; }
            AddLines(lineStrings.Select(x => x.WithMaterialId(lineStyleId)));
            AddLineStyle(lineStyleId, lineStyle);
        }
        public void AddLines(Polygon3 polygon)
        {
            if (polygon == null) { return; }
            // The polygon is added as its outline, converted by ToLineString, and is drawn as a
            // line, not as a fill.
            AddLines(polygon.ToLineString());
        }
        public void AddLines(Polygon3 polygon, string lineStyleId, LineStyle lineStyle)
        {
            if (polygon == null) { return; }
            // Here the id is passed to ToLineString, which tags the outline with lineStyleId.
            AddLines(polygon.ToLineString(lineStyleId));
            AddLineStyle(lineStyleId, lineStyle);
        }
        public void AddLines(IEnumerable<Polygon3> polygons, string lineStyleId)
        {
            if (polygons == null) { return; }
            AddLines(polygons.Select(x => x.ToLineString(lineStyleId)));
        }
        public void AddLines(IEnumerable<Polygon3> polygons, string lineStyleId, LineStyle lineStyle)
        {
            if (polygons == null) { return; }
            AddLines(polygons.Select(x => x.ToLineString(lineStyleId)));
            AddLineStyle(lineStyleId, lineStyle);
        }
        public void AddLines(Surface3 surface)
        {
            if (surface == null) { return; }
            // Adds the outlines of the surface, as returned by ToLineStrings, instead of a filled
            // surface.
            AddLines(surface.ToLineStrings());
        }
        public void AddLines(IEnumerable<Surface3> surfaces)
        {
            if (surfaces == null) { return; }
            // Outlines of all surfaces are collected into one sequence and added in a single call,
            // so the geometry is marked stale once.
            AddLines(surfaces.SelectManyIgnoreNullsValrefen(x => x.ToLineStrings()));
        }
        public void AddLines(ISurfaceGeometry surfaces)
        {
            if (surfaces == null) { return; }
            // Adds the outlines of the geometry's surfaces.
            AddLines(surfaces.Surfaces);
        }
        public void AddLines(IEnumerable<ISurfaceGeometry> surfaces)
        {
            if (surfaces == null) { return; }
            AddLines(surfaces.SelectManyIgnoreNullsValrefen(x => x.Surfaces));
        }
        public void AddLines(Surface3 surface, string lineStyleId, LineStyle lineStyle)
        {
            if (surface == null) { return; }
            // The outlines are tagged with lineStyleId by ToLineStrings, and the style is then
            // registered under that id.
            AddLines(surface.ToLineStrings(lineStyleId));
            AddLineStyle(lineStyleId, lineStyle);
        }
        public void AddLines(IEnumerable<Surface3> surfaces, string lineStyleId, LineStyle lineStyle)
        {
            if (surfaces == null) { return; }
            AddLines(surfaces.SelectManyIgnoreNullsValrefen(x => x.ToLineStrings(lineStyleId)));
            AddLineStyle(lineStyleId, lineStyle);
        }
        public void AddLines(ISurfaceGeometry surfaces, string lineStyleId, LineStyle lineStyle)
        {
            if (surfaces == null) { return; }
            AddLines(surfaces.Surfaces, lineStyleId, lineStyle);
        }
        public void AddLines(IEnumerable<ISurfaceGeometry> surfaces, string lineStyleId, LineStyle lineStyle)
        {
            if (surfaces == null) { return; }
            AddLines(surfaces.SelectManyIgnoreNullsValrefen(x => x.Surfaces), lineStyleId, lineStyle);
        }
        public void AddText(TextCell text)
        {
            // A null text cell is ignored; the cell's style resolves through its TextStyleId when
            // the text is rebuilt.
            if (text == null) { return; }
            TextCells.Add(text);
            InvalidateGeometry();
        }
        public void AddText(IEnumerable<TextCell> text)
        {
            if (text == null) { return; }
            TextCells.AddRange(text);
            InvalidateGeometry();
        }
        public void AddText(TextCell text, string textStyleId, TextStyle textStyle)
        {
            if (text == null) { return; }
            // The cell is stored as returned by WithTextStyleId, and its style is then registered
            // under textStyleId.
            AddText(text.WithTextStyleId(textStyleId));
            AddTextStyle(textStyleId, textStyle);
        }
        public void AddText(IEnumerable<TextCell> text, string textStyleId, TextStyle textStyle)
        {
            if (text == null) { return; }
            AddText(text.Select(x => x.WithTextStyleId(textStyleId)));
            AddTextStyle(textStyleId, textStyle);
        }
        public void AddSurfaceMaterial(string styleId, SurfaceStyle style)
        {
            // Styles are baked into the draw groups and vertex colours at rebuild time, so any
            // style change marks the geometry stale.
            SurfaceMaterials[styleId] = style;
            InvalidateGeometry();
        }
        public void AddLineStyle(string styleId, LineStyle style)
        {
            LineStyles[styleId] = style;
            InvalidateGeometry();
        }
        public void AddTextStyle(string styleId, TextStyle style)
        {
            TextStyles[styleId] = style;
            InvalidateGeometry();
        }
        /// <summary>
        /// Registers the point, indicator and text parts of a calc point style under one id, the
        /// same id AddCalcPoints gives to the markers, indicator lines and value labels it creates.
        /// </summary>
        public void AddCalcPointsStyle(string styleId, CalcPointsDisplayStyle style)
        {
            AddSurfaceMaterial(styleId, style.PointStyle);
            AddLineStyle(styleId, style.IndicatorStyle);
            AddTextStyle(styleId, style.ModifiedTextStyle);
            // AddCalcPoints reads the whole style when points are added, so marker size and
            // placement follow the style in effect at that moment. The colours of the registered
            // parts are resolved again on every rebuild.
            CalcPointStyles[styleId] = style;
            InvalidateGeometry();
        }
        /// <summary>
        /// Returns the registered style, or the default style when id is null or unknown.
        /// </summary>
        private CalcPointsDisplayStyle GetCalcPointsStyle(string id)
        {
            CalcPointsDisplayStyle calcPointStyle = null;
            if (id == null || !CalcPointStyles.TryGetValue(id, out calcPointStyle))
            {
                calcPointStyle = DefaultCalcPointsStyle;
            }
            return calcPointStyle;
        }
        /// <summary>
        /// Each point gets a single direction, wrapped in a one-element array, so one indicator
        /// line is drawn per point.
        /// </summary>
        public void AddCalcPoints(IEnumerable<Vector3> positions, IEnumerable<Vector3> directions, IEnumerable<double> values, string styleId, int increment = 1)
        {
            AddCalcPoints(positions, directions.Select(x => new Vector3[] { x }), values, styleId, increment);
        }
        public void AddCalcPoints(IEnumerable<Vector3> positions, IEnumerable<IEnumerable<Vector3>> directions, IEnumerable<double> values, string styleId, int increment = 1)
        {
            IEnumerable<Tuple<Vector3, IEnumerable<Vector3>, double?>> calcPoints;
            // Without values every point gets a null value, which AddCalcPoints later shows as a
            // question mark. LINQ Zip stops at the shorter of positions and directions.
            if (values.IsNullOrEmptyValrefen())
            {
                calcPoints = positions.Zip(directions, (a, b) => new Tuple<Vector3, IEnumerable<Vector3>, double?>(a, b, null));
            }
            else
            {
                // With values, positions, directions and values are combined into one tuple per
                // point; each direction sequence is materialised with ToList so it can be
                // enumerated later.
                calcPoints = positions.ZipValrefen(directions, values, (a, b, c) => new Tuple<Vector3, IEnumerable<Vector3>, double?>(a, b.ToList(), c));
            }
            AddCalcPoints(calcPoints, styleId, increment);
        }
        /// <summary>
        /// Converts each calc point into ordinary geometry tagged with styleId: a cross-shaped
        /// marker of two thin quads, one indicator line per direction and a value label, each part
        /// only when the style makes it visible. The parts are added at once, so the generated
        /// geometry does not change if the style is later replaced.
        /// </summary>
        public void AddCalcPoints(IEnumerable<Tuple<Vector3, IEnumerable<Vector3>, double?>> calcPoints, string styleId, int increment = 1)
        {
            // Marked stale up front; the Add calls below mark it again for each part.
            InvalidateGeometry();
            var calcPointStyle = GetCalcPointsStyle(styleId);
            var anchor = new Vector2(0, 0);
            // Labels are offset by one point radius along X and one radius against Y from the
            // anchor; a radius of 0.5 gives (0.5, -0.5).
            var textPositionAdjustment = new Vector2(calcPointStyle.PointRadius, -calcPointStyle.PointRadius);
            foreach (var calcPoint in calcPoints)
            {
                var Position = calcPoint.Item1;
                var Directions = calcPoint.Item2;
                var Value = calcPoint.Item3;
                // The style's own transform, followed by a translation to the point, is applied to
                // the marker and the label, but not to the indicator lines, which are built
                // directly from Position.
                var transform = calcPointStyle.Transform.Translate(Position);
                if (calcPointStyle.PointsVisible)
                {
                    // Each bar of the cross is a quad in the XY plane, 2 × radius long and radius
                    // / 4 wide; a radius of 0.8 gives bars of 1.6 by 0.2 centred on the origin.
                    double halfThickness = calcPointStyle.PointRadius / 8;
                    double halfWidth = calcPointStyle.PointRadius;
                    var surfaceVertical = new Surface3(new Polygon3(new Vector3[]
                    {
                        new Vector3(halfThickness, halfWidth, 0.0),
                        new Vector3(-halfThickness, halfWidth, 0.0),
                        new Vector3(-halfThickness, -halfWidth, 0.0),
                        new Vector3(halfThickness, -halfWidth, 0.0)
                    }), styleId);
                    var surfaceHorizontal = new Surface3(new Polygon3(new Vector3[]
                    {
                        new Vector3(halfWidth, halfThickness, 0.0),
                        new Vector3(-halfWidth, halfThickness, 0.0),
                        new Vector3(-halfWidth, -halfThickness, 0.0),
                        new Vector3(halfWidth, -halfThickness, 0.0)
                        
                    }), styleId);
                    // The marker quads are moved into place before being stored, so the rendering
                    // code sees final coordinates.
                    surfaceVertical = surfaceVertical.Transform(transform);
                    surfaceHorizontal = surfaceHorizontal.Transform(transform);
                    AddSurfaces(surfaceVertical, styleId);
                    AddSurfaces(surfaceHorizontal, styleId);
                }
                if (calcPointStyle.IndicatorsVisible)
                {
                    foreach (var calcDirection in Directions)
                    {
                        // The indicator runs from the point along the direction scaled by
                        // IndicatorSize; a unit direction with size 2 gives a line two units long.
                        AddLines(new LineString3(new Vector3[]
                        {
                            Position,
                            Position + calcDirection * calcPointStyle.IndicatorSize
                        }, styleId));
                    }
                }
                if (calcPointStyle.ValuesVisible)
                {
                    // A null value shows as a question mark; otherwise the number is formatted by
                    // the style's precision mode and precision.
                    string valueText = Value == null ? "?" : Value.Value.ToNumericString(calcPointStyle.PrecisionMode, calcPointStyle.Precision);
                    AddText(new TextCell(valueText, styleId, transform, anchor, textPositionAdjustment, calcPointStyle.VerticalAlignment, calcPointStyle.HorizontalAlignment));
                }
            }
        }
        
        // Draw Geometry
        public void Draw(Transform3 modelViewProjection, Viewport viewport, Viewpoint viewpoint)
        {
            if (modelViewProjection == null) { return; }
            if (viewport == null) { return; }
            if (viewpoint == null) { return; }
            ModelViewProjection = modelViewProjection;
            // Converted once per frame so DrawInfo can upload it to every program without further
            // conversion.
            ModelViewProjectionMatrix = Array.ConvertAll<double, float>(modelViewProjection.ToColumnMajorArray4X4(), x => (float)x);
            Viewport = viewport;
            ViewportVector = Array.ConvertAll<double, float>(new double[] { viewport.Origin.X, viewport.Origin.Y, viewport.Size.X, viewport.Size.Y }, x => (float)x);
            Viewpoint = viewpoint;
            CameraPosition = Array.ConvertAll<double, float>(viewpoint.Camera.Position.Values(), x => (float)x);
            CameraUp = Array.ConvertAll<double, float>(viewpoint.Camera.ViewUpDirection.Values(), x => (float)x);
            CameraRight = Array.ConvertAll<double, float>(viewpoint.Camera.ViewRightDirection.Values(), x => (float)x);

            // Its result is not checked: when nothing needed rebuilding it returns false, and
            // drawing goes on with the data built earlier.
            Initialize();

            if (LegacyOpenGL)
            {
                DrawDisplayLists();
            }
            else
            {
                Draw();
            }
            // Children are drawn after this renderer's own geometry and bounding box, each doing
            // its own initialisation.
            foreach (var renderer in Renderers)
            {
                renderer.Draw(modelViewProjection, viewport, viewpoint);
            }
        }
        /// <summary>
        /// Redraws with the matrix and viewpoint from the last full Draw. Before any full Draw
        /// those are null, and the call returns without drawing.
        /// </summary>
        public void Draw(Viewport viewport)
        {
            Draw(ModelViewProjection, viewport, Viewpoint);
        }
        /// <summary>
        /// Legacy drawing. The matrix is loaded onto the fixed-function matrix stack between Push
        /// and Pop, and the compiled lists are called in the order surface fills, textured fills,
        /// surface edges, continuous lines, patterned lines, text, Helios lists and the bounding
        /// box. GL.Finish at the end blocks until GL has completed the commands.
        /// </summary>
        private void DrawDisplayLists()
        {
            if (!LegacyOpenGL)
                return;

            // Nothing is drawn, not even the bounding box, when no list exists.
            if (!ValidDisplayLists) { return; }

            GL.PushMatrix();
            // Fixed-function GL applies this matrix to each vertex, so the lists hold
            // untransformed world coordinates.
            GL.LoadMatrix(ModelViewProjection.ToColumnMajorArray4X4());

            EnableDefaultSettingsOpenGL();

            if (ValidSurfacesDisplayLists)
            {
                EnableSurfaceSettingsOpenGL();
                // Both fill lists share one enable and disable pair, because each compiled list
                // sets its own culling and polygon offset per group.
                CallList(SurfaceFillsDisplayList);                
                CallList(SurfaceTexturesDisplayList);
                DisableSurfaceSettingsOpenGL();
            }
            if (ValidLinesDisplayLists)
            {
                EnableLineSettingsOpenGL();
                // Legacy edges are all continuous, so no patterned edge list exists here.
                CallList(SurfaceEdgesDisplayList);
                CallList(LinesContinuousDisplayList);
                CallList(LinesPatternedDisplayList);
                DisableLineSettingsOpenGL();
            }
            if (TextDisplayList > 0)
            {
                EnableTextSettingsOpenGL();
                CallList(TextDisplayList);
                DisableTextSettingsOpenGL();
            }

            // Within Draw, Helios lists are drawn only here, after this renderer's text and before
            // the bounding box.
            DrawHeliosEnvironment();

            if (BoundingBoxVisible)
            {
                DrawBoundingBox();
            }

            DisableDefaultSettingsOpenGL();

            GL.PopMatrix();
            GL.Finish();
        }
        /// <summary>
        /// Zero or negative ids mean the list was never created or has been deleted, so they are
        /// skipped.
        /// </summary>
        private void CallList(int id)
        {
            if (id <= 0) { return; }
            GL.CallList(id);
        }
        /// <summary>
        /// True when any of the eight display list ids is positive, the Helios lists included.
        /// </summary>
        private bool ValidDisplayLists
        {
            get
            {
                if (SurfaceFillsDisplayList > 0) { return true; }
                if (SurfaceTexturesDisplayList > 0) { return true; }
                if (SurfaceEdgesDisplayList > 0) { return true; }
                if (LinesContinuousDisplayList > 0) { return true; }
                if (LinesPatternedDisplayList > 0) { return true; }
                if (TextDisplayList > 0) { return true; }
                if (HeliosDisplayList > 0) { return true; }
                if (HeliosOverlayDisplayList > 0) { return true; }
                return false;
            }
        }
        private bool ValidLinesDisplayLists
        {
            get
            {
                if (SurfaceEdgesDisplayList > 0) { return true; }
                if (LinesContinuousDisplayList > 0) { return true; }
                if (LinesPatternedDisplayList > 0) { return true; }
                return false;
            }
        }
        private bool ValidSurfacesDisplayLists
        {
            get
            {
                if (SurfaceFillsDisplayList > 0) { return true; }
                if (SurfaceTexturesDisplayList > 0) { return true; }
                return false;
            }
        }
        /// <summary>
        /// True only after both the per-renderer draw infos and the geometry have been built since
        /// the last invalidation.
        /// </summary>
        public bool Initialized
        {
            get { return RendererInitialized && GeometryInitialized; }
        }
        /// <summary>
        /// Returns true only when this call performed the rebuild. It returns false both when
        /// nothing was stale and when settings are not yet available, a difference the BoundingBox
        /// getter relies on for caching.
        /// </summary>
        private bool Initialize()
        {
            if (!Initialized)
            {
                // The GL mode is read again each time a rebuild is needed, before any draw info or
                // geometry is built.
                LegacyOpenGL = CanvasOpenGL.LegacyOpenGL;
                // The && keeps geometry from being built while the renderer-level draw infos do
                // not exist yet.
                if (InitializeRenderer() && InitializeGeometry())
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Builds the per-kind draw infos once, as soon as Settings can be resolved.
        /// RendererInitialized stays true afterwards, because InvalidateGeometry does not reset it.
        /// </summary>
        private bool InitializeRenderer()
        {
            if (!RendererInitialized && Settings != null)
            {
                InitializeEntityDrawingInfo();
                RendererInitialized = true;
            }
            return RendererInitialized;
        }
        /// <summary>
        /// Creates one draw info per drawable kind. Legacy infos carry no shader; modern infos pair
        /// a shader program from Settings with a primitive mode and the vertex attributes whose
        /// buffers the Initialize methods later fill through VertexBufferIds.
        /// </summary>
        private void InitializeEntityDrawingInfo()
        {
            if (LegacyOpenGL)
            {
                SurfacesDrawInfo = new EntityDrawInfo();
                SurfacesWithTexturesDrawInfo = new EntityDrawInfo();
                SurfaceEdgesContinuousDrawInfo = new EntityDrawInfo();
                SurfaceEdgesPatternedDrawInfo = new EntityDrawInfo();
                LinesContinuousDrawInfo = new EntityDrawInfo();
                LinesPatternedDrawInfo = new EntityDrawInfo();
                TextDrawInfo = new EntityDrawInfo();
            }
            else
            {
                // Fills use the BackColor attribute for the fill colour uploaded per vertex; the
                // textured variant adds texture coordinates.
                SurfacesDrawInfo = new EntityDrawInfo(Settings.ShaderPrograms[ShaderProgramType.SurfaceFill],
                    PrimitiveMode.Triangles,
                    new VertexAttribute[] { VertexAttribute.Position, VertexAttribute.BackColor, VertexAttribute.ForeColor, VertexAttribute.EdgeFlag });
                SurfacesWithTexturesDrawInfo = new EntityDrawInfo(Settings.ShaderPrograms[ShaderProgramType.SurfaceTexture],
                    PrimitiveMode.Triangles,
                    new VertexAttribute[] { VertexAttribute.Position, VertexAttribute.Texture, VertexAttribute.BackColor, VertexAttribute.ForeColor, VertexAttribute.EdgeFlag });
                // Continuous edges are drawn as line strips separated by the restart index;
                // patterned edges and patterned lines are drawn as separate segments that carry
                // PreviousPosition.
                SurfaceEdgesContinuousDrawInfo = new EntityDrawInfo(Settings.ShaderPrograms[ShaderProgramType.SurfaceEdgeBasic],
                    PrimitiveMode.LineStrips,
                    new VertexAttribute[] { VertexAttribute.Position, VertexAttribute.Normal, VertexAttribute.ForeColor });
                SurfaceEdgesPatternedDrawInfo = new EntityDrawInfo(Settings.ShaderPrograms[ShaderProgramType.SurfaceEdgePattern],
                    PrimitiveMode.Lines,
                    new VertexAttribute[] { VertexAttribute.Position, VertexAttribute.PreviousPosition, VertexAttribute.Normal });
                LinesContinuousDrawInfo = new EntityDrawInfo(Settings.ShaderPrograms[ShaderProgramType.LineBasic],
                    PrimitiveMode.LineStrips,
                    new VertexAttribute[] { VertexAttribute.Position, VertexAttribute.ForeColor });
                LinesPatternedDrawInfo = new EntityDrawInfo(Settings.ShaderPrograms[ShaderProgramType.LinePattern],
                    PrimitiveMode.Lines,
                    new VertexAttribute[] { VertexAttribute.Position, VertexAttribute.PreviousPosition });
                // Text quads carry three-component texture coordinates (u, v, atlas page) and the
                // anchor of their text cell as BasePosition.
                TextDrawInfo = new EntityDrawInfo(Settings.ShaderPrograms[ShaderProgramType.Text],
                    PrimitiveMode.Triangles,
                    new VertexAttribute[] { VertexAttribute.Position, VertexAttribute.Texture, VertexAttribute.BasePosition, VertexAttribute.ForeColor });
            }
            // This list is used for clearing groups and releasing buffers and textures; the draw
            // order is set separately in Draw and DrawDisplayLists.
            DrawInfoList = new List<EntityDrawInfo>();
            DrawInfoList.Add(SurfacesDrawInfo);
            DrawInfoList.Add(SurfacesWithTexturesDrawInfo);
            DrawInfoList.Add(SurfaceEdgesContinuousDrawInfo);
            DrawInfoList.Add(SurfaceEdgesPatternedDrawInfo);
            DrawInfoList.Add(LinesContinuousDrawInfo);
            DrawInfoList.Add(LinesPatternedDrawInfo);
            DrawInfoList.Add(TextDrawInfo);
        }
        private List<EntityDrawInfo> DrawInfoList;
        private bool RendererInitialized = false;
        private bool GeometryInitialized = false;
        /// <summary>
        /// Display list ids for the legacy path; 0 means no list.
        /// </summary>
        private int SurfaceFillsDisplayList = 0;
        private int SurfaceTexturesDisplayList = 0;
        private int SurfaceEdgesDisplayList = 0;
        private EntityDrawInfo SurfacesDrawInfo = null;
        private EntityDrawInfo SurfacesWithTexturesDrawInfo = null;
        private EntityDrawInfo SurfaceEdgesContinuousDrawInfo = null;
        private EntityDrawInfo SurfaceEdgesPatternedDrawInfo = null;
        private int LinesContinuousDisplayList = 0;
        private int LinesPatternedDisplayList = 0;
        private EntityDrawInfo LinesContinuousDrawInfo = null;
        private EntityDrawInfo LinesPatternedDrawInfo = null;
        private int TextDisplayList = 0;
        private EntityDrawInfo TextDrawInfo = null;
        /// <summary>
        /// Cached extents; null means they must be computed again.
        /// </summary>
        private AxisAlignedBoundingBox3 _BoundingBox;
        /// <summary>
        /// Child renderer that outlines the bounding box, created lazily by DrawBoundingBox and
        /// dropped whenever the box is cleared.
        /// </summary>
        private Renderer BoundingBoxRenderer;

        /// <summary>
        /// Frees the previous geometry and rebuilds surfaces, lines and text in that order. The
        /// flag is set even when some kinds have no geometry.
        /// </summary>
        private bool InitializeGeometry()
        {
            if (!GeometryInitialized)
            {
                ResetGeometry();
                InitializeSurfaces();
                InitializeLines();
                InitializeText();
                GeometryInitialized = true;
            }
            return GeometryInitialized;
        }
        private void ResetGeometry()
        {
            // Text atlases belong to this renderer; surface textures belong to their styles.
            DeleteTextures(TextDrawInfo);
            // Text textures are deleted before the groups are cleared, because their ids are held
            // only in the text groups' surface styles.
            foreach (var info in DrawInfoList.EmptyIfNullValrefen())
            {
                info.Groups.Clear();
            }
            // Old lists are deleted and their ids zeroed so CallList and ValidDisplayLists ignore
            // kinds that are not rebuilt; the Helios lists are not touched here.
            DeleteDisplayList(SurfaceFillsDisplayList);
            DeleteDisplayList(SurfaceTexturesDisplayList);
            DeleteDisplayList(SurfaceEdgesDisplayList);
            DeleteDisplayList(LinesContinuousDisplayList);
            DeleteDisplayList(LinesPatternedDisplayList);
            DeleteDisplayList(TextDisplayList);
            SurfaceFillsDisplayList = 0;
            SurfaceTexturesDisplayList = 0;
            SurfaceEdgesDisplayList = 0;
            LinesContinuousDisplayList = 0;
            LinesPatternedDisplayList = 0;
            TextDisplayList = 0;
            // Refilled by InitializeText with one box per text cell.
            TextCellBoundingBoxes.Clear();
        }
        /// <summary>
        /// Surfaces with hidden fills are left out of the fills, and the rest are split by whether
        /// their style has a texture: textured ones go to the textured info, the others to the
        /// plain fill info. Edges of surfaces with visible edges are built separately.
        /// </summary>
        private void InitializeSurfaces()
        {
            // GroupBy on a bool yields at most two groups, so each fill info is filled at most
            // once per rebuild.
            var surfacesSplitByTexture = Surfaces.Where(x => GetSurfaceStyle(x.MaterialId).FillVisibility != SurfaceStyle.Visiblity.None).GroupBy(x => GetSurfaceStyle(x.MaterialId).Texture != null);
            foreach (var surfaces in surfacesSplitByTexture)
            {
                if (surfaces.Key)
                {
                    InitializeSurfaceFills(SurfacesWithTexturesDrawInfo, surfaces, surfaces.Key);
                }
                else
                {
                    InitializeSurfaceFills(SurfacesDrawInfo, surfaces, surfaces.Key);
                }
            }
            if (LegacyOpenGL)
            {
                // The legacy path draws every visible edge as a continuous strip, whatever its
                // line pattern.
                InitializeEdgesContinuous(SurfaceEdgesContinuousDrawInfo, 
                    Surfaces.Where(x => GetSurfaceStyle(x.MaterialId).EdgeVisibility != SurfaceStyle.Visiblity.None));
            }
            else
            {
                // Edges without a line pattern go to continuous strips; patterned edges go to the
                // segment-based info, which receives the stipple uniforms.
                var surfacesSplitByLinePattern = Surfaces
                    .Where(x => GetSurfaceStyle(x.MaterialId).EdgeVisibility != SurfaceStyle.Visiblity.None)
                    .GroupBy(x => GetSurfaceStyle(x.MaterialId).EdgeStyle.LinePattern == LinePattern.None);
                foreach (var surfaces in surfacesSplitByLinePattern)
                {
                    if (surfaces.Key)
                    {
                        InitializeEdgesContinuous(SurfaceEdgesContinuousDrawInfo, surfaces);
                    }
                    else
                    {
                        InitializeEdgesPatterned(SurfaceEdgesPatternedDrawInfo, surfaces);
                    }
                }
            }
        }
        private void InitializeLines()
        {
            // Line strings are split by their style's pattern: no pattern gives continuous strips,
            // and any pattern gives separate segments.
            foreach (var lineStrings in LineStrings.GroupBy(x => GetLineStyle(x.MaterialId).LinePattern == LinePattern.None))
            {
                if (lineStrings.Key)
                {
                    InitializeLinesContinuous(LinesContinuousDrawInfo, lineStrings);
                }
                else
                {
                    InitializeLinesPatterned(LinesPatternedDrawInfo, lineStrings);
                }
            }
        }
        private void InitializeText()
        {
            InitializeText(TextDrawInfo, TextCells);
        }
        /// <summary>
        /// Modern draw order: plain fills, textured fills, continuous and patterned edges,
        /// continuous and patterned lines, text, then the bounding box, all inside one depth and
        /// blending enable and disable pair.
        /// </summary>
        private void Draw()
        {
            EnableDefaultSettingsOpenGL();

            DrawSurfaces(SurfacesDrawInfo);
            DrawSurfaces(SurfacesWithTexturesDrawInfo);
            DrawLines(SurfaceEdgesContinuousDrawInfo);
            DrawLines(SurfaceEdgesPatternedDrawInfo);
            DrawLines(LinesContinuousDrawInfo);
            DrawLines(LinesPatternedDrawInfo);
            DrawText(TextDrawInfo);

            if (BoundingBoxVisible)
            {
                DrawBoundingBox();
            }

            DisableDefaultSettingsOpenGL();
        }
        
        // Draw geometry
        private void EnableDefaultSettingsOpenGL()
        {
            DepthOptions.EnableDepthTesting();
            BlendingOptions.EnableBlending();
        }
        private void DisableDefaultSettingsOpenGL()
        {
            DepthOptions.DisableDepthTesting();
            BlendingOptions.DisableBlending();
        }
        /// <summary>
        /// Binds the info's program, vertex array and index buffer, uploads the per-frame uniforms
        /// the program declares, draws every group and unbinds. Infos that are null or not valid
        /// draw nothing, and so does every info in the legacy path.
        /// </summary>
        private void DrawInfo(EntityDrawInfo info)
        {
            if (info == null) { return; }
            if (!info.IsValid) { return; }
            if (LegacyOpenGL)
                return;

            ShaderProgram program = info.ShaderProgram;

            // Bind the shader program we are using.
            GL.UseProgram(program.Id);

            // Bind the VAO.
            GL.BindVertexArray(info.VertexArrayObjectId);

            //Bid the VBO containing the index buffer.
            GL.BindBuffer(BufferTarget.ElementArrayBuffer, info.IndexBufferId);

            //Set uniform
            if (program.UniformLocations.ContainsKey("ModelViewProjection"))
            {
                // Uploaded only when the program declares the uniform. The camera values below
                // follow the same rule, so a program may leave out any of them.
                GL.ProgramUniformMatrix4(program.Id, program.UniformLocations["ModelViewProjection"], 1, false, ModelViewProjectionMatrix);
            }
            if (program.UniformLocations.ContainsKey("Viewport"))
            {
                GL.ProgramUniform4(program.Id, program.UniformLocations["Viewport"], 1, ViewportVector);
            }
            if (program.UniformLocations.ContainsKey("CameraPosition"))
            {
                GL.ProgramUniform3(program.Id, program.UniformLocations["CameraPosition"], 1, CameraPosition);
            }
            if (program.UniformLocations.ContainsKey("CameraUp"))
            {
                GL.ProgramUniform3(program.Id, program.UniformLocations["CameraUp"], 1, CameraUp);
            }
            if (program.UniformLocations.ContainsKey("CameraRight"))
            {
                GL.ProgramUniform3(program.Id, program.UniformLocations["CameraRight"], 1, CameraRight);
            }

            // Groups share the buffers bound above and differ only in their index range and style
            // state.
            foreach (var group in info.Groups)
            {
                DrawGroup(info, group, info.PrimitiveMode);
            }

            // Unbinding leaves no vertex array or index buffer bound for the draws that follow.
            GL.BindBuffer(BufferTarget.ElementArrayBuffer, 0);
            GL.BindVertexArray(0);
        }
        /// <summary>
        /// Applies whichever style kinds the group carries (each setter returns on null) and draws
        /// the group's index range. The offset is in bytes, so StartIndex 12 becomes offset 48.
        /// </summary>
        private void DrawGroup(EntityDrawInfo info, GroupDrawInfo group, PrimitiveMode mode)
        {
            SetSurfaceStyle(info.ShaderProgram, group.SurfaceStyle);
            SetLineStyle(info.ShaderProgram, group.LineStyle);
            SetTextStyle(info.ShaderProgram, group.TextStyle);
            GL.DrawElements(GetPrimitiveMode(mode), group.ElementCount, DrawElementsType.UnsignedInt, group.StartIndex * IndexSize);
        }
        /// <summary>
        /// Sets face mode, culling and polygon offset for a visible fill, then binds the group's
        /// textures even when the fill is hidden. Front culls back faces, and Back culls front
        /// faces.
        /// </summary>
        private void SetSurfaceStyle(ShaderProgram program, SurfaceStyleDrawInfo style)
        {
            if (style == null) { return; }
            if (style.Style.FillVisibility != SurfaceStyle.Visiblity.None)
            {
                switch (style.Style.FillVisibility)
                {
                    case SurfaceStyle.Visiblity.Front:
                        {
                            GL.PolygonMode(MaterialFace.Front, PolygonMode.Fill);
                            GL.Enable(EnableCap.CullFace);
                            GL.CullFace(CullFaceMode.Back);
                        }
                        break;
                    case SurfaceStyle.Visiblity.Back:
                        {
                            GL.PolygonMode(MaterialFace.Back, PolygonMode.Fill);
                            GL.Enable(EnableCap.CullFace);
                            GL.CullFace(CullFaceMode.Front);
                        }
                        break;
                    case SurfaceStyle.Visiblity.FrontAndBack:
                        {
                            GL.PolygonMode(MaterialFace.FrontAndBack, PolygonMode.Fill);
                            GL.Disable(EnableCap.CullFace);
                        }
                        break;
                }
                GL.Enable(EnableCap.PolygonOffsetFill);
                // Factor and units both equal the style's underlay factor. A factor of 2 calls
                // PolygonOffset(2, 2), which moves the fill depth further away so edges and lines
                // at the same depth stay on top.
                GL.PolygonOffset(1.0f * (float)style.Style.FillUnderlayFactor, 1.0f * (float)style.Style.FillUnderlayFactor);
            }
            BindTextures(program, style);
        }
        /// <summary>
        /// Line width goes through fixed GL state; colours and stipple values go to the shader
        /// program.
        /// </summary>
        private void SetLineStyle(ShaderProgram program, LineStyleDrawInfo style)
        {
            if (style == null) { return; }
            GL.LineWidth((float)style.Style.LineWidth);
            float[] color4 = style.Style.ForeColor.Values().Select(x => (float)x).ToArray();
            GL.ProgramUniform4(program.Id, style.ForeColorUniformLocation, 1, color4);
            float[] backColor4 = style.Style.BackColor.Values().Select(x => (float)x).ToArray();
            GL.ProgramUniform4(program.Id, style.BackColorUniformLocation, 1, backColor4);
            // Uniform1 targets the program currently in use, which DrawInfo has bound with
            // UseProgram before the groups are drawn.
            GL.Uniform1(style.StipplePatternUniformLocation, style.Style.StipplePattern);
            GL.Uniform1(style.StipplePatternLengthUniformLocation, (float)style.Style.LinePatternLength);
        }
        /// <summary>
        /// SingleSided culls back faces, DoubleSided disables culling, and Billboard leaves culling
        /// unchanged but tells the shader through a 0 or 1 uniform.
        /// </summary>
        private void SetTextStyle(ShaderProgram program, TextStyleDrawInfo style)
        {
            if (style == null) { return; }
            bool billboarding = false;
            switch (style.Style.Mode)
            {
                case TextMode.SingleSided:
                    GL.Enable(EnableCap.CullFace);
                    GL.CullFace(CullFaceMode.Back);
                    break;
                case TextMode.DoubleSided:
                    GL.Disable(EnableCap.CullFace);
                    break;
                case TextMode.Billboard:
                    billboarding = true;
                    break;
            }
            GL.ProgramUniform1(program.Id, style.BillboardModeEnabledUniformLocation, Convert.ToInt32(billboarding));
            float[] color4 = style.Style.Color.Values().Select(x => (float)x).ToArray();
            GL.ProgramUniform4(program.Id, style.TextColorUniformLocation, 1, color4);
        }
        /// <summary>
        /// Texture i is bound to unit i, and its sampler uniform is set to i. Styles with a texture
        /// get the sampler object that Settings keeps for their sampling mode; groups without one,
        /// such as text atlases, get sampler 0, so the texture's own parameters apply.
        /// </summary>
        private void BindTextures(ShaderProgram program, SurfaceStyleDrawInfo style)
        {
            if (style == null) { return; }
            for (int i = 0; i <= style.Textures.Count - 1; i++)
            {
                var texture = style.Textures[i];
                GL.ProgramUniform1(program.Id, texture.UniformLocation, i);
                GL.ActiveTexture(TextureUnit.Texture0 + i);
                GL.BindTexture(TextureTarget.Texture2D, texture.TextureId);
                if (style.Style.Texture == null)
                {
                    GL.BindSampler(i, 0);
                }
                else
                {
                    GL.BindSampler(i, Settings.TextureSamplers[style.Style.Texture.SamplingMode]);
                }
            }
        }
        /// <summary>
        /// Maps the draw info's primitive mode to the GL mode; an unmapped value throws
        /// ArgumentException.
        /// </summary>
        private BeginMode GetPrimitiveMode(PrimitiveMode mode)
        {
            switch (mode)
            {
                case PrimitiveMode.Triangles:
                    return BeginMode.Triangles;
                case PrimitiveMode.Quads:
                    return BeginMode.Quads;
                case PrimitiveMode.LineStrips:
                    return BeginMode.LineStrip;
                case PrimitiveMode.Lines:
                    return BeginMode.Lines;
                default:
                    throw new ArgumentException("Unsupported primitive mode.");
            }
        }



        // Surfaces
        private void InitializeSurfaceFills(EntityDrawInfo info, IEnumerable<Surface3> surfaces, bool applyTextures)
        {
            // Appends all fill geometry for one info to shared vertex and index lists, with each
            // group recording only its index range, then uploads the lists to buffers or compiles
            // a display list. A null or empty sequence leaves the info untouched.
            if (surfaces == null || surfaces.Count() == 0) { return; }
            info.Groups.Clear();

            // GeometryData
            var positions = new List<OpenTK.Vector3>();
            var textureCoordinates = new List<OpenTK.Vector2>();
            var colors = new List<OpenTK.Vector4>();
            var indices = new List<uint>();

            if (applyTextures)
            {
                // Divide geometry into groups by texture, surface visibility and underlay factor.
                var groupsPrimary = surfaces.GroupBy(s => GetSurfaceStyle(s.MaterialId).Texture);
                foreach (var groupPrimary in groupsPrimary)
                {
                    // The anonymous-type key compares by value, so surfaces with equal visibility
                    // and underlay factor share a group even when their styles are different
                    // objects.
                    var groupsSecondary = groupPrimary.GroupBy(surface => new { GetSurfaceStyle(surface.MaterialId).FillVisibility, GetSurfaceStyle(surface.MaterialId).FillUnderlayFactor });
                    foreach (var groupSecondary in groupsSecondary)
                    {
                        var group = CreateSurfaceFillGroup(groupSecondary, positions, textureCoordinates, colors, indices);
                        // The group's style comes from its first surface. Per-surface colours are
                        // already in the vertex data, so only the properties that change GL state
                        // need to agree within a group.
                        var style = GetSurfaceStyle(groupSecondary.First().MaterialId);
                        group.SurfaceStyle = new SurfaceStyleDrawInfo(style);
                        if (LegacyOpenGL)
                        {
                            group.SurfaceStyle.Textures.Add(new TextureDrawInfo(groupPrimary.Key.TextureId));
                        }
                        else
                        {
                            // Modern textured fills sample one texture through the Texture0
                            // uniform.
                            group.SurfaceStyle.Textures.Add(new TextureDrawInfo(groupPrimary.Key.TextureId, info.ShaderProgram.UniformLocations["Texture0"]));
                        }
                        info.Groups.Add(group);
                    }
                }
            }
            else
            {
                // Divide geometry into groups by surface visibility and underlay factor.
                var groups = surfaces.GroupBy(surface => new { GetSurfaceStyle(surface.MaterialId).FillVisibility, GetSurfaceStyle(surface.MaterialId).FillUnderlayFactor });
                foreach (var group in groups)
                {
                    // Passing null for the texture coordinates makes CreateSurfaceFillGroup skip
                    // them.
                    var groupDrawInfo = CreateSurfaceFillGroup(group, positions, null, colors, indices);
                    var style = GetSurfaceStyle(group.First().MaterialId);
                    groupDrawInfo.SurfaceStyle = new SurfaceStyleDrawInfo(style);
                    info.Groups.Add(groupDrawInfo);
                }
            }

            // Both paths start from the same lists: the legacy path replays them in immediate
            // mode, and the modern path uploads them.
            if (LegacyOpenGL)
            {
                InitializeSurfaceFillsDisplayList(info, applyTextures, positions, textureCoordinates, colors, indices);
            }
            else
            {
                // Bind the VAO.
                GL.BindVertexArray(info.VertexArrayObjectId);

                // Upload position data to the VBO.
                InitializeBuffer(info, positions.ToArray(), VertexAttribute.Position, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                // Only textured fills have a texture coordinate buffer, matching the attribute
                // lists set in InitializeEntityDrawingInfo.
                if (applyTextures)
                {
                    // texture coordinates
                    InitializeBuffer(info, textureCoordinates.ToArray(), VertexAttribute.Texture, 2, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                }
                // surface colors
                InitializeBuffer(info, colors.ToArray(), VertexAttribute.BackColor, 4, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);

                // Upload the index buffer.
                InitializeBuffer(info.IndexBufferId, BufferTarget.ElementArrayBuffer, indices.ToArray(), IndexSize);

                // Unbind
                GL.BindVertexArray(0);
            }
        }
        /// <summary>
        /// Compiles one list per fill kind, textured or plain. For each group it records the
        /// texture binding, wrap and filter parameters, face mode, culling and polygon offset, then
        /// emits the group's triangles vertex by vertex through the index list.
        /// </summary>
        private void InitializeSurfaceFillsDisplayList(EntityDrawInfo info, bool applyTextures, List<OpenTK.Vector3> positions, List<OpenTK.Vector2> textureCoordinates, List<OpenTK.Vector4> colors, List<uint> indices)
        {
            if (applyTextures)
            {
                SurfaceTexturesDisplayList = GL.GenLists(1);
                GL.NewList(SurfaceTexturesDisplayList, ListMode.Compile);
                GL.Enable(EnableCap.Texture2D);
            }
            else
            {
                SurfaceFillsDisplayList = GL.GenLists(1);
                GL.NewList(SurfaceFillsDisplayList, ListMode.Compile);
            }
            foreach (var group in info.Groups)
            {
                if (applyTextures)
                {
                    GL.BindTexture(TextureTarget.Texture2D, group.SurfaceStyle.Textures.First().TextureId);
                    // The sampling mode chooses the wrap mode: Normal clamps, Repeat repeats and
                    // RepeatMirrored mirrors. Filtering is linear in every case.
                    switch (group.SurfaceStyle.Style.Texture.SamplingMode)
                    {
                        case TextureSamplingMode.Normal:
                            {
                                GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureWrapS, (int)TextureWrapMode.Clamp);
                                GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureWrapT, (int)TextureWrapMode.Clamp);
                            }
                            break;
                        case TextureSamplingMode.Repeat:
                            {
                                GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureWrapS, (int)TextureWrapMode.Repeat);
                                GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureWrapT, (int)TextureWrapMode.Repeat);
                            }
                            break;
                        case TextureSamplingMode.RepeatMirrored:
                            {
                                GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureWrapS, (int)TextureWrapMode.MirroredRepeat);
                                GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureWrapT, (int)TextureWrapMode.MirroredRepeat);
                            }
                            break;
                    }
                    GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMagFilter, (int)TextureMagFilter.Linear);
                    GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMinFilter, (int)TextureMinFilter.Linear);
                }
                SurfaceStyle.Visiblity visiblity = group.SurfaceStyle.Style.FillVisibility;
                switch (visiblity)
                {
                    case SurfaceStyle.Visiblity.Front:
                        {
                            GL.PolygonMode(MaterialFace.Front, PolygonMode.Fill);
                            GL.Enable(EnableCap.CullFace);
                            GL.CullFace(CullFaceMode.Back);
                        }
                        break;
                    case SurfaceStyle.Visiblity.Back:
                        {
                            GL.PolygonMode(MaterialFace.Back, PolygonMode.Fill);
                            GL.Enable(EnableCap.CullFace);
                            GL.CullFace(CullFaceMode.Front);
                        }
                        break;
                    case SurfaceStyle.Visiblity.FrontAndBack:
                        {
                            GL.PolygonMode(MaterialFace.FrontAndBack, PolygonMode.Fill);
                            GL.Disable(EnableCap.CullFace);
                        }
                        break;
                }
                GL.Enable(EnableCap.PolygonOffsetFill);
                GL.PolygonOffset(1.0f * (float)group.SurfaceStyle.Style.FillUnderlayFactor, 1.0f * (float)group.SurfaceStyle.Style.FillUnderlayFactor);
                GL.Begin(PrimitiveType.Triangles);
                // Each index in the group's range emits one vertex, with its colour and, when
                // textured, its coordinates.
                for (int i = group.StartIndex; i <= group.StartIndex + group.ElementCount - 1; i++)
                {
                    int index = (int)indices[i];
                    GL.Color4(colors[index]);
                    if (applyTextures)
                    {
                        GL.TexCoord2(textureCoordinates[index]);
                    }
                    GL.Vertex3(positions[index]);
                }
                GL.End();
            }
            // Unbinding and disabling texturing at the end keeps the compiled list from leaving
            // texture state on for later drawing.
            if (applyTextures)
            {
                GL.BindTexture(TextureTarget.Texture2D, 0);
                GL.Disable(EnableCap.Texture2D);
            }
            GL.EndList();
        }
        /// <summary>
        /// Appends vertices and indices for a run of surfaces and returns a group spanning the
        /// indices added. Surfaces with more than four boundary nodes or with openings are
        /// triangulated, triangles and quads are emitted directly, and surfaces without openings
        /// that have fewer than three nodes add nothing.
        /// </summary>
        private GroupDrawInfo CreateSurfaceFillGroup(IEnumerable<Surface3> surfaces, List<OpenTK.Vector3> positions, List<OpenTK.Vector2> textureCoordinates, List<OpenTK.Vector4> colors, List<uint> indices)
        {
            GroupDrawInfo group = new GroupDrawInfo();
            group.StartIndex = indices.Count;
            foreach (var surface in surfaces)
            {
                var style = GetSurfaceStyle(surface.MaterialId);
                // Vertex number of the surface's first vertex, added to the local indices below.
                int startIndex = positions.Count;
                if (surface.Boundary.Nodes.Count() > 4 || surface.Openings.Count() > 0)
                {
                    var meshes = surface.Triangulate();
                    foreach (var mesh in meshes)
                    {
                        for (int i = 0; i <= mesh.Nodes.Count() - 1; i++)
                        {
                            positions.Add(mesh.Nodes[i].ToVector3f());
                            // A vertex without explicit texture coordinates gets coordinates
                            // derived from its position by ToVector2f.
                            if (!(textureCoordinates == null))
                            {
                                if (mesh.TextureCoordinates.IsDefaultOrEmpty)
                                {
                                    textureCoordinates.Add(mesh.Nodes[i].ToVector2f());
                                }
                                else
                                {
                                    textureCoordinates.Add(mesh.TextureCoordinates[i].ToVector2f());
                                }
                            }
                            // A vertex takes its own colour when the mesh provides a non-null one,
                            // otherwise the style's fill colour.
                            Color4 color = style.FillColor;
                            if (!mesh.Colors.IsDefaultOrEmpty)
                            {
                                if (!(mesh.Colors[i] == null))
                                {
                                    color = mesh.Colors[i];
                                }
                            }
                            colors.Add(color.ToVector4f());
                        }
                        foreach (var index in mesh.Indices)
                        {
                            indices.Add((uint)(startIndex + index));
                        }
                    }
                    continue;
                }
                if (surface.Boundary.Nodes.Count() > 2)
                {
                    for (int i = 0; i <= surface.Boundary.Nodes.Count() - 1; i++)
                    {
                        positions.Add(surface.Boundary.Nodes[i].ToVector3f());
                        if (!(textureCoordinates == null))
                        {
                            if (surface.Boundary.TextureCoordinates.IsDefaultOrEmpty)
                            {
                                textureCoordinates.Add(surface.Boundary.Nodes[i].ToVector2f());
                            }
                            else
                            {
                                textureCoordinates.Add(surface.Boundary.TextureCoordinates[i].ToVector2f());
                            }
                        }
                        Color4 color = style.FillColor;
                        if (!surface.Boundary.Colors.IsDefaultOrEmpty)
                        {
                            if (!(surface.Boundary.Colors[i] == null))
                            {
                                color = surface.Boundary.Colors[i];
                            }
                        }
                        colors.Add(color.ToVector4f());
                    }
                    // A quad is split along the diagonal from its first to its third node: with
                    // startIndex 10 the indices are 10, 11, 12, 12, 13, 10.
                    if (surface.Boundary.Nodes.Count() == 3)
                    {
                        indices.Add((uint)(startIndex));
                        indices.Add((uint)(startIndex + 1));
                        indices.Add((uint)(startIndex + 2));
                    }
                    else
                    {
                        indices.Add((uint)(startIndex));
                        indices.Add((uint)(startIndex + 1));
                        indices.Add((uint)(startIndex + 2));
                        indices.Add((uint)(startIndex + 2));
                        indices.Add((uint)(startIndex + 3));
                        indices.Add((uint)(startIndex));
                    }
                }
            }
            // Counts indices, not surfaces or vertices.
            group.ElementCount = indices.Count - group.StartIndex;
            return group;
        }
        /// <summary>
        /// Turns every polygon of every surface into one closed strip, emitting the first node
        /// again at the end and then the restart index. Groups are made per edge width, in
        /// ascending width order, and colours are stored per vertex.
        /// </summary>
        private void InitializeEdgesContinuous(EntityDrawInfo info, IEnumerable<Surface3> surfaces)
        {
            if (surfaces == null || surfaces.Count() == 0) { return; }
            info.Groups.Clear();

            // GeometryData - single index group
            var positions = new List<OpenTK.Vector3>();
            var normals = new List<OpenTK.Vector3>();
            var colors = new List<OpenTK.Vector4>();
            var indices = new List<uint>();

            // Sort groups by line width
            var lineWidthGroups = surfaces.GroupBy(x => GetSurfaceStyle(x.MaterialId).EdgeStyle.LineWidth).OrderBy(x => x.Key);
            // Running vertex number across all groups. Each vertex is added once, so a vertex's
            // index equals its position in the lists.
            int index = 0;
            foreach (var lineWidthGroup in lineWidthGroups)
            {
                GroupDrawInfo group = new GroupDrawInfo();
                group.StartIndex = indices.Count;
                // The group style holds only the width, because colour is stored per vertex.
                group.LineStyle = new LineStyleDrawInfo(new LineStyle(lineWidthGroup.Key));
                // Group is already sorted by line width but further divide into chunked by restart index.
                foreach (var surface in lineWidthGroup)
                {
                    OpenTK.Vector3 normalf = surface.Boundary.UnitNormal.ToVector3f();
                    var surfaceStyle = GetSurfaceStyle(surface.MaterialId);
                    foreach (var polygon in surface.Polygons)
                    {
                        // The loop runs Count + 1 times, and CircularItem wraps the last step to
                        // node 0, so a square yields nodes 0, 1, 2, 3, 0 and then the restart
                        // index.
                        for (int i = 0; i <= polygon.Nodes.Count(); i++)
                        {
                            positions.Add(polygon.Nodes.CircularItem(i).ToVector3f());
                            normals.Add(normalf);
                            var color = surfaceStyle.EdgeStyle.ForeColor;
                            if (!polygon.Colors.IsDefaultOrEmpty)
                            {
                                if (!(polygon.Colors.CircularItem(i) == null))
                                {
                                    color = polygon.Colors.CircularItem(i);
                                }
                            }
                            colors.Add(color.ToVector4f());
                            indices.Add((uint)index);

                            index += 1;
                        }
                        // Ends the polygon's strip, so polygons within one group are not joined.
                        indices.Add(PrimitiveRestartIndex);
                    }
                }
                group.ElementCount = indices.Count - group.StartIndex;
                info.Groups.Add(group);
            }

            // Legacy edges are replayed with one LineStrip per polygon, ending and restarting the
            // strip at each restart index.
            if (LegacyOpenGL)
            {
                // Create meshwork display list
                SurfaceEdgesDisplayList = GL.GenLists(1);
                GL.NewList(SurfaceEdgesDisplayList, ListMode.Compile);
                foreach (var group in info.Groups)
                {
                    GL.LineWidth((float)group.LineStyle.Style.LineWidth);
                    GL.Begin(PrimitiveType.LineStrip);
                    for (int i = group.StartIndex; i <= group.StartIndex + group.ElementCount - 1; i++)
                    {
                        var restartFlag = indices[i];
                        if (restartFlag == PrimitiveRestartIndex)
                        {
                            GL.End();
                            GL.Begin(PrimitiveType.LineStrip);
                            continue;
                        }
                        GL.Color4(colors[(int)restartFlag]);
                        GL.Vertex3(positions[(int)restartFlag]);
                    }
                    GL.End();
                }
                GL.EndList();
            }
            else
            {
                // Initialize VBO
                GL.BindVertexArray(info.VertexArrayObjectId);

                // Upload position data to the VBO.
                InitializeBuffer(info, positions.ToArray(), VertexAttribute.Position, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                // Upload normal data to the VBO.
                InitializeBuffer(info, normals.ToArray(), VertexAttribute.Normal, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                // Upload color data to the VBO.
                InitializeBuffer(info, colors.ToArray(), VertexAttribute.ForeColor, 4, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                // Upload the index buffer.
                InitializeBuffer(info.IndexBufferId, BufferTarget.ElementArrayBuffer, indices.ToArray(), IndexSize);

                // All done
                GL.BindVertexArray(0);
            }
        }
        /// <summary>
        /// Builds patterned edges as independent segments. Each polygon edge from node i to node i
        /// + 1 becomes two vertices, both carrying node i as PreviousPosition and the surface
        /// normal. Groups are made per edge style, so each group uploads its own colours and
        /// stipple values.
        /// </summary>
        private void InitializeEdgesPatterned(EntityDrawInfo info, IEnumerable<Surface3> surfaces)
        {
            if (surfaces == null || surfaces.Count() == 0) { return; }
            info.Groups.Clear();

            // GeometryData - single index group
            var positions = new List<OpenTK.Vector3>();
            var positionPreviouses = new List<OpenTK.Vector3>();
            var normalsf = new List<OpenTK.Vector3>();
            var indices = new List<uint>();

            // Split into chunks by surface styles
            var lineStyleGroups = surfaces.GroupBy(x => GetSurfaceStyle(x.MaterialId).EdgeStyle);
            foreach (var lineStyleGroup in lineStyleGroups)
            {
                GroupDrawInfo group = new GroupDrawInfo();
                group.StartIndex = indices.Count;
                // The group keeps the uniform locations that the patterned edge program declares
                // for colours and stipple values, used later by SetLineStyle.
                group.LineStyle = new LineStyleDrawInfo(lineStyleGroup.Key, info.ShaderProgram.UniformLocations["ForeColor"], 
                    info.ShaderProgram.UniformLocations["BackColor"], info.ShaderProgram.UniformLocations["StipplePattern"],
                    info.ShaderProgram.UniformLocations["StipplePatternLength"]);
                foreach (var surface in lineStyleGroup)
                {
                    OpenTK.Vector3 normalf = surface.Boundary.UnitNormal.ToVector3f();
                    foreach (var polygon in surface.Polygons)
                    {
                        // For a triangle this gives three segments and six vertices, wrapping from
                        // node 2 back to node 0.
                        for (int i = 0; i <= polygon.Nodes.Count() - 1; i++)
                        {
                            positions.Add(polygon.Nodes.CircularItem(i).ToVector3f());
                            positions.Add(polygon.Nodes.CircularItem(i + 1).ToVector3f());
                            positionPreviouses.Add(polygon.Nodes.CircularItem(i).ToVector3f());
                            positionPreviouses.Add(polygon.Nodes.CircularItem(i).ToVector3f());
                            normalsf.Add(normalf);
                            normalsf.Add(normalf);
                            // Each index equals its own position in the list, so the index buffer
                            // counts up 0, 1, 2 and so on across all groups.
                            indices.Add((uint)indices.Count);
                            indices.Add((uint)indices.Count);
                        }
                    }
                }
                group.ElementCount = indices.Count - group.StartIndex;
                info.Groups.Add(group);
            }

            // Initialize VBO
            GL.BindVertexArray(info.VertexArrayObjectId);

            // Upload position data to the VBO.
            InitializeBuffer(info, positions.ToArray(), VertexAttribute.Position, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
            // Upload previous position data to the VBO.
            InitializeBuffer(info, positionPreviouses.ToArray(), VertexAttribute.PreviousPosition, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
            // Upload normal data to the VBO.
            InitializeBuffer(info, normalsf.ToArray(), VertexAttribute.Normal, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
            // Upload the index buffer.
            InitializeBuffer(info.IndexBufferId, BufferTarget.ElementArrayBuffer, indices.ToArray(), IndexSize);

            // All done
            GL.BindVertexArray(0);
        }
        /// <summary>
        /// Draws a fill info with the default fill state set first; SetSurfaceStyle then adjusts
        /// face mode, culling and offset per group.
        /// </summary>
        private void DrawSurfaces(EntityDrawInfo info)
        {
            if (info == null) { return; }
            if (!info.IsValid) { return; }
            EnableSurfaceSettingsOpenGL();
            DrawInfo(info);
            DisableSurfaceSettingsOpenGL();
        }
        /// <summary>
        /// Default fill state: front faces filled, back faces culled and a polygon offset of 1, 1.
        /// </summary>
        private void EnableSurfaceSettingsOpenGL()
        {
            GL.PolygonMode(MaterialFace.Front, PolygonMode.Fill);
            GL.Enable(EnableCap.CullFace);
            GL.CullFace(CullFaceMode.Back);
            GL.Enable(EnableCap.PolygonOffsetFill);
            GL.PolygonOffset(1.0f, 1.0f);
        }
        /// <summary>
        /// Polygon mode is left as set; only culling and fill offset are turned off.
        /// </summary>
        private void DisableSurfaceSettingsOpenGL()
        {
            GL.Disable(EnableCap.CullFace);
            GL.Disable(EnableCap.PolygonOffsetFill);
        }
        /// <summary>
        /// Returns the registered style for id, or the default style for a null or unknown id.
        /// </summary>
        private SurfaceStyle GetSurfaceStyle(string id)
        {
            SurfaceStyle result = null;
            if (id == null || !SurfaceMaterials.TryGetValue(id, out result))
            {
                result = DefaultSurfaceMaterial;
            }
            return result;
        }

        // Lines
        private void InitializeLinesContinuous(EntityDrawInfo info, IEnumerable<LineString3> lineStrings)
        {

            // Builds continuous lines as strips separated by the restart index, grouped by line
            // width in ascending order, with each vertex coloured by its line's fore colour.
            if (lineStrings == null || lineStrings.Count() == 0) { return; }
            info.Groups.Clear();

            // GeometryData - single index group
            var positions = new List<OpenTK.Vector3>();
            var colors = new List<OpenTK.Vector4>();
            var indices = new List<uint>();

            // Sort groups by line width
            var lineWidthGroups = lineStrings.GroupBy(x => GetLineStyle(x.MaterialId).LineWidth).OrderBy(x => x.Key);
            int index = 0;
            foreach (var lineWidthGroup in lineWidthGroups)
            {
                GroupDrawInfo group = new GroupDrawInfo();
                group.StartIndex = indices.Count;
                group.LineStyle = new LineStyleDrawInfo(new LineStyle(lineWidthGroup.Key));
                // Group is already sorted by line width but further divide into chunked by restart index.
                foreach (var lineString in lineWidthGroup)
                {
                    var lineStyle = GetLineStyle(lineString.MaterialId);
                    // The loop runs iterations + 1 times: an open string of 4 nodes yields 4
                    // vertices, and a closed one yields 5, the last wrapping to node 0.
                    int iterations = (lineString.Closed) ? lineString.Nodes.Count() : lineString.Nodes.Count() - 1;
                    for (int i = 0; i <= iterations; i++)
                    {
                        positions.Add(lineString.Nodes.CircularItem(i).ToVector3f());
                        colors.Add(lineStyle.ForeColor.ToVector4f());
                        indices.Add((uint)index);

                        index += 1;
                    }
                    indices.Add(PrimitiveRestartIndex);
                }
                
                group.ElementCount = indices.Count - group.StartIndex;
                info.Groups.Add(group);
            }

            if (LegacyOpenGL)
            {
                InitializeLinesContinuousDisplayList(info, positions, colors, indices);
            }
            else
            {
                // Initialize VBO
                GL.BindVertexArray(info.VertexArrayObjectId);

                // Upload position data to the VBO.
                InitializeBuffer(info, positions.ToArray(), VertexAttribute.Position, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                // Upload color data to the VBO.
                InitializeBuffer(info, colors.ToArray(), VertexAttribute.ForeColor, 4, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                // Upload the index buffer.
                InitializeBuffer(info.IndexBufferId, BufferTarget.ElementArrayBuffer, indices.ToArray(), IndexSize);

                // All done
                GL.BindVertexArray(0);
            }
        }
        /// <summary>
        /// Builds patterned lines as separate segments, grouped by line style so each group has its
        /// own colour and stipple values. Every segment has two vertices, both carrying the
        /// segment's start as PreviousPosition.
        /// </summary>
        private void InitializeLinesPatterned(EntityDrawInfo info, IEnumerable<LineString3> lineStrings)
        {
            if (lineStrings == null || lineStrings.Count() == 0) { return; }
            info.Groups.Clear();

            // GeometryData - single index group
            var positions = new List<OpenTK.Vector3>();
            var positionPreviouses = new List<OpenTK.Vector3>();
            var elementIndices = new List<uint>();

            // Split into chunks by line styles
            var lineStyleGroups = lineStrings.GroupBy(x => GetLineStyle(x.MaterialId));
            foreach (var lineStyleGroup in lineStyleGroups)
            {
                GroupDrawInfo group = new GroupDrawInfo();
                group.StartIndex = elementIndices.Count;
                if (LegacyOpenGL)
                {
                    // Legacy groups need no uniform locations, since the stipple is set through
                    // fixed-function state.
                    group.LineStyle = new LineStyleDrawInfo(lineStyleGroup.Key);
                }
                else
                {
                    group.LineStyle = new LineStyleDrawInfo(lineStyleGroup.Key, info.ShaderProgram.UniformLocations["ForeColor"],
                        info.ShaderProgram.UniformLocations["BackColor"], info.ShaderProgram.UniformLocations["StipplePattern"],
                        info.ShaderProgram.UniformLocations["StipplePatternLength"]);
                }
                foreach (var lineString in lineStyleGroup)
                {
                    // An open string of 4 nodes gives 3 segments (iterations 2, loop 0 to 2); a
                    // closed one gives 4, the last joining node 3 back to node 0. An open string
                    // of one node gives no segment.
                    int iterations = (lineString.Closed) ? lineString.Nodes.Count() - 1 : lineString.Nodes.Count() - 2;
                    for (int i = 0; i <= iterations; i++)
                    {
                        positions.Add(lineString.Nodes.CircularItem(i).ToVector3f());
                        positions.Add(lineString.Nodes.CircularItem(i + 1).ToVector3f());
                        positionPreviouses.Add(lineString.Nodes.CircularItem(i).ToVector3f());
                        positionPreviouses.Add(lineString.Nodes.CircularItem(i).ToVector3f());
                        elementIndices.Add((uint)elementIndices.Count);
                        elementIndices.Add((uint)elementIndices.Count);
                    }
                }
                group.ElementCount = elementIndices.Count - group.StartIndex;
                info.Groups.Add(group);
            }

            if (LegacyOpenGL)
            {
                InitializeLinesPatternedDisplayList(info, positions, elementIndices);
            }
            else
            {
                // Initialize VBO
                GL.BindVertexArray(info.VertexArrayObjectId);

                // Upload position data to the VBO.
                InitializeBuffer(info, positions.ToArray(), VertexAttribute.Position, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                // Upload previous position data to the VBO.
                InitializeBuffer(info, positionPreviouses.ToArray(), VertexAttribute.PreviousPosition, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                // Upload the index buffer.
                InitializeBuffer(info.IndexBufferId, BufferTarget.ElementArrayBuffer, elementIndices.ToArray(), IndexSize);

                // All done
                GL.BindVertexArray(0);
            }
        }
        /// <summary>
        /// Replays each width group as line strips with per-vertex colours, breaking the strip at
        /// each restart index.
        /// </summary>
        private void InitializeLinesContinuousDisplayList(EntityDrawInfo info, List<OpenTK.Vector3> positions, List<OpenTK.Vector4> colors, List<uint> indices)
        {
            // Initialize Display List - continuous
            LinesContinuousDisplayList = GL.GenLists(1);
            GL.NewList(LinesContinuousDisplayList, ListMode.Compile);
            foreach (var group in info.Groups)
            {
                GL.LineWidth((float)group.LineStyle.Style.LineWidth);
                GL.Begin(PrimitiveType.LineStrip);
                for (int i = group.StartIndex; i <= group.StartIndex + group.ElementCount - 1; i++)
                {
                    var index = indices[i];
                    if (index == PrimitiveRestartIndex)
                    {
                        GL.End();
                        GL.Begin(PrimitiveType.LineStrip);
                        continue;
                    }
                    GL.Color4(colors[(int)index]);
                    GL.Vertex3(positions[(int)index]);
                }
                GL.End();
            }
            GL.EndList();
        }
        /// <summary>
        /// Compiles patterned lines with fixed-function stipple: for each group the fore colour,
        /// width and stipple are set, and the segments are emitted as GL lines.
        /// </summary>
        private void InitializeLinesPatternedDisplayList(EntityDrawInfo info, List<OpenTK.Vector3> nodes, List<uint> indices)
        {
            // Initialize Display List - patterned
            LinesPatternedDisplayList = GL.GenLists(1);
            GL.NewList(LinesPatternedDisplayList, ListMode.Compile);
            GL.Enable(EnableCap.LineStipple);
            foreach (var group in info.Groups)
            {
                GL.Color4(group.LineStyle.Style.ForeColor.ToColor4f());
                GL.LineWidth((float)group.LineStyle.Style.LineWidth);
                // The stipple repeat factor is the pattern length divided by 16 and rounded, since
                // a legacy stipple pattern has 16 bits; a length of 48 gives factor 3.
                GL.LineStipple((int)Math.Round(((double)group.LineStyle.Style.LinePatternLength) / 16), group.LineStyle.Style.LegacyStipplePattern);
                GL.Begin(PrimitiveType.Lines);
                for (int i = group.StartIndex; i <= group.StartIndex + group.ElementCount - 1; i++)
                {
                    var index = indices[i];
                    if (index == PrimitiveRestartIndex)
                    {
                        GL.End();
                        GL.Begin(PrimitiveType.LineStrip);
                        continue;
                    }
                    GL.Vertex3(nodes[(int)index]);
                }
                GL.End();
            }
            GL.Disable(EnableCap.LineStipple);
            GL.EndList();
        }
        /// <summary>
        /// Wraps line drawing with primitive restart, so restart indices split the strips.
        /// </summary>
        private void DrawLines(EntityDrawInfo info)
        {
            if (info == null) { return; }
            if (!info.IsValid) { return; }
            EnableLineSettingsOpenGL();
            DrawInfo(info);
            DisableLineSettingsOpenGL();
        }
        private void EnableLineSettingsOpenGL()
        {
            if (LegacyOpenGL)
                return;

            // The restart value must match the marker written into the index lists.
            GL.Enable(EnableCap.PrimitiveRestart);
            GL.PrimitiveRestartIndex(PrimitiveRestartIndex);
        }
        private void DisableLineSettingsOpenGL()
        {
            if (LegacyOpenGL)
                return;

            GL.Disable(EnableCap.PrimitiveRestart);
        }
        /// <summary>
        /// Returns the registered line style for id, or the default style for a null or unknown id.
        /// </summary>
        private LineStyle GetLineStyle(string id)
        {
            LineStyle result = null;
            if (id == null || !LineStyles.TryGetValue(id, out result))
            {
                result = DefaultLineStyle;
            }
            return result;
        }

        // Text
        void InitializeText(EntityDrawInfo info, IEnumerable<TextCell> textCells)
        {
            // Builds text per text style. For each style a font atlas holding only the characters
            // used by that style's cells is created and uploaded, then every glyph becomes a
            // textured quad. Glyph positions are computed here, so any text change needs a
            // rebuild.
            if (textCells == null || textCells.Count() == 0) { return; }
            bool signedDistanceFieldEnabled = false;
            info.Groups.Clear();

            // GeometryData - multiple index groups.  group breaks apply to text style.
            var nodes = new List<OpenTK.Vector3>();
            var textureNodes = new List<OpenTK.Vector3>();
            var basePositions = new List<OpenTK.Vector3>();
            var indices = new List<uint>();

            // Sort groups by text style
            var styleGroups = textCells.GroupBy(x => GetTextStyle(x.TextStyleId));
            Bitmap bmp = null;
            foreach (var styleGroup in styleGroups)
            {
                // Create drawing group.
                var style = styleGroup.Key;
                GroupDrawInfo group = new GroupDrawInfo();
                if (LegacyOpenGL)
                {
                    group.TextStyle = new TextStyleDrawInfo(style);
                }
                else
                {
                    // Modern groups keep the text colour and billboard flag uniform locations for
                    // SetTextStyle.
                    group.TextStyle = new TextStyleDrawInfo(style, info.ShaderProgram.UniformLocations["TextColor"],
                        info.ShaderProgram.UniformLocations["BillboardModeEnabled"]);
                }
                // temporarily abuse surface styles to draw text.
                group.SurfaceStyle = new SurfaceStyleDrawInfo(new SurfaceStyle(new TextureOptions(), -1));

                // Create font info and textures.
                var fontTextureOptions = new FontTextureOptions(GetUniqueCharacters(styleGroup), TextTextureSize, TextGlyphSize, 1, 1, true, !LegacyOpenGL);
                // The atlas options combine the unique characters of this group with the atlas
                // edge length and the glyph size; FontInfo renders them into the pages listed in
                // its Textures.
                FontInfo fontInfo = new FontInfo(style.Font, fontTextureOptions);

                //Compute center line
                var heightMultiplier = style.Font.Size / fontInfo.TypeFace.Height;
                // The baseline and the rest of the height are scaled from typeface units to the
                // font size: with size 12, typeface height 2048 and baseline 1638, the baseline
                // becomes about 9.6 and the remainder about 2.4.
                double baseline = fontInfo.TypeFace.Baseline;
                double residualHeight = fontInfo.TypeFace.Height - baseline;
                baseline = baseline * heightMultiplier;
                residualHeight = residualHeight * heightMultiplier;

                // Create textures
                for (int page = 0; page <= fontInfo.Textures.Count - 1; page++)
                {
                    if (signedDistanceFieldEnabled)
                    {
                        int spread = 3;
                        int downSampleFactor = 1;
                        var sdfc = new SignedDistanceFieldCreator(spread, downSampleFactor);
                    }
                    else
                    {
                        bmp = fontInfo.Textures[page];
                    }
                    var textName = (fontInfo.Options.CharacterSet.Length > 20) ? fontInfo.Options.CharacterSet.Length.ToString() : fontInfo.Options.CharacterSet;
                    var name = string.Format("Font, {1} {2} {3}, Characters({4}), Texture {0}.png", page, style.Font.Name, TextGlyphSize, style.Font.Style.ToString(), textName);
                    // Each atlas page becomes a texture, uploaded without flipping. Its id is kept
                    // in the group's surface style, where DeleteTextures finds it at the next
                    // rebuild.
                    var textureId = LoadTexture(bmp, false);
                    // Page n is bound to the sampler uniform named TextureN in the text program.
                    var variableName = string.Format("Texture{0}", page);
                    if (LegacyOpenGL)
                    {
                        group.SurfaceStyle.Textures.Add(new TextureDrawInfo(textureId));
                    }
                    else
                    {
                        group.SurfaceStyle.Textures.Add(new TextureDrawInfo(textureId, info.ShaderProgram.UniformLocations[variableName]));
                    }
                }

                // Iterate character quads
                group.StartIndex = indices.Count;
                // All cells of the style share the group's contiguous index range.
                foreach (var textCell in styleGroup)
                {
                    // Create glyph info.
                    FontGlyphString glyphString = fontInfo.Print(textCell.Text);
                    var basePosition = textCell.AnchorPosition.ToVector3f();

                    // Position glyphs and compute bounding box.
                    Transform3 totalTransform;
                    // Billboard text on the modern path is laid out with the 2D transform; all
                    // other text is placed in 3D. Both receive the font size, the text width as
                    // advance length times font size, and the baseline split.
                    if (style.Mode == TextMode.Billboard && !LegacyOpenGL)
                    {
                        totalTransform = textCell.CalculateTotalTransform2D(style.Font.Size, glyphString.TextAdvance.Length * style.Font.Size, baseline, residualHeight);
                    }
                    else
                    {
                        totalTransform = textCell.CalculateTotalTransform3D(style.Font.Size, glyphString.TextAdvance.Length * style.Font.Size, baseline, residualHeight);
                    }
                    glyphString = glyphString.Transform(totalTransform);
                    // Billboard text contributes only its anchor point to the extents, since its
                    // orientation follows the camera; other text contributes its full glyph box.
                    if (style.Mode == TextMode.Billboard && !LegacyOpenGL)
                    {
                        TextCellBoundingBoxes.Add(new AxisAlignedBoundingBox3(textCell.AnchorPosition));
                    }
                    else
                    {
                        TextCellBoundingBoxes.Add(glyphString.BoundingBox);
                    }
                    // draw the quads
                    foreach (var glyph in glyphString.Glyphs)
                    {
                        // Atlas coordinates and page for this character, looked up in the atlas
                        // built above.
                        var glyphTextureInfo = fontInfo.GlyphTextureInfo[glyph.Glyph.Character];

                        int startIndex = nodes.Count;
                        // Four vertices per glyph, each carrying the cell anchor as its base
                        // position.
                        for (int i = 0; i <= 3; i++)
                        {
                            nodes.Add(glyph.Quad.Nodes[i].ToVector3f());
                            basePositions.Add(basePosition);
                            if (signedDistanceFieldEnabled)
                            {
                                switch (i)
                                {
                                    case 0:
                                        textureNodes.Add(new Vector3(0, 0, glyphTextureInfo.TexturePage).ToVector3f());
                                        break;
                                    case 1:
                                        textureNodes.Add(new Vector3(0, 1, glyphTextureInfo.TexturePage).ToVector3f());
                                        break;
                                    case 2:
                                        textureNodes.Add(new Vector3(1, 1, glyphTextureInfo.TexturePage).ToVector3f());
                                        break;
                                    case 3:
                                        textureNodes.Add(new Vector3(1, 0, glyphTextureInfo.TexturePage).ToVector3f());
                                        break;
                                }
                            }
                            else
                            {
                                // Texture coordinates are the glyph's atlas coordinates, with the
                                // page number as the third component.
                                textureNodes.Add(new Vector3(glyphTextureInfo.TextureCoordinates[i], glyphTextureInfo.TexturePage).ToVector3f());
                            }
                        }
                        // Two triangles per glyph quad, 0-1-2 and 2-3-0 relative to the first
                        // vertex.
                        indices.Add((uint)(startIndex));
                        indices.Add((uint)(startIndex + 1));
                        indices.Add((uint)(startIndex + 2));
                        indices.Add((uint)(startIndex + 2));
                        indices.Add((uint)(startIndex + 3));
                        indices.Add((uint)(startIndex));
                    }
                }
                group.ElementCount = indices.Count - group.StartIndex;
                info.Groups.Add(group);
            }
            // Modern text uploads three-component texture coordinates; the legacy list uses only
            // the first two.
            if (LegacyOpenGL)
            {
                InitializeTextDisplayList(info, nodes, textureNodes, indices);
            }
            else
            {
                // Initializer VBO
                GL.BindVertexArray(info.VertexArrayObjectId);

                // Upload position data to the VBO.
                InitializeBuffer(info, nodes.ToArray(), VertexAttribute.Position, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                // Upload texture coordinate data to the VBO.
                InitializeBuffer(info, textureNodes.ToArray(), VertexAttribute.Texture, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                // Upload base position data to the VBO.
                InitializeBuffer(info, basePositions.ToArray(), VertexAttribute.BasePosition, 3, VertexAttribPointerType.Float, BufferTarget.ArrayBuffer);
                // Upload the index buffer.
                InitializeBuffer(info.IndexBufferId, BufferTarget.ElementArrayBuffer, indices.ToArray(), IndexSize);

                // All done
                GL.BindVertexArray(0);
            }
            // Text extents are only known after layout, so the cached box is dropped here.
            ClearBoundingBox();
        }
        /// <summary>
        /// Compiles text into a legacy list. For each group the text colour is set, the atlas
        /// texture bound with clamped, linear sampling, culling chosen by mode, and the glyph
        /// triangles emitted. Modes other than SingleSided are drawn without culling.
        /// </summary>
        private void InitializeTextDisplayList(EntityDrawInfo info, List<OpenTK.Vector3> nodes, List<OpenTK.Vector3> textureNodes, List<uint> indices)
        {
            // Create display list
            TextDisplayList = GL.GenLists(1);
            GL.NewList(TextDisplayList, ListMode.Compile);
            GL.Enable(EnableCap.Texture2D);
            foreach (var group in info.Groups)
            {
                GL.Color4(group.TextStyle.Style.Color.ToColor4f());
                GL.BindTexture(TextureTarget.Texture2D, group.SurfaceStyle.Textures.First().TextureId);
                GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureWrapS, (int)TextureWrapMode.Clamp);
                GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureWrapT, (int)TextureWrapMode.Clamp);
                GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMagFilter, (int)TextureMagFilter.Linear);
                GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMinFilter, (int)TextureMinFilter.Linear);
                if (group.TextStyle.Style.Mode == TextMode.SingleSided)
                {
                    
                    GL.Enable(EnableCap.CullFace);
                    GL.CullFace(CullFaceMode.Back);
                }
                else
                {
                    GL.Disable(EnableCap.CullFace);
                }
                GL.Begin(PrimitiveType.Triangles);
                for (int i = group.StartIndex; i <= group.StartIndex + group.ElementCount - 1; i++)
                {
                    int index = (int)indices[i];
                    GL.TexCoord2(textureNodes[index].Xy);
                    GL.Vertex3(nodes[index]);
                }
                GL.End();
            }
            GL.BindTexture(TextureTarget.Texture2D, 0);
            GL.Disable(EnableCap.Texture2D);
            GL.EndList();
        }
        /// <summary>
        /// Collects each distinct character across the cells: "10.5" and "1.25" give the five
        /// characters 1, 0, the dot, 5 and 2. The order follows HashSet enumeration, which is not
        /// defined.
        /// </summary>
        private string GetUniqueCharacters(IEnumerable<TextCell> cells)
        {
            var chars = new HashSet<char>();
            foreach (var cell in cells)
            {
                var text = cell.Text;
                for (int i = 0; i < text.Length; i++)
                {
                    char c = text[i];
                    chars.Add(c);
                }
            }
            return new string(chars.ToArray());
        }
        /// <summary>
        /// Draws the text info between the default text state and its reset.
        /// </summary>
        void DrawText(EntityDrawInfo info)
        {
            if (info == null) { return; }
            if (!info.IsValid) { return; }
            EnableTextSettingsOpenGL();
            DrawInfo(info);
            DisableTextSettingsOpenGL();
        }
        /// <summary>
        /// Front faces filled and back faces culled; SetTextStyle may then change the culling per
        /// group.
        /// </summary>
        private void EnableTextSettingsOpenGL()
        {
            GL.PolygonMode(MaterialFace.Front, PolygonMode.Fill);
            GL.Enable(EnableCap.CullFace);
            GL.CullFace(CullFaceMode.Back);
        }
        /// <summary>
        /// Also switches off polygon offset fill, which a text group's surface style may have
        /// enabled through SetSurfaceStyle.
        /// </summary>
        private void DisableTextSettingsOpenGL()
        {
            GL.Disable(EnableCap.CullFace);
            GL.Disable(EnableCap.PolygonOffsetFill);
        }
        /// <summary>
        /// Returns the registered text style for id, or the default style for a null or unknown id.
        /// </summary>
        private TextStyle GetTextStyle(string id) 
        {
            if (id == null)
            {
                return DefaultTextStyle;
            }
            if (TextStyles.TryGetValue(id, out TextStyle result))
            {
                return result;
            }
            return DefaultTextStyle;
        }

        // OpenGL Utilities
        private void InitializeBuffer<T>(int bufferId, BufferTarget buffer, T[] data, int dataElementSize) where T : struct
        {
            // Uploads an index array to the given buffer: 600 indices of 4 bytes need 2400 bytes.
            int requiredSizeInBytes = data.Length * dataElementSize;
            GL.BindBuffer(buffer, bufferId);
            BufferData(data, requiredSizeInBytes, buffer);
            // Unbind when done
            GL.BindBuffer(buffer, 0);
        }
        /// <summary>
        /// Reallocates the bound buffer only when the data is larger than its current store, then
        /// checks the new size and throws InvalidOperationException if GL did not allocate exactly
        /// that many bytes. Data of equal or smaller size overwrites the start of the existing
        /// store through BufferSubData.
        /// </summary>
        private static void BufferData<T>(T[] data, int dataSize, BufferTarget buffer) where T : struct
        {
            int bufferSizeInBytes;
            GL.GetBufferParameter(buffer, BufferParameterName.BufferSize, out bufferSizeInBytes);
            if (dataSize > bufferSizeInBytes)
            {
                // Reallocate data store
                GL.BufferData(buffer, (IntPtr)dataSize, data, BufferUsageHint.StaticDraw);
                // Check worked
                GL.GetBufferParameter(buffer, BufferParameterName.BufferSize, out bufferSizeInBytes);
                if (bufferSizeInBytes != dataSize)
                {
                    throw new InvalidOperationException("OpenGL data array not uploaded to buffer correctly.");
                }
            }
            else
            {
                // Bytes after dataSize keep their old contents; draws read only the index ranges
                // of the new groups.
                GL.BufferSubData(buffer, (IntPtr)0, (IntPtr)(dataSize), data);
            }
        }
        /// <summary>
        /// Uploads one vertex attribute and records its layout in the currently bound vertex array:
        /// 100 Vector3 values of 3 floats take 1200 bytes. The attribute's enum value serves as the
        /// attribute location.
        /// </summary>
        private void InitializeBuffer<T>(EntityDrawInfo info, T[] data, VertexAttribute attributeId, int elementsPerAttribute, VertexAttribPointerType dataType, BufferTarget buffer) where T : struct
        {
            int requiredSizeInBytes = data.Length * elementsPerAttribute * GetElementSize(dataType);
            GL.BindBuffer(buffer, info.VertexBufferIds[attributeId]);
            BufferData(data, requiredSizeInBytes, buffer);
            // Attach the buffers attributes.
            GL.VertexAttribPointer((int)attributeId, elementsPerAttribute, dataType, false, 0, 0);
            // Setting the pointer and enabling the array while the vertex array is bound stores
            // both in it, so unbinding the array buffer afterwards does not disturb them.
            GL.EnableVertexAttribArray((int)attributeId);

            // Unbind when done
            GL.BindBuffer(buffer, 0);
        }
        /// <summary>
        /// Byte size of one component of the given type; any other type throws ArgumentException.
        /// </summary>
        private int GetElementSize(VertexAttribPointerType dataType)
        {
            switch (dataType)
            {
                case VertexAttribPointerType.Byte:
                    return 1;
                case VertexAttribPointerType.UnsignedByte:
                    return 1;
                case VertexAttribPointerType.Short:
                    return 2;
                case VertexAttribPointerType.UnsignedShort:
                    return 2;
                case VertexAttribPointerType.Int:
                    return 4;
                case VertexAttribPointerType.UnsignedInt:
                    return 4;
                case VertexAttribPointerType.Float:
                    return 4;
                case VertexAttribPointerType.Double:
                    return 8;
                case VertexAttribPointerType.HalfFloat:
                    return 2;
                default:
                    throw new ArgumentException("Invalid data type.");
            }
        }
        /// <summary>
        /// Loads a bitmap from a file and uploads it as a 2D texture, returning the GL id.
        /// </summary>
        public int LoadTexture(string filepath, bool flipY)
        {
            var bmp = new Bitmap(filepath);
            return LoadTexture(bmp, flipY);
        }
        /// <summary>
        /// Uploads the bitmap as an RGBA 2D texture, unbinds it and returns its id. Flipping
        /// modifies the caller's bitmap in place.
        /// </summary>
        public int LoadTexture(Bitmap image, bool flipY)
        {
            if (flipY)
            {
                image.RotateFlip(RotateFlipType.RotateNoneFlipY);
            }
            // Locking as 32bpp ARGB gives the bytes in B, G, R, A order in memory, which is why
            // the upload format is Bgra.
            BitmapData data = image.LockBits(new System.Drawing.Rectangle(0, 0, image.Width, image.Height), ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            int id = GL.GenTexture();
            if (LegacyOpenGL)
            {
                GL.BindTexture(TextureTarget.Texture2D, id);
            }
            else
            {
                // In the modern path unit 0 is made active before binding, so the binding change
                // happens on that unit.
                GL.ActiveTexture(TextureUnit.Texture0);
                GL.BindTexture(TextureTarget.Texture2D, id);
            }
            GL.TexImage2D(TextureTarget.Texture2D, 0, PixelInternalFormat.Rgba, data.Width, data.Height, 0, OpenTK.Graphics.OpenGL.PixelFormat.Bgra, PixelType.UnsignedByte, data.Scan0);
            GL.BindTexture(TextureTarget.Texture2D, 0);
            image.UnlockBits(data);
            return id;
        }
        private int LoadTexture(Bitmap[] images, bool flipY)
        {
            BitmapData[] data = new BitmapData[images.Length + 1];
            for (int i = 0; i <= images.Length - 1; i++)
            {
                if (flipY)
                {
                    images[i].RotateFlip(RotateFlipType.RotateNoneFlipY);
                }
                data[i] = images[i].LockBits(new System.Drawing.Rectangle(0, 0, images[i].Width, images[i].Height), ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            }
            int id = GL.GenTexture();
            GL.BindTexture(TextureTarget.Texture2DArray, id);
            GL.TexImage3D(TextureTarget.Texture2DArray, 0, PixelInternalFormat.Rgba, data[0].Width, data[0].Height, data.Length, 0, OpenTK.Graphics.OpenGL.PixelFormat.Bgra, PixelType.UnsignedByte, data[0].Scan0);
            GL.BindTexture(TextureTarget.Texture2D, 0);
            for (int i = 0; i <= images.Length - 1; i++)
            {
                images[i].UnlockBits(data[i]);
            }
            return id;
        }

        // Bounding Box
        public AxisAlignedBoundingBox3 BoundingBox
        {
            // Returns the cached extents when present. Otherwise it runs Initialize and caches the
            // computed box only when that call performed a rebuild; when it did not, the box is
            // computed for this read alone.
            get
            {
                if (_BoundingBox == null)
                {
                    if (Initialize())
                    {
                        _BoundingBox = CalculateBoundingBox();
                    }
                    else
                    {
                        return CalculateBoundingBox();
                    }
                }
                return _BoundingBox;
            }
        }
        /// <summary>
        /// Box around every node from Nodes, which includes the text boxes and the child renderers.
        /// </summary>
        private AxisAlignedBoundingBox3 CalculateBoundingBox()
        {
            return new AxisAlignedBoundingBox3(Nodes());
        }
        /// <summary>
        /// The cached box and its outline renderer are always cleared together.
        /// </summary>
        private void ClearBoundingBox()
        {
            _BoundingBox = null;
            BoundingBoxRenderer = null;
        }
        /// <summary>
        /// When set, each draw pass ends with the bounding box outline.
        /// </summary>
        public bool BoundingBoxVisible { get; set; }
        /// <summary>
        /// Creates the outline child on first use: each face of the box geometry becomes a closed
        /// line string in BoundingBoxStyle, drawn with the last stored camera values. The child is
        /// kept outside Renderers, so its lines never feed back into Nodes or the box.
        /// </summary>
        private void DrawBoundingBox()
        {
            if (BoundingBoxRenderer == null)
            {
                // This renderer is passed as parent, so the child resolves its settings from here.
                BoundingBoxRenderer = new Renderer(string.Format("{0} {1}", this.Name, "Bounding Box"), this);
                string styleId = "BoundingBox";
                var properBoundaryC = BoundingBox.Geometry().Surfaces.Select(x => new LineString3(x.Boundary.Nodes, styleId, true));
                BoundingBoxRenderer.AddLines(properBoundaryC);
                BoundingBoxRenderer.AddLineStyle(styleId, BoundingBoxStyle);
            }
            BoundingBoxRenderer.Draw(ModelViewProjection, Viewport, Viewpoint);
        }
        /// <summary>
        /// Assigning a new style takes effect when the outline child is next created, after the box
        /// has been cleared.
        /// </summary>
        public LineStyle BoundingBoxStyle { get; set; } = new LineStyle(new Color4(1.0, 0.5, 0.0, 1.0), new Color4(1, 1, 1, 0), 2.0, LinePattern.None);

        // Nodes
        public List<IAxisAlignedBoundingBox3> AdditionalBoundingBoxes { get; set; } = new List<IAxisAlignedBoundingBox3>();
        /// <summary>
        /// One box per text cell, filled by InitializeText and emptied by ResetGeometry.
        /// </summary>
        private List<IAxisAlignedBoundingBox3> TextCellBoundingBoxes = new List<IAxisAlignedBoundingBox3>();
        /// <summary>
        /// Gathers surface and line nodes, the nodes of the text boxes and of
        /// AdditionalBoundingBoxes, and the nodes of child renderers recursively into one set, so
        /// duplicate points count once. Changing AdditionalBoundingBoxes does not clear the cached
        /// box.
        /// </summary>
        public HashSet<Vector3> Nodes()
        {
            var surfaces = Surfaces.SelectManyIgnoreNullsValrefen(s => s.Nodes());
            var lineStrings = LineStrings.SelectManyIgnoreNullsValrefen(l => l.Nodes);
            var textcells = TextCellBoundingBoxes.SelectManyIgnoreNullsValrefen(box => box.BoundingBox.Nodes());
            var additionals = AdditionalBoundingBoxes.SelectManyIgnoreNullsValrefen(box => box.BoundingBox.Nodes());
            var renderers = Renderers.SelectManyIgnoreNullsValrefen(r => r.Nodes());
            return new HashSet<Vector3>(surfaces.Concat(lineStrings).Concat(textcells).Concat(additionals).Concat(renderers).ToList());
        }

        // Helios
        public int HeliosDisplayList { get; set; }
        /// <summary>
        /// Like HeliosDisplayList, supplied from outside and deleted by CleanUpResources; within
        /// Draw it is used only by the legacy path, after the main list and only when
        /// HeliosOverlayEnabled is set.
        /// </summary>
        public int HeliosOverlayDisplayList { get; set; }
        public bool HeliosOverlayEnabled { get; set; }
        public bool HeliosPolygonOffsetEnabled { get; set; }
        /// <summary>
        /// Default 2, giving PolygonOffset(2, 2) when the Helios offset is enabled.
        /// </summary>
        public double HeliosUnderlayFactor { get; set; } = 1.0 * 2;
        /// <summary>
        /// Draws the Helios list in black, followed by the overlay list when enabled, wrapped in a
        /// polygon offset when HeliosPolygonOffsetEnabled is set. Nothing happens without a main
        /// list.
        /// </summary>
        public void DrawHeliosEnvironment()
        {
            if (HeliosDisplayList <= 0) { return; }

            if (HeliosPolygonOffsetEnabled)
            {
                GL.Enable(EnableCap.PolygonOffsetFill);
                GL.PolygonOffset(1.0f * (float)HeliosUnderlayFactor, 1.0f * (float)HeliosUnderlayFactor);
            }

            GL.Color4(0, 0, 0, 1);
            GL.LineWidth(1.0f);
            GL.LineWidth(0.0f);
            CallList(HeliosDisplayList);
            if (HeliosOverlayEnabled)
            {
                CallList(HeliosOverlayDisplayList);
            }

            if (HeliosPolygonOffsetEnabled)
            {
                GL.Disable(EnableCap.PolygonOffsetFill);
            }
        }

        // Clean Up
        private bool DisposedValue = false;

        /// <summary>
        /// Runs DisposeRenderer at most once; GL objects are released only through
        /// CleanUpResources.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!DisposedValue)
            {
                DisposeRenderer();
            }

            DisposedValue = true;
        }
        /// <summary>
        /// The finalizer calls Dispose(false), which makes no GL call either.
        /// </summary>
        ~Renderer()
        {
            Dispose(false);
        }
        /// <summary>
        /// Suppressing finalization after an explicit Dispose avoids a second pass through
        /// Dispose(false).
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        void DisposeRenderer()
        {
        }
        /// <summary>
        /// Deletes this renderer's buffers, textures and display lists, then those of its children.
        /// Any exception is logged rather than thrown, and it also skips the remaining steps and
        /// children.
        /// </summary>
        public void CleanUpResources()
        {
            try
            {
                DeleteBuffers();
                DeleteTextures();
                DeleteDisplayLists();
                foreach (var renderer in Renderers.EmptyIfNullValrefen())
                {
                    renderer.CleanUpResources();
                }
            }
            catch (Exception ex)
            {
                ex.Log(ExceptionMode.Log, "Could not clean up renderer resources.");
            }
        }
        /// <summary>
        /// Frees the index buffer and every vertex buffer of each draw info.
        /// </summary>
        void DeleteBuffers()
        {
            foreach (var info in DrawInfoList.EmptyIfNullValrefen())
            {
                DeleteBuffers(info);
            }
        }
        void DeleteBuffers(EntityDrawInfo drawInfo)
        {
            if (drawInfo == null) { return; }
            DeleteBuffer(drawInfo.IndexBufferId);
            foreach (var buffer in drawInfo.VertexBufferIds.Values)
            {
                DeleteBuffer(buffer);
            }
        }
        /// <summary>
        /// Only positive ids are deleted.
        /// </summary>
        void DeleteBuffer(int id)
        {
            if (id > 0)
            {
                GL.DeleteBuffer(id);
            }
        }
        void DeleteTextures()
        {
            foreach (var info in DrawInfoList.EmptyIfNullValrefen())
            {
                DeleteTextures(info);
            }
        }
        /// <summary>
        /// Deletes every texture id held by the groups' surface styles.
        /// </summary>
        void DeleteTextures(EntityDrawInfo drawInfo)
        {
            if (drawInfo == null) { return; }
            foreach (var group in drawInfo.Groups)
            {
                if (group.SurfaceStyle == null) { continue; }
                foreach (var texture in group.SurfaceStyle.Textures)
                {
                    DeleteTexture(texture.TextureId);
                }
            }
        }
        void DeleteTexture(int id)
        {
            if (id > 0)
            {
                GL.DeleteTexture(id);
            }
        }
        /// <summary>
        /// Deletes all eight lists, the Helios ones included, when at least one exists.
        /// </summary>
        void DeleteDisplayLists()
        {            
            if (!ValidDisplayLists) { return; }
            DeleteDisplayList(SurfaceFillsDisplayList);
            DeleteDisplayList(SurfaceTexturesDisplayList);
            DeleteDisplayList(SurfaceEdgesDisplayList);
            DeleteDisplayList(LinesContinuousDisplayList);
            DeleteDisplayList(LinesPatternedDisplayList);
            DeleteDisplayList(TextDisplayList);
            DeleteDisplayList(HeliosDisplayList);
            DeleteDisplayList(HeliosOverlayDisplayList);
        }
        void DeleteDisplayList(int id)
        {
            if (id > 0)
            {
                GL.DeleteLists(id, 1);
            }
        }
    }
}
