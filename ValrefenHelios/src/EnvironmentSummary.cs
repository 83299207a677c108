/*
 * Builds a summary of environment statistics: the constructor copies the extents, the luminance
 * and illuminance ranges rounded to four decimal places, and the luminaire, surface, patch and
 * element counts. Under the .NET ShouldSerialize naming pattern, the extents and the four counts
 * are left out of serialization, so the two photometric ranges are the properties written out.
 */
using System.ComponentModel;
using System.IO.Compression;
using Valrefen.Core;

namespace Valrefen.Helios;

[TypeConverter(typeof(SerializableExpandableObjectConverter))]
public class EnvironmentSummary
{
    public EnvironmentSummary(EnvironmentStatistics environment)
    {
        Extents = environment.Extents;
        Extents = Extents.Round(4);
        // Luminance and Illuminance already hold instances from their property initializers, which
        // run before this body, so their fields can be set here directly; Math.Round to four
        // digits turns 0.123456 into 0.1235.
        Luminance.InteriorMinimum = Math.Round(environment.Luminance.InteriorMinimum, 4);
        Luminance.InteriorMaximum = Math.Round(environment.Luminance.InteriorMaximum, 4);
        Luminance.ExteriorMinimum = Math.Round(environment.Luminance.ExteriorMinimum, 4);
        Luminance.ExteriorMaximum = Math.Round(environment.Luminance.ExteriorMaximum, 4);
        Illuminance.InteriorMinimum = Math.Round(environment.Illuminance.InteriorMinimum, 4);
        Illuminance.InteriorMaximum = Math.Round(environment.Illuminance.InteriorMaximum, 4);
        Illuminance.ExteriorMinimum = Math.Round(environment.Illuminance.ExteriorMinimum, 4);
        Illuminance.ExteriorMaximum = Math.Round(environment.Illuminance.ExteriorMaximum, 4);
        LuminaireCount = environment.LuminaireCount;
        SurfaceCount = environment.SurfaceCount;
        PatchCount = environment.PatchCount;
        ElementCount = environment.ElementCount;
    }

    public Vector3 Extents { get; set; } = new();
    public EnvironmentPhotometricStatistics Luminance { get; set; } = new();
    public EnvironmentPhotometricStatistics Illuminance { get; set; } = new();

    public int LuminaireCount { get; set; }
    public long SurfaceCount { get; set; }
    public long PatchCount { get; set; }
    public long ElementCount { get; set; }

    /// <summary>
    /// Returning false makes serializers that honour this pattern skip Extents.
    /// </summary>
    public bool ShouldSerializeExtents()
    {
        return false;
    }
    public bool ShouldSerializeLuminaireCount()
    {
        return false;
    }
    public bool ShouldSerializeSurfaceCount()
    {
        return false;
    }
    public bool ShouldSerializePatchCount()
    {
        return false;
    }
    public bool ShouldSerializeElementCount()
    {
        return false;
    }

    public override string ToString()
    {
        return null;
    }
}
