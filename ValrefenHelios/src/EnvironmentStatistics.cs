/*
 * Carries what the engine reports about an opened environment: its bounding corners, its object
 * counts and, for both illuminance and luminance, the interior and exterior extremes. Center and
 * Extents are worked out from the two corners on each read. Both corners start at the origin, so
 * an instance that was never filled reports zero extents. The photometric values stay in lux until
 * SetIlluminanceUnits converts them in place.
 */
using System.ComponentModel;
using Valrefen.Core;

namespace Valrefen.Helios
{
    /// <summary>
    /// What the engine reports about the opened environment: its limits, mesh counts and
    /// photometric extremes.
    /// </summary>
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class EnvironmentStatistics
    {
        public Vector3 Maximum { get; set; } = Vector3.Origin;
        public Vector3 Minimum { get; set; } = Vector3.Origin;
        /// <summary>
        /// Example: Minimum (0, 0, 0) and Maximum (4, 2, 6) give a Center of (2, 1, 3) and Extents
        /// of (4, 2, 6).
        /// </summary>
        public Vector3 Center => (Maximum + Minimum) * 0.5;
        public Vector3 Extents => Maximum - Minimum;

        public long InstanceCount { get; set; }
        public long SurfaceCount { get; set; }
        public long PatchCount { get; set; }
        public long ElementCount { get; set; }
        public long VertexCount { get; set; }
        public int LuminaireCount { get; set; }
        public int AttributeCount { get; set; }
        public int PhotometricFileCount { get; set; }
        public int TextureCount { get; set; }
        public int LightingChannelCount { get; set; }

        public EnvironmentPhotometricStatistics Illuminance { get; set; } = new EnvironmentPhotometricStatistics();
        public EnvironmentPhotometricStatistics Luminance { get; set; } = new EnvironmentPhotometricStatistics();

        public override string ToString() => "";
    }

    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class EnvironmentPhotometricStatistics
    {
        public double InteriorMinimum { get; set; }
        public double InteriorMaximum { get; set; }
        public double ExteriorMinimum { get; set; }
        public double ExteriorMaximum { get; set; }

        /// <summary>
        /// Converts the values, held in lux, to the given illuminance units.
        /// </summary>
        public void SetIlluminanceUnits(Units units)
        {
            InteriorMinimum = InteriorMinimum.ConvertUnits(Units.Lux, units);
            InteriorMaximum = InteriorMaximum.ConvertUnits(Units.Lux, units);
            ExteriorMinimum = ExteriorMinimum.ConvertUnits(Units.Lux, units);
            ExteriorMaximum = ExteriorMaximum.ConvertUnits(Units.Lux, units);
        }

        public override string ToString() => "";
    }
}
