using System;
using System.Collections.Generic;
using System.Linq;


namespace Valrefen.Core.PolyBoolean;

// ReSharper disable InconsistentNaming

/// <summary>
/// Vertex for the polygon class
/// </summary>
internal class PolyBooleanVertex {
    // Bounds of the XY grid to which coordinates are scaled when saved and restored
    public const Int32 XYmin = -536870912; // int.MinValue / 4;
    /// <summary>
    /// A quarter of the int range leaves headroom so sums and differences of two grid values stay
    /// inside Int32.
    /// </summary>
    public const Int32 XYmax = 536870911; // int.MaxValue / 4;
    /// <summary>
    /// Range is 1073741823, so grid values run from XYmin to XYmax.
    /// </summary>
    private const Int32 Range = XYmax - XYmin;

    public Double X, Y;
    public Int32 Xo, Yo;
    public PolyBooleanVertex(Double x, Double y) {
        X = x;  Y = y;
        // Int32.MinValue marks a vertex that was never restored from the grid.
        Xo = Yo = Int32.MinValue;
    }
    /// <summary>
    /// Vertex restore constructor
    /// </summary>
    /// <param name="boundsMin">Polygon bounds minimum</param>
    /// <param name="boundsMax">Polygon bounds maximum</param>
    /// <param name="x1">X coordinate (scaled int)</param>
    /// <param name="y2">Y coordinate (scaled int)</param>
    public PolyBooleanVertex(PolyBooleanVertex boundsMin, PolyBooleanVertex boundsMax, Int32 x1, Int32 y2) {
        Xo = x1;
        Yo = y2;
        // Maps the grid back linearly: x1 = XYmin gives boundsMin.X and x1 = XYmax gives
        // boundsMax.X.
        X = boundsMin.X + (boundsMax.X - boundsMin.X) * (x1 - XYmin) / Range;
        Y = boundsMin.Y + (boundsMax.Y - boundsMin.Y) * (y2 - XYmin) / Range;
    }
    /// <summary>
    /// Save vertex as scaled X and Y coordinates
    /// </summary>
    /// <param name="boundsMin">Polygon bounds minimum</param>
    /// <param name="boundsMax">Polygon bounds maximum</param>
    /// <param name="x1">Scaled integer X coordinate out</param>
    /// <param name="y2">Scaled integer Y coordinate out</param>
    public void ScaleToGrid(PolyBooleanVertex boundsMin, PolyBooleanVertex boundsMax, out Int32 x1, out Int32 y2) {
        // Zero-width bounds on an axis divide by zero here.
        var d1 = (X - boundsMin.X) / (boundsMax.X - boundsMin.X) * Range;
        // Worked example: X halfway between the bounds gives d1 about 536870911.5, rounded to even
        // 536870912, so x1 is 0.
        x1 = XYmin + Convert.ToInt32(Math.Truncate(Math.Round(d1)));
        var d2 = (Y - boundsMin.Y) / (boundsMax.Y - boundsMin.Y) * Range;
        y2 = XYmin + Convert.ToInt32(Math.Truncate(Math.Round(d2)));
    }

    public override String ToString() {
        return $"({X:0.000}, {Y:0.000})";
    }
}

/// <summary>
/// PolyBoolean polygon contour vertex list.
/// First polygon in a list is the outer polygon while all succeeding polygons are holes.
/// </summary>
internal class PolyBooleanContour : List<PolyBooleanVertex>;

/// <summary>
/// PolyBoolean polygon.
/// First contour in a list is the outer boundary, while all succeeding contours are holes.
/// </summary>
internal class PolyBooleanPolygon : List<PolyBooleanContour>;

/// <summary>
/// Triangulation output triangle; an array of three vertices.
/// </summary>
internal class PolyBooleanTriangle {
    /// <summary>
    /// Fields are shared references, not copies of the vertices.
    /// </summary>
    public PolyBooleanVertex V1, V2,  V3;

    public PolyBooleanTriangle(PolyBooleanVertex v1, PolyBooleanVertex v2, PolyBooleanVertex v3) {
        V1 = v1; V2 = v2; V3 = v3;
    }
}

