/*
 * Turns calculation-point definitions, their series and the series' results into calls on a
 * Renderer: definition geometry, calc points with measurement directions, colored spatial-map
 * surfaces, isolines with value labels, and observer markers. The group-level Draw overloads
 * narrow a ResultGroup to the results that match each series and pass the Metrics and Layers
 * filters. They then hand each match to the per-result Draw, which updates Style from the series'
 * display style before calling the calc-point, contour and observer drawers. Contours come from a
 * spatial map built from the result, and from isolines cut from that map at each color-map value.
 * Isolines are kept per result in a static cache shared by every instance. Style and Transform are
 * read by all drawing steps, so Style changes made by one Draw call carry into later calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;

using System.Collections.Immutable;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;

namespace Valrefen.Graphics.OpenGL;

/// <summary>
/// Holds mutable drawing state set through constructors or properties. Renderer and Style must be
/// set before any Draw call, because drawing dereferences both and the parameterless constructor
/// leaves them null.
/// </summary>
[SupportedOSPlatform("windows")]
public class CalcPointsAndContoursRenderer
{
    /// <summary>
    /// Applied to positions, directions and definition geometry before they reach the Renderer.
    /// </summary>
    public Transform3 Transform { get; set; } = Transform3.Identity;
    /// <summary>
    /// Passed to SpatialMapCreator.CreateSpatialMap when a result has no cached spatial map.
    /// </summary>
    public int TriangulationLevel { get; set; } = 4;

    public CalcPointsAndContoursRenderer()
    {
    }
    /// <summary>
    /// A limit of 0 means no thinning, so DrawCalcPoints then uses an increment of 1.
    /// </summary>
    public CalcPointsAndContoursRenderer(Renderer renderer, CalcPointsDisplayStyle style) : this(renderer, style, 0)
    {
    }
    /// <summary>
    /// Chains through the two-argument constructor, so the per-series limit is also 0 here; Metrics
    /// is set afterwards.
    /// </summary>
    public CalcPointsAndContoursRenderer(Renderer renderer, CalcPointsDisplayStyle style, Metric metric) : this(renderer, style)
    {
        this.Metrics = metric;
    }
    public CalcPointsAndContoursRenderer(Renderer renderer, CalcPointsDisplayStyle style, int maximumCalcPointsToDisplayPerDefinition)
    {
        this.Renderer = renderer;
        this.Style = style;
        this.MaximumCalcPointsToDisplayPerSeries = maximumCalcPointsToDisplayPerDefinition;
    }

    public Renderer Renderer { get; set; }
    public CalcPointsDisplayStyle Style { get; set; }
    /// <summary>
    /// Values of zero or less disable thinning; a positive value is a target count that
    /// DrawCalcPoints turns into a step size.
    /// </summary>
    public int MaximumCalcPointsToDisplayPerSeries { get; set; }

    /// <summary>
    /// When null or empty, results from all layers are drawn; otherwise only results whose LayerId
    /// is in the set are drawn.
    /// </summary>
    public HashSet<string> Layers { get; set; }
    /// <summary>
    /// Serves both as a result filter and, in DrawCalcPoints, as the choice of how measurement
    /// directions are built. The default value lets every result through the filter.
    /// </summary>
    public Metric Metrics { get; set; }

    /// <summary>
    /// Appended last to the style id when not null, so the same definition and series can yield
    /// different style ids.
    /// </summary>
    public string CalcPointsDisplayStyleIdSuffix { get; set; }

    /// <summary>
    /// These convenience overloads use an empty ResultGroup with drawNullResults true. As a result,
    /// calc points are drawn without values, contours are skipped and observers are still drawn.
    /// </summary>
    public void Draw(Definition definition, SeriesGroup series)
    {
        this.Draw(definition, series, new ResultGroup(), true);
    }
    public void Draw(DefinitionGroup definitions, SeriesGroup series)
    {
        this.Draw(definitions, series, new ResultGroup(), true);
    }
    public void Draw(Definition definition, SeriesGroup series, ResultGroup results, bool drawNullResults)
    {
        this.Draw(new DefinitionGroup([definition]), series, results, drawNullResults);
    }
    /// <summary>
    /// Draws geometry first, once per distinct definition Id referenced by the series, dropping
    /// series whose definition is not found. It then draws every series against its definition; a
    /// missing definition makes the per-series Draw return early.
    /// </summary>
    public void Draw(DefinitionGroup definitions, SeriesGroup series, ResultGroup results, bool drawNullResults)
    {
        foreach (var d in series.Series.Select(s => definitions.FindDefinition(s.DefinitionId)).WhereNotNullValrefen().DistinctBy(d => d.Id))
        {
            this.DrawCalcPointsDefinitionGeometry(d);
        }
        foreach (var s in series.Series)
        {
            this.Draw(definitions.FindDefinition(s.DefinitionId), s, results, drawNullResults);
        }
    }
    void Draw(Definition definition, Series series, ResultGroup results, bool drawNullResults)
    {
        if (definition == null) { return; }
        if (series == null) { return; }
        // A result is kept when its definition and series ids match, with null treated as an empty
        // string. It must also pass the Metrics filter (an Illuminance result also passes when
        // Metrics includes CylindricalIlluminance) and the Layers filter.
        var rs = results == null ? null : results.Results
            .Where(r => (r.DefinitionId ?? "") == (definition.Id ?? ""))
            .Where(r => (r.SeriesId ?? "") == (series.Id ?? ""))
            .Where(r => this.Metrics == default || (
            this.Metrics.HasFlag(r.Metric) ||
            (this.Metrics.HasFlag(Metric.CylindricalIlluminance) && r.Metric == Metric.Illuminance))
            )
            .Where(r => this.Layers.IsNullOrEmptyValrefen() || this.Layers.Contains(r.LayerId))
            ;
        // A null ResultGroup, or no matching result, falls back to one draw with a null result
        // when drawNullResults is true.
        if (rs.IsNullOrEmptyValrefen())
        {
            if (drawNullResults)
            {
                this.Draw(definition, series, null);
            }
        }
        else
        {
            foreach (var result in rs)
            {
                this.Draw(definition, series, result);
            }
        }
    }

    public void Draw(Definition definition, Series series, SeriesResult result)
    {
        if (definition == null) { return; }
        if (series == null) { return; }
        // Joins the non-null parts with |. For example, name Grid, id A1, series S1 and no suffix
        // give Grid|A1|S1.
        var styleId = string.Join("|", new[] { definition.Name, definition.Id, series.Id, this.CalcPointsDisplayStyleIdSuffix }.WhereNotNullValrefen());
        // Only the font size and the transform come from the series' own display style; every
        // other text setting is kept from this.Style.
        var ds = definition.CalcPointsDisplayStyle(series.Id);
        var pointSize = ds.TextStyle.Font.Size;
        var f = this.Style.TextStyle.Font.WithSize(pointSize);
        var ts = this.Style.TextStyle.WithFont(f);
        var t = ds.Transform;
        //// WARNING: Be sure not to overwrite the object with anything less specific than a CalcPointsDisplayStyle.
        //// Otherwise, the object data will be lost.
        this.Style = this.Style.WithTextStyle(ts).WithTransform(t);

        // The updated Style stays on the instance, so later series start from it. The calc-point
        // and contour switches checked here are read from this.Style.
        if (this.Style.CalcPointsEnabled)
        {
            this.DrawCalcPoints(series, result, styleId);
        }
        if (this.Style.ContoursEnabled)
        {
            this.DrawContours(definition, series, result);
        }
        // Observers are drawn for every series, whatever the enable switches say.
        foreach (var o in series.Observers)
        {
            this.DrawObserver(o, definition);
        }
    }
    void DrawCalcPoints(Series series, SeriesResult result, string styleId)
    {
        this.DrawCalcPoints(series, result, styleId, this.Metrics);
    }
    /// <summary>
    /// Thinning step: 1000 points with a limit of 300 give round(3.33) = 3, so every third point is
    /// drawn. 100 points with the same limit round to 0, which is clamped to 1.
    /// </summary>
    void DrawCalcPoints(Series series, SeriesResult result, string styleId, Metric singleMetric)
    {
        //// Only display a statistical subset of the calcPoints.
        var increment = (this.MaximumCalcPointsToDisplayPerSeries <= 0 ? 1 :
            Math.Max(1, (int)Math.Round(series.CalcPointsCount / (double)this.MaximumCalcPointsToDisplayPerSeries)));
        // Each calc point gets a list of directions. For cylindrical metrics these are the
        // measurement directions; for semicylindrical, the same directions preceded by the series'
        // aiming direction; otherwise just the point's own direction. Cylindrical is tested first,
        // so a Metrics value with both flags takes that branch.
        IEnumerable<IEnumerable<Vector3>> directions;
        if (singleMetric.HasFlag(Metric.CylindricalIlluminance))
        {
            directions = CylindricalIlluminanceUtilities.MeasurementDirections(series.Directions()).Select(x => x.Select(y => y.Transform(this.Transform, true, false)));
        }
        else if(singleMetric.HasFlag(Metric.SemicylindricalIlluminance))
        {
            directions = CylindricalIlluminanceUtilities.MeasurementDirections(series.Directions()).Select(x => x.Select(y => y.Transform(this.Transform, true, false)).Prepend(series.AimingDirection));
        }
        else
        {
            directions = series.Directions().Transform(this.Transform, true, false).Select(x => new List<Vector3> { x });
        }
        this.DrawCalcPoints(series, result, styleId, increment, directions);
    }

    void DrawCalcPoints(Series series, SeriesResult result, string styleId, int increment, IEnumerable<IEnumerable<Vector3>> directions)
    {
        // The style is registered under styleId before the points that refer to it. A null result
        // passes null values.
        this.Renderer.AddCalcPointsStyle(styleId, this.Style);
        this.Renderer.AddCalcPoints(series.Positions.Transform(this.Transform, true, true), directions, result?.Values, styleId, increment);
    }
    void DrawContours(Definition definition, Series series, SeriesResult result)
    {
        // Contours need values, so nothing is drawn without a result.
        if (result is null) { return; }
        //// If there's no metric style for the raw result metric then use the parent if it has one.
        //// "Spectral" created this complexity.
        var m = result.Metric.Parent();
        // A parent of None means the metric has no parent, so the result's own metric is used.
        if (m == Metric.None) { m = result.Metric; }
        // If the parent has no contour style, the result's own metric is used instead; if that has
        // none either, contours are skipped.
        if (!this.Style.ContourStyles.Styles.ContainsKey(m)) { m = result.Metric; }
        if (!this.Style.ContourStyles.Styles.ContainsKey(m)) { return; }

        //// WARNING: the following code is convoluted because ContourStyle and it's ChildStyle's
        //// are sort of weirdly in bed together and even refer to each other in a circular way.
        var contourStyle = this.Style.ContourStyles.Styles[m];
        var spatialMap = this.GetSpatialMap(definition, series, result);

        // A clipping region exists only for a ProjectedDefinition whose SimpleDefinition has
        // Region3 geometry for this series. That region's patches are merged using its
        // Transform2D. A plain SimpleDefinition is drawn unclipped.
        Region3 clippingRegion = null;
        var d = definition as SimpleDefinition;
        if (d == null)
        {
            d = (definition as ProjectedDefinition)?.SimpleDefinition;
            if (d?.GetSeriesGeometry(series.Id) is Region3 r)
            {
                clippingRegion = SpatialMapCreator.MergePatches(d, series, r.Transform2D);
            }
        }
        // An empty spatial map yields neither surfaces nor isolines; otherwise each part follows
        // its own visibility switch.
        if (!spatialMap.IsEmpty)
        {
            if (this.Style.SpatialMapVisible)
            {
                this.DrawSpatialMap(spatialMap, contourStyle, new[] { clippingRegion }.WhereNotNullValrefen());
            }
            if (this.Style.IsolinesVisible)
            {
                this.DrawIsolines(definition, series, result, spatialMap, contourStyle, new[] { clippingRegion }.WhereNotNullValrefen().ToImmutableArray());
            }
        }
    }
    public void DrawSpatialMap(SurfaceGeometry3 spatialMap, ContourStyle contourStyle, IEnumerable<Region3> clippingRegions)
    {
        // Styles not valid for spatial maps draw nothing. The surface material is registered
        // before any surfaces that use its name.
        if (!contourStyle.IsValidForSpatialMaps) { return; }
        var name = "Spatial Map Surface";
        var surfaceStyle = new SurfaceStyle(SurfaceStyle.Visiblity.Front, SurfaceStyle.Visiblity.FrontAndBack);
        this.Renderer.AddSurfaceMaterial(name, surfaceStyle);
        var colorMap = contourStyle.CreateColorMap(contourStyle.SpatialMapOpacity);
        var spatialMapMeshes = spatialMap.AllItems().OfType<TriangleMesh3>();
        // Each mesh vertex value is turned into a color, using a map built at the spatial-map
        // opacity.
        spatialMapMeshes = spatialMapMeshes.Select(mesh => mesh.WithColors(mesh.Values.Select(v => colorMap.Color(v)).ToImmutableArray()));
        if (!clippingRegions.IsNullOrEmptyValrefen())
        {
            // With clipping, meshes are split into their surfaces. A surface is kept only when all
            // of its nodes, moved into some region's 2D frame, lie inside that region, so surfaces
            // crossing the boundary are dropped whole rather than cut.
            var surfaces = spatialMapMeshes.SelectMany(m => m.UnvalidatedSurfaces).Where(s => clippingRegions.Any(r => s.Transform(r.Transform2D).Nodes().All(n => r.Region2D.Contains2D(n, true, true))));
            this.Renderer.AddSurfaces(surfaces, name);
        }
        else
        {
            this.Renderer.AddSurfaces(spatialMapMeshes, name);
        }
    }
    public void DrawIsolines(
        Definition definition, Series series, SeriesResult result, 
        SurfaceGeometry3 spatialMap, 
        ContourStyle contourStyle,
        IReadOnlyList<Region3> clippingRegions)
    {
        // Isolines are looked up or created per color-map value, then drawn, then labelled, so the
        // labels sit on the same lines.
        var colorMap = contourStyle.CreateColorMap(contourStyle.IsolineOpacity);
        var isolines = this.GetIsolines(colorMap, spatialMap, result, clippingRegions);
        this.DrawIsolines(isolines, contourStyle);
        this.DrawIsolinesLabels(definition, series, isolines, contourStyle);
    }
    public void DrawIsolines(ImmutableDictionary<double, ImmutableArray<LineString3>> isolines, ContourStyle contourStyle)
    {
        // Nothing is drawn unless at least one isoline has positive length. Levels are matched to
        // lines by exact double keys, so this color map must yield the same values as the one used
        // to build the isolines.
        if (isolines.Values.SelectMany(i => i).Any(l => l.Length > 0))
        {
            var colorMap = contourStyle.CreateColorMap(contourStyle.IsolineOpacity);
            //// WARNING: It is important to maintain the order because it affects which lines are drawn on the top
            //// and polylines don't clone the color array (but that might not be a bad idea).
            for (int i = 0, l = colorMap.Values.Count() - 1; i <= l; i++)
            {
                var value = colorMap.Values[i];
                var color = colorMap.Colors[i];
                var lines = isolines.GetValueOrDefault(value);
                if (!lines.IsNullOrEmptyValrefen())
                {
                    // A fresh Guid gives every level drawn a distinct renderer entry name.
                    var name = $"Isolines {Guid.NewGuid()}";
                    var style = new LineStyle(color, contourStyle.LineWidth, LinePattern.Continuous);
                    this.Renderer.AddLines(lines, name, style);
                }
            }
        }
    }
    public void DrawIsolinesLabels(Definition definition, Series series, ImmutableDictionary<double, ImmutableArray<LineString3>> isolines, ContourStyle contourStyle)
    {
        // Label size is twice the series font size scaled by LabelSize; for example, size 0.5 and
        // LabelSize 1.5 give 1.5.
        var textSize = 2 * definition.CalcPointsDisplayStyle(series.Id).TextStyle.Font.Size * contourStyle.LabelSize;
        this.DrawIsolinesLabels(isolines, contourStyle, textSize);
    }
    public void DrawIsolinesLabels(ImmutableDictionary<double, ImmutableArray<LineString3>> isolines, ContourStyle contourStyle, double textSize)
    {
        if (contourStyle.LabelVisible)
        {
            var colorMap = contourStyle.CreateColorMap(contourStyle.IsolineOpacity);
            // Label positions are computed per level from the isolines at LabelDensity; levels
            // without positions are skipped.
            var labels = IsolineCreator.CreateLabelPositions(isolines, contourStyle.LabelDensity);
            //// WARNING: It is important to maintain the order because it affects which labels are drawn on the top
            //// and polylines don't clone the color array (but that might not be a bad idea).
            for (int i = 0, l = colorMap.Values.Count() - 1; i <= l; i++)
            {
                var value = colorMap.Values[i];
                var color = colorMap.Colors[i];
                var positions = labels.GetValueOrDefault(value);
                if (!positions.IsDefaultOrEmpty)
                {
                    var items = this.GetLabels(value, positions);
                    var name = $"Isolines Labels {Guid.NewGuid()}";
                    // Labels keep this.Style's text style but take the computed size, the level's
                    // color and double-sided mode.
                    var style = this.Style.TextStyle.WithFont(this.Style.TextStyle.Font.WithSize(textSize))
                        .WithColor(color).WithMode(TextMode.DoubleSided);
                    this.Renderer.AddText(items, name, style);
                }
            }
        }
    }
    IEnumerable<TextCell> GetLabels(double value, IEnumerable<Vector3> positions)
    {
        // Every label of a level shares the same formatted value. Each label is translated to its
        // position and combined with Style.Transform, which Draw took from the series' display
        // style.
        var text = value.ToNumericString(DisplayPrecisionMode.FixedDecimals, 3);
        return positions.Select(p =>
        new TextCell(text, Transform3.CreateTranslation(p).PostMultiply(this.Style.Transform), AlignVertical.Middle, AlignHorizontal.Left));
    }

    SurfaceGeometry3 GetSpatialMap(Definition definition, Series series, SeriesResult result)
    {
        // A result already in SpatialMapCache reuses its map; otherwise a new map is built at
        // TriangulationLevel.
        var spatialMap = CalcPointsAndContoursRenderer.SpatialMapCache.GetValueOrDefaultValrefen(result);
        if (spatialMap == null)
        {
            spatialMap = SpatialMapCreator.CreateSpatialMap(definition, series, result, this.TriangulationLevel);
        }
        return spatialMap;
    }
    ImmutableDictionary<double, ImmutableArray<LineString3>> GetIsolines(ValueColorMap colorMap, SurfaceGeometry3 spatialMap,
        SeriesResult result, IReadOnlyList<Region3> clippingRegions)
    {
        var isolineCreator = new IsolineCreator(spatialMap);
        // Starts from the cached dictionary for this result, so earlier levels are reused as they
        // are, whatever spatialMap and clippingRegions are passed now. Only levels that are
        // missing or have no lines are created and added.
        var isolines = CalcPointsAndContoursRenderer.IsolinesCache.GetValueOrDefaultValrefen(result);
        if (isolines == null) { isolines = ImmutableDictionary<double, ImmutableArray<LineString3>>.Empty; }
        foreach(var value in colorMap.Values)
        {
            var lines = isolines.GetValueOrDefault(value);
            if (lines.IsDefaultOrEmpty)
            {
                lines  = isolineCreator.CreateIsolines(value, clippingRegions);
                isolines = isolines.SetItem(value, lines);
            }
        }
        // The merged dictionary replaces the cache entry, so a later call with the same result
        // finds all these levels.
        CalcPointsAndContoursRenderer.IsolinesCache[result] = isolines;
        return isolines;
    }

    void DrawCalcPointsDefinitionGeometry(Definition definition)
    {
        // Both drawers null-check their argument, so only a SimpleDefinition or a
        // RoadwayDefinition draws anything; other definition types draw no geometry here.
        if (!this.Style.DefinitionGeometryVisible) { return; }
        this.DrawSimpleCalcPointsDefinition(definition as SimpleDefinition);
        this.DrawRoadwayCalcPointsDefinition(definition as RoadwayDefinition);
    }
    void DrawSimpleCalcPointsDefinition(SimpleDefinition definition)
    {
        if (definition == null) { return; }
        //// Draw the regions.
        this.Renderer.AddSurfaces(definition.Geometry.Regions.TransformValrefen(this.Transform),
            "CalcPointsDefinitionRenderer_RegionStyle",
            this.Style.RegionStyle);
        // Modified regions come from the region options with the mask region applied, and are
        // drawn in the offset style.
        this.Renderer.AddSurfaces(definition.Options.RegionOptions?.CalculateModifiedRegions(definition.Geometry.Regions, definition.Geometry.MaskRegion, true).TransformValrefen(this.Transform),
            "CalcPointsDefinitionRenderer_ModifiedRegionStyle",
            this.Style.RegionOffsetStyle);
        var origin = definition.Options?.RegionOptions?.Origin;
        // The origin marker's radius is a quarter of the minimum point spacing; for example, a
        // spacing of 2 gives 0.5.
        double? radius = definition.Options?.RegionOptions?.PointSpacing.MinimumValue() / 4.0;
        this.DrawOrigin(origin, radius);
        //// Draw the lines.
        var lines = LineString3.MendLineStrings([.. definition.Geometry.Lines]);
        // Lines are mended once, and the same mended set feeds both the plain drawing and the
        // offset lines.
        this.Renderer.AddLines(lines.TransformValrefen(this.Transform),
            "CalcPointsDefinitionRenderer_LineStyle",
            this.Style.LineStyle);
        this.Renderer.AddLines(definition.Options.LineOptions?.CreateOffsetLines(lines).TransformValrefen(this.Transform),
            "CalcPointsDefinitionRenderer_LineOffsetStyle",
            this.Style.LineOffsetStyle);
    }
    void DrawRoadwayCalcPointsDefinition(RoadwayDefinition definition)
    {
        if (definition == null) { return; }
        // Each lane is drawn as dotted side edges, dash-dot end caps and a direction arrow.
        foreach (var l in definition.Roadway.Lanes)
        {
            this.Renderer.AddLines(new LineString3[] { l.Geometry.RightLine, l.Geometry.LeftLine }.TransformValrefen(this.Transform),
                "LaneEdges", new LineStyle(new Color4(0, 0, 0, 1), 1, LinePattern.Dot, 64));
            this.Renderer.AddLines(new LineString3[] { l.Geometry.StartCap, l.Geometry.EndCap }.TransformValrefen(this.Transform),
                "LaneCaps", new LineStyle(new Color4(0, 0, 0, 1), 1, LinePattern.DashDot));
            var s = l.Geometry.CenterLine.Segments.First();
            var arrowEnd = s.P1;
            // The arrow ends at the first center-line segment's P1 and starts one lane width back
            // along that segment's direction.
            var arrow = Polygon3.CreateArrow(s.P1 - s.DirectionUnit * l.Geometry.Width, arrowEnd);
            this.Renderer.AddLines(arrow.Transform(this.Transform));
        }
    }
    void DrawObserver(Observer observer, Definition definition)
    {
        var rd = definition as RoadwayDefinition;
        // With size 4, the diamond comes from a square of side 3 turned 45 degrees about Z, and
        // the X has arms reaching 4 along X and Y.
        var size = 4;

        var lines = new List<LineString3>();
        //// A diamond.
        var p = Polygon3.CreateRectangle(size * 3 / 4.0, size * 3 / 4.0, Vector3.Origin).Transform(Transform3.CreateRotation(Transform3.RotationAxis.Z, ValrefenUnitConversion.ToRadians(45)));
        lines.Add(p.ToLineString());
        //// An X.
        lines.Add(new LineString3([-Vector3.UnitX * size, Vector3.UnitX * size]));
        lines.Add(new LineString3([-Vector3.UnitY * size, Vector3.UnitY * size]));
        // A direction arrow along +X, from about 2.83 (2 times the square root of 2) to 4, is
        // added only when the observer has a direction.
        if (observer.Direction != null)
        {
            var ls = new LineSegment3(Vector3.UnitX * size / 2 * Math.Sqrt(2) , Vector3.UnitX * size);
            var pTemp = Polygon3.CreateArrow(ls, ls.Length, size / 2, 0);
            lines.Add(pTemp.ToLineString());
        }
        // The marker is turned from +X to the observer's direction, moved to its position and then
        // given the same transform as the regions.
        var t = Transform3.CreateRotation(Vector3.UnitX, observer.Direction ?? Vector3.UnitX).Translate(observer.Position).PreMultiply(this.Transform);
        lines = lines.TransformValrefen(t).ToList();
        this.Renderer.AddLines(lines);
        // Roadway definitions also get a line of sight from the observer's position to the P2
        // point of the nearest points on the roadway's start cap. The line is built in
        // untransformed space and then given Transform.
        if (rd != null)
        {
            //// Line to starting w/ first nearest point.
            var lsNear = rd.Roadway.Geometry.StartCap.NearestPoints(observer.Position);
            var v = new LineString3([observer.Position, lsNear.P2]);
            v = v.Transform(this.Transform);
            this.Renderer.AddLines(v, "ObserverLineOfSight", new LineStyle(new Color4(0, 0, 0, 1), 1, LinePattern.DashDot));
        }
    }
    void DrawOrigin(Vector3 origin, double? radius)
    {
        // Without an origin or a radius, no marker is drawn.
        if (origin == null) { return; }
        if (radius == null) { return; }
        var lines = new List<LineString3>();
        var size = radius.Value;
        // Draws three axis lines, each twice the radius long, centered on the origin after
        // translation and then given Transform. They use the region offset edge style.
        lines.Add(new LineString3([-Vector3.UnitX * size, Vector3.UnitX * size]));
        lines.Add(new LineString3([-Vector3.UnitY * size, Vector3.UnitY * size]));
        lines.Add(new LineString3([-Vector3.UnitZ * size, Vector3.UnitZ * size]));
        var t = Transform3.CreateTranslation(origin);
        t = t.PreMultiply(this.Transform);
        lines = lines.TransformValrefen(t).ToList();
        this.Renderer.AddLines(lines, "CalcPointsDefinitionRenderer_ModifiedRegionStyle", this.Style.RegionOffsetStyle.EdgeStyle);
    }

    /// <summary>
    /// These static caches, keyed by SeriesResult, are shared by every instance, and nothing in
    /// this class removes entries.
    /// </summary>
    static Dictionary<SeriesResult, SurfaceGeometry3> SpatialMapCache = new();
    static Dictionary<SeriesResult, ImmutableDictionary<double, ImmutableArray<LineString3>>> IsolinesCache = new();
}
