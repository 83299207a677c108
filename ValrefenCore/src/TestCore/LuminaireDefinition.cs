/*
 * Plain data classes for luminaires. A definition holds photometric sources and optional housing
 * and other geometry. An instance places a definition with a transform, its own geometry and an
 * optional group, and a group collects instances under shared geometry.
 */
using System.Collections.Generic;
using IGeometryCollection = NetTopologySuite.Geometries.GeometryCollection;

namespace Valrefen.Core.TestCore
{
    public class LuminaireDefinition
    {
        public List<PhotometricSourceInstance> Sources { get; set; }

        public IGeometryCollection? HousingGeometry { get; set; }

        public IGeometryCollection? OtherGeometry { get; set; }
    }

    public class LuminaireInstance
    {
        public LuminaireDefinition Definition { get; set; }

        public LuminaireGroupDefinition? Group { get; set; }

        public IGeometryCollection Geometry { get; set; }

        public Transform3 Transform { get; set; }
    }

    public class LuminaireGroupDefinition
    {
        public List<LuminaireInstance> Luminaires { get; set; }

        public IGeometryCollection Geometry { get; set; }
    }
}