/// <summary>
/// Container for polygon outputs.
/// </summary>
/// <remarks>
/// Lazy evaluation of polygon result allows calling code to retrieve the polygon
/// without calculating a full tessellation (which is computationally expensive).
/// </remarks>
internal class PolyBooleanRegion {
    public PolyBooleanVertex Min;
    public PolyBooleanVertex Max;
    public List<PolyBooleanPolygon> Polygons;

    public List<PolyBooleanTriangle> Triangles;

    public PolyBooleanRegion() {
        // Inverted bounds, so the first vertex seen sets both min and max.
        Min = new PolyBooleanVertex(Double.MaxValue, Double.MaxValue);
        Max = new PolyBooleanVertex(Double.MinValue, Double.MinValue);
        Polygons = new List<PolyBooleanPolygon>();
    }

    /// <summary>
    /// Tool for properly assigning outer and inner contours within a polygon
    /// </summary>
    /// <param name="contour"></param>
    /// <returns>Boolean indicating if the contour is outer</returns>
    private static Boolean IsContourOuter(PolyBooleanContour contour) {
        // Shoelace-style sum; a positive result means outer, zero throws.
        var result = 0.0;
        // Starts from the last vertex so the closing edge back to the first is included; an empty
        // contour throws.
        var v = contour[contour.Count - 1];
        var xold = v.X;
        var yold = v.Y;
        foreach (var p in contour) {
            var xnew = p.X;
            var ynew = p.Y;
            result = result + (xold - xnew) * (yold + ynew);
            xold = xnew;
            yold = ynew;
        }
        if (result == 0.0) throw new Exception("Degenerate contour!!!");
        return (result > 0.0);
    }
    /// <summary>
    /// Scaled polygon winding analysis
    /// </summary>
    /// <param name="boundsMin">Polygon bounds minimum</param>
    /// <param name="boundsMax">Polygon bounds maximum</param>
    /// <param name="contour">Polygon contour</param>
    /// <returns>Boolean indicating if the contour is outer</returns>
    private static Boolean IsContourOuter(PolyBooleanVertex boundsMin, PolyBooleanVertex boundsMax, PolyBooleanContour contour) {
        // Sums on grid integers so the result matches the scaled form; converted to double to
        // avoid int overflow in the products.
        var result = 0d;
        contour[contour.Count - 1].ScaleToGrid(boundsMin, boundsMax, out var x1, out var y2);
        foreach (var p1 in contour) {
            p1.ScaleToGrid(boundsMin, boundsMax, out var x2, out var y3);
            result += Convert.ToDouble(x1 - x2) * Convert.ToDouble(y2 + y3);
            x1 = x2;
            y2 = y3;
        }
        if (result == 0.0) throw new Exception("Degenerate contour!!!");
        return (result > 0.0);
    }

    /// <summary>
    /// Post process polygon check
    /// </summary>
    /// <returns>Error removed or not</returns>
    public Boolean Check() {
        // True only when every polygon's first contour is outer and every later one is a hole.
        return Polygons.All(polygon => !polygon.Where((_, c) => IsContourOuter(_) != (c == 0)).Any());
    }
    /// <summary>
    /// Post process check and clean
    /// </summary>
    /// <param name="boundsMin">Polygon bounds minimum</param>
    /// <param name="boundsMax">Polygon bounds maximum</param>
    /// <returns>Polygon error status; is removed if there is any error</returns>
    public Boolean Check(PolyBooleanVertex boundsMin, PolyBooleanVertex boundsMax) {
        // Removes at most one bad hole per call and then returns false, so callers must call again
        // until it returns true.
        for (var i = 0; i < Polygons.Count; i++) {
            var polygon = Polygons[i];
            for (var c = 0; c < polygon.Count; c++) {
                var contour = polygon[c];
                if (IsContourOuter(boundsMin, boundsMax, contour) == (c == 0)) continue;
                // A polygon whose outer contour has the wrong winding is dropped whole, and the
                // loop goes on from the next index.
                if (c == 0) {
                    Polygons.RemoveAt(i); i--;
                    break;
                }
                polygon.RemoveAt(c);
                return false;
            }
            if (i < 0) continue;
        }
        return true;
    }
}
