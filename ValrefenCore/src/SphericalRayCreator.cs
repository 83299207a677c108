/*
 * Generates ray directions from every pairing of an orientation angle with a tilt angle, all in
 * radians. Pairs whose line direction equals one already produced are dropped, and each kept ray
 * can optionally be transformed.
 */
using System.Collections.Immutable;
using System.ComponentModel;
using JetBrains.Annotations;

namespace Valrefen.Core;

[PublicAPI]
[ImmutableObject(true)]
public class SphericalRayCreator
{
    #region Constructors

    public SphericalRayCreator() : this(5)
    {
    }

    public SphericalRayCreator(int angleSpacing)
    {
        // For example, spacing 5 gives orientations 0, 5, ..., 360 (73 values) and tilts 0..90 (19
        // values). Spacing 7 stops at 357 and 84. A spacing of 0 throws DivideByZeroException from
        // the modulo.
        this.OrientAngles =
            [.. Enumerable.Range(0, 360 + 1).Where(x => x % angleSpacing == 0).Select(x => ValrefenUnitConversion.ToRadians(Convert.ToDouble(x)))];
        this.TiltAngles = [.. Enumerable.Range(0, 90 + 1).Where(x => x % angleSpacing == 0).Select(x => ValrefenUnitConversion.ToRadians(Convert.ToDouble(x)))];
    }

    public SphericalRayCreator(ImmutableArray<double> orientAnglesRadians, ImmutableArray<double> tiltAnglesRadians)
    {
        this.OrientAngles = orientAnglesRadians;
        this.TiltAngles = tiltAnglesRadians;
    }

    #endregion //Constructors

    #region Public Properties

    public ImmutableArray<double> OrientAngles { get; }

    public ImmutableArray<double> TiltAngles { get; }

    #endregion //Public Properties

    /// <summary>
    /// Passes a null transform, so the rays are returned in their untransformed form.
    /// </summary>
    public IEnumerable<Spherical> CalculateRays()
    {
        return this.CalculateRays(null);
    }

    public List<Spherical> CalculateRays(Transform3 transform)
    {
        var output = new List<Spherical>();
        var addedDirections = new HashSet<Vector3>();

        // Orientation is the outer loop and tilt the inner, so the first pair that yields a given
        // direction is the one kept.
        foreach (var orientRadians in this.OrientAngles)
        {
            foreach (var tiltRadians in this.TiltAngles)
            {
                var ray = new Spherical(orientRadians, tiltRadians);
                // Add only if this direction has not been added yet
                if (addedDirections.Add(ray.Line.Direction))
                {
                    if (transform != null)
                    {
                        ray = ray.Transform(transform);
                    }
                    output.Add(ray);
                }
            }
        }
        return output;
    }
}
