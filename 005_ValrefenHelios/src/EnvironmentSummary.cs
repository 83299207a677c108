using System.ComponentModel;
using System.IO.Compression;
using Valrefen.Core;

namespace Valrefen.Helios;

/// <summary>
/// The type converter lets a property view expand this summary into its child values. The summary
/// is built from scene statistics and is not saved with the project.
/// </summary>
[TypeConverter(typeof(SerializableExpandableObjectConverter))]
public class EnvironmentSummary
{
    /// <summary>
    /// The environment argument must not be null, because it is read at once.
    /// </summary>
    public EnvironmentSummary(EnvironmentStatistics environment)
    {
        Extents = environment.Extents;
        // Rounds the extents to four places so the read-only view shows stable values.
        Extents.Round(DisplayPrecisionMode.DecimalMS, 4);
        Luminance.InteriorMinimum = double.Round(1, 4);
        Luminance.InteriorMaximum = double.Round(1, 4);
        Luminance.ExteriorMinimum = double.Round(1, 4);
        Luminance.ExteriorMaximum = double.Round(1, 4);
        Illuminance.InteriorMinimum = double.Round(1, 4);
        Illuminance.InteriorMaximum = double.Round(1, 4);
        Illuminance.ExteriorMinimum = double.Round(1, 4);
        Illuminance.ExteriorMaximum = double.Round(1, 4);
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
    /// These methods follow the ComponentModel ShouldSerialize naming pattern. Returning false
    /// tells serializers never to save the value.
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
