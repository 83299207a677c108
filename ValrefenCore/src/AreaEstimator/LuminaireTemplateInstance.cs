/*
 * Places a precomputed luminaire template at a grid position with a quarter-turn rotation and
 * answers illuminance queries for grid indices. The constructor snaps the position to integer
 * indices X and Y and picks one of four calculator methods once. CalculateIlluminance then
 * forwards each query through that delegate to the template as template-relative indices.
 */
using System.Runtime.Serialization;

namespace Valrefen.Core.AreaEstimator;

public class LuminaireTemplateInstance
{
    [DataMember(Name = nameof(Template))]
    private LuminaireTemplate _Template;

    [DataMember(Name = nameof(Position))]
    private Vector2 _Position;

    [DataMember(Name = nameof(Rotation))]
    private double _Rotation;

    private Func<int, int, double> Calculator;

    public LuminaireTemplateInstance(LuminaireTemplate template, Vector2 position, double rotation)
    {
        _Template = template;
        _Position = position;
        _Rotation = rotation;
        // The position is divided by the template's point spacing and rounded half away from zero,
        // with no PointOrigin subtracted; with spacing 5, a position of 7.5 gives 1.5 and so index
        // 2, and -7.5 gives -2.
        X = Convert.ToInt32(Math.Round(Position.X / Template.PointSpacing.X, 0, MidpointRounding.AwayFromZero));
        Y = Convert.ToInt32(Math.Round(Position.Y / Template.PointSpacing.Y, 0, MidpointRounding.AwayFromZero));
        Calculator = SelectCalculator(Rotation);
    }

    public LuminaireTemplate Template { get { return _Template; } }

    public Vector2 Position { get { return _Position; } }

    public double Rotation { get { return _Rotation; } }

    public int X { get; private set; }

    public int Y { get; private set; }

    public double CalculateIlluminance(int x, int y) => Calculator(x, y);

    private Func<int, int, double> SelectCalculator(double rotation)
    {
        // Only angles that round to 0, 90, 180 or 270 after bounding are accepted, so a rotation
        // of 45 throws from the constructor.
        var normalizedRotation = Convert.ToInt32(Math.Round(rotation.BoundAngleDegrees(0, 359, 360), 0, MidpointRounding.AwayFromZero));
        switch(normalizedRotation)
        {
            case 0:
                return CalculateIlluminance0;
            case 90:
                return CalculateIlluminance90;
            case 180:
                return CalculateIlluminance180;
            case 270:
                return CalculateIlluminance270;
            default:
                throw new ArgumentOutOfRangeException(nameof(rotation), rotation, null);
        }
    }

    private double CalculateIlluminance0(int x, int y)
    {
        var iIndex = x - X;
        var jIndex = y - Y;
        return Template.CalculateIlluminance(iIndex, jIndex);
    }

    /// <summary>
    /// A 90 degree rotation swaps the axes: with X = Y = 0, grid point (0, 3) reads template index
    /// (3, 0), and point (3, 0) reads (0, -3).
    /// </summary>
    private double CalculateIlluminance90(int x, int y)
    {
        var iIndex = y - Y;
        var jIndex = X - x;
        return Template.CalculateIlluminance(iIndex, jIndex);
    }

    private double CalculateIlluminance180(int x, int y)
    {
        var iIndex = X - x;
        var jIndex = Y - y;
        return Template.CalculateIlluminance(iIndex, jIndex);
    }

    private double CalculateIlluminance270(int x, int y)
    {
        var iIndex = Y - y;
        var jIndex = x - X;
        return Template.CalculateIlluminance(iIndex, jIndex);
    }
}
