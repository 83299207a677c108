/*
 * Groups labeled surfaces; ToSurfaceGeometry passes Surfaces through WhereNotNullValrefen,
 * converts each with ToSurface3 and builds one SurfaceGeometry3.
 */
using System.Collections.Generic;
using System.Linq;
using Valrefen.Core;

namespace Valrefen.Core.ValrefenDex {
    public class Entity {
        public string Label { get; set; }
        public List<Surface> Surfaces { get; set; }

        public SurfaceGeometry3 ToSurfaceGeometry() {
            return new SurfaceGeometry3(Surfaces.WhereNotNullValrefen().Select(y => y.ToSurface3()));
        }
    }
}
