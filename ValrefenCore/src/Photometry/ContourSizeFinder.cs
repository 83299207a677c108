/*
 * Estimates how far, around a full turn of headings, the direct illuminance from a set of
 * luminaires reaches a target value. Calculate derives a starting distance from the inverse-square
 * law, then runs CalculateAngle once per heading. CalculateAngle searches along that heading's
 * direction for the target crossing by bisecting a distance window. The returned points become the
 * corners of a bounding box.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Valrefen.Core.Photometry;

public static class ContourSizeFinder
{
    public static AxisAlignedBoundingBox3 Calculate(double target, IReadOnlyList<LuminaireInstance> luminaires, int angleResolution,
        double distanceResolution)
    {
        // the total possible illuminance from the sum of all luminaires

        var totalPower = luminaires.SelectMany(l => l.TransformedSources.Select(s => s.Definition.FactoredPhotometry.MaximumIntensity)).Sum();

        // The cosine of zero is 1, so this factor leaves the radius unchanged.
        var denom = Math.Cos(ValrefenUnitConversion.ToRadians(0));

        // Solves E = I / d² for d. For example, a total of 4000 and a target of 10 give sqrt(400)
        // = 20.
        var radius = Math.Sqrt(totalPower * denom / target);

        // rounded up

        radius = ValrefenMath.CeilingNearest(radius, ValrefenMath.FloorMagnitude(radius));


        // Integer division sets the heading count, so 45 gives 8 headings (0 to 315). Any
        // remainder of 360 is dropped, and an angleResolution of zero throws
        // DivideByZeroException.
        var list = Enumerable.Range(0, 360 / angleResolution)
            .Select(i => angleResolution * i).ToList();

        var corners = list.Select(h => CalculateAngle(target, luminaires, h, radius, distanceResolution)).ToList();

        return new AxisAlignedBoundingBox3(corners);
    }


    private static Vector3 CalculateAngle(double target, IReadOnlyList<LuminaireInstance> luminaires,
        double horizonalAngle, double extent, double distanceResolution)
    {
        // Only the heading changes from call to call; the second argument stays 90 for every
        // direction.
        var orientTiltHeading = new OrientTiltNadir(horizonalAngle, 90);
        var direction = orientTiltHeading.Direction;

        // The search window starts at the coordinate origin and ends at the rounded radius.
        var min = 0d;
        var max = extent;

        var minPt = direction * min;
        var maxPt = direction * max;

        var minV = DirectLightingCalculation.CalculateIlluminanceBasic(luminaires, minPt, Vector3.UnitZ);
        var maxV = DirectLightingCalculation.CalculateIlluminanceBasic(luminaires, maxPt, Vector3.UnitZ);

        const int passes = 100;

        var centerPt = default(Vector3);

        // Runs at most 101 passes, because the bound is inclusive.
        for (var i = 0; i <= passes; i++)
        {
            var center = (min + max) / 2;

            centerPt = direction * center;

            var centerV = DirectLightingCalculation.CalculateIlluminanceBasic(luminaires, centerPt, Vector3.UnitZ);

            // The relation of the target to the values at min, center and max decides which half
            // of the window to keep.
            switch (ContourUtilities.CalculateTriangleValueRelation(target, minV, centerV, maxV))
            {
                case ContourUtilities.Relation.EAB:
                case ContourUtilities.Relation.BEB:
                case ContourUtilities.Relation.AEB:
                case ContourUtilities.Relation.EEB:
                case ContourUtilities.Relation.BAB:
                case ContourUtilities.Relation.AAB:
                    min = center;
                    minPt = centerPt;
                    minV = centerV;
                    break;

                case ContourUtilities.Relation.BBB:
                case ContourUtilities.Relation.EBB:
                case ContourUtilities.Relation.ABB:
                    max = center;
                    maxPt = centerPt;
                    maxV = centerV;
                    break;

                // otherwise we double expand the range and recalculate
                case ContourUtilities.Relation.AAA:
                case ContourUtilities.Relation.EEE:
                case ContourUtilities.Relation.EAA:
                case ContourUtilities.Relation.EBA:
                case ContourUtilities.Relation.AEA:
                case ContourUtilities.Relation.BEA:
                case ContourUtilities.Relation.AAE:
                case ContourUtilities.Relation.BBE:
                case ContourUtilities.Relation.ABE:
                case ContourUtilities.Relation.BAE:
                case ContourUtilities.Relation.EEA:
                case ContourUtilities.Relation.AEE:
                case ContourUtilities.Relation.BEE:
                case ContourUtilities.Relation.EAE:
                case ContourUtilities.Relation.EBE:
                case ContourUtilities.Relation.ABA:
                case ContourUtilities.Relation.BBA:
                case ContourUtilities.Relation.BAA:
                    // When the window does not bracket the target, it slides outward. The old max
                    // becomes min and max doubles, so [0, 20] becomes [20, 40].
                    min = max;
                    minPt = maxPt;
                    minV = maxV;
                    max *= 2;
                    maxPt = direction * max;
                    maxV = DirectLightingCalculation.CalculateIlluminanceBasic(luminaires, maxPt, Vector3.UnitZ);
                    break;

                case ContourUtilities.Relation.None:
                default:
                    throw new InvalidOperationException("Invalid value-triangle relation.");
            }

            // A NaN resolution disables this early exit, so every pass runs.
            if (!double.IsNaN(distanceResolution))
                if (Math.Abs(max - min) <= distanceResolution)
                {
                    // Returns the outer end only if the target lies between the two end values.
                    // Otherwise the origin becomes this heading's corner.
                    if ((minV <= target && maxV >= target) ||
                        (maxV <= target && minV >= target))
                        return maxPt;
                    return Vector3.Origin;
                }
        }

        // it was too close of a call to calculate reliably
        return maxPt;
    }
}
