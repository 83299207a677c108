/*
 * Compares two Revit faces and reports Equal, NotEqual or Unknown. The public FacesEqual runs the
 * shared checks first (object equality, runtime type, references, material, sidedness, cyclic
 * parameters), then hands off to a private overload for the concrete face kind. Only planar and
 * cylindrical faces get a geometric comparison; any other kind that passes the shared checks
 * yields Unknown. Vectors are compared with != after conversion through ToVector3.
 */
using Autodesk.Revit.DB;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public class FaceEqualityEvaluator
{
    /// <summary>
    /// Unknown means no difference was found but no comparison could confirm a match, so callers
    /// should treat it as neither equal nor different.
    /// </summary>
    public enum FaceEquality
    {
        Equal,
        NotEqual,
        Unknown
    }

    public static FaceEquality FacesEqual(Face a, Face b)
    {
        if (a.Equals(b))
        {
            return FaceEquality.Equal;
        }

        // Faces of differing runtime types stop here, so each paired is-check below only ever sees
        // two faces of the same kind.
        if (a.GetType() != b.GetType())
        {
            return FaceEquality.NotEqual;
        }

        // When both faces carry a Reference, it alone decides the result; the property checks
        // below run only if at least one Reference is null.
        if (a.Reference != null && b.Reference != null)
        {
            if (a.Reference.Equals(b.Reference))
            {
                return FaceEquality.Equal;
            }

            return FaceEquality.NotEqual;
        }

        if (a.MaterialElementId != b.MaterialElementId)
        {
            return FaceEquality.NotEqual;
        }

        if (a.IsTwoSided != b.IsTwoSided)
        {
            return FaceEquality.NotEqual;
        }

        // Cyclic flags must match in both parameter directions, 0 and 1, before periods are read;
        // a period is compared only when both faces are cyclic in that direction.
        if (a.get_IsCyclic(0) != b.get_IsCyclic(0))
        {
            return FaceEquality.NotEqual;
        }

        if (a.get_IsCyclic(1) != b.get_IsCyclic(1))
        {
            return FaceEquality.NotEqual;
        }

        if (a.get_IsCyclic(0) && b.get_IsCyclic(0) && a.get_Period(0) != b.get_Period(0))
        {
            return FaceEquality.NotEqual;
        }

        if (a.get_IsCyclic(1) && b.get_IsCyclic(1) && a.get_Period(1) != b.get_Period(1))
        {
            return FaceEquality.NotEqual;
        }

        if (a is ConicalFace && b is ConicalFace)
        {
            return FacesEqual((ConicalFace)a, (ConicalFace)b);
        }

        if (a is CylindricalFace && b is CylindricalFace)
        {
            return FacesEqual((CylindricalFace)a, (CylindricalFace)b);
        }

        if (a is HermiteFace && b is HermiteFace)
        {
            return FacesEqual((HermiteFace)a, (HermiteFace)b);
        }

        if (a is PlanarFace && b is PlanarFace)
        {
            return FacesEqual((PlanarFace)a, (PlanarFace)b);
        }

        if (a is RevolvedFace && b is RevolvedFace)
        {
            return FacesEqual((RevolvedFace)a, (RevolvedFace)b);
        }

        if (a is RuledFace && b is RuledFace)
        {
            return FacesEqual((RuledFace)a, (RuledFace)b);
        }

        // Reached for face kinds not matched above, after every shared property agreed.
        return FaceEquality.Unknown;
    }

    /// <summary>
    /// Returns Unknown without any geometric test, as do the Hermite, revolved and ruled overloads.
    /// </summary>
    private static FaceEquality FacesEqual(ConicalFace a, ConicalFace b)
    {
        return FaceEquality.Unknown;
    }

    /// <summary>
    /// All five vectors must match for Equal: axis, origin, both radius vectors and the normal at
    /// UV (0, 0).
    /// </summary>
    private static FaceEquality FacesEqual(CylindricalFace a, CylindricalFace b)
    {
        if (a.Axis.ToVector3() != b.Axis.ToVector3())
        {
            return FaceEquality.NotEqual;
        }

        if (a.Origin.ToVector3() != b.Origin.ToVector3())
        {
            return FaceEquality.NotEqual;
        }

        if (a.get_Radius(0).ToVector3() != b.get_Radius(0).ToVector3())
        {
            return FaceEquality.NotEqual;
        }

        if (a.get_Radius(1).ToVector3() != b.get_Radius(1).ToVector3())
        {
            return FaceEquality.NotEqual;
        }

        if (a.ComputeNormal(new UV(0.0, 0.0)).ToVector3() != b.ComputeNormal(new UV(0.0, 0.0)).ToVector3())
        {
            return FaceEquality.NotEqual;
        }

        return FaceEquality.Equal;
    }

    private static FaceEquality FacesEqual(HermiteFace a, HermiteFace b)
    {
        return FaceEquality.Unknown;
    }

    /// <summary>
    /// The same plane described with differently oriented X and Y vectors counts as NotEqual here.
    /// </summary>
    private static FaceEquality FacesEqual(PlanarFace a, PlanarFace b)
    {
        if (a.FaceNormal.ToVector3() != b.FaceNormal.ToVector3())
        {
            return FaceEquality.NotEqual;
        }

        if (a.Origin.ToVector3() != b.Origin.ToVector3())
        {
            return FaceEquality.NotEqual;
        }

        if (a.XVector.ToVector3() != b.XVector.ToVector3())
        {
            return FaceEquality.NotEqual;
        }

        if (a.YVector.ToVector3() != b.YVector.ToVector3())
        {
            return FaceEquality.NotEqual;
        }

        return FaceEquality.Equal;
    }

    private static FaceEquality FacesEqual(RevolvedFace a, RevolvedFace b)
    {
        return FaceEquality.Unknown;
    }

    private static FaceEquality FacesEqual(RuledFace a, RuledFace b)
    {
        return FaceEquality.Unknown;
    }
}
