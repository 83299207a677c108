/*
 * Immutable, serializable description of a surface's optical and meshing properties, identified by
 * Id. The shorter constructors chain into the full twelve-argument one, and each fills in
 * defaults. Name falls back to the id, and the type and colour fall back to Opaque and Color4
 * (0.5, 0.5, 0.5, 0.0). The remaining defaults are zero luminance, a luminance colour of (0.5,
 * 0.5, 0.5, 0.0), MeshLevelModifier.Zero, colour bleed 1.0, Interior daylight type, not
 * luminaire-luminous, and zero specularity and glossiness.
 */
using System.ComponentModel;
using System.Runtime.Serialization;
using Valrefen.Core.Serialization;

namespace Valrefen.Core
{
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class SurfaceMaterial
    {
        #region Fields

        /// <summary>
        /// Id identifies the material, while Name is a label that defaults to the Id when it is not
        /// given.
        /// </summary>
        [DataMember(Name = "Id")]
        private string _Id;

        [DataMember(Name = "Name")]
        private string _Name;

        [DataMember(Name = "SurfaceType")]
        private SurfaceType _SurfaceType;

        [DataMember(Name = "SurfaceColor")]
        private Color4 _SurfaceColor;

        [DataMember(Name = "Luminance")]
        private double _Luminance;

        [DataMember(Name = "LuminanceColor")]
        private Color4 _LuminanceColor;

        [DataMember(Name = "MeshLevel")]
        private MeshLevelModifier _MeshLevel;

        [DataMember(Name = "ColorBleed")]
        private double _ColorBleed;

        [DataMember(Name = "SurfaceDaylightType")]
        private SurfaceDaylightType _SurfaceDaylightType;

        [DataMember(Name = "LuminaireLuminous")]
        private bool _LuminaireLuminous;

        [DataMember(Name = "Specularity")]
        private double _Specularity;

        [DataMember(Name = "Glossiness")]
        private double _Glossiness;

        #endregion // Fields

        #region Constructors

        /// <summary>
        /// Example: new SurfaceMaterial("Wall") chains to ("Wall", "Wall"), then to Opaque with
        /// colour (0.5, 0.5, 0.5, 0.0), then to the full constructor with the remaining defaults.
        /// </summary>
        public SurfaceMaterial(string id) : this(id, id) { }

        public SurfaceMaterial(string id, string name) : this(id, name, SurfaceType.Opaque, new Color4(0.5, 0.5, 0.5, 0.0)) { }

        public SurfaceMaterial(string id, SurfaceType surfaceType, Color4 surfaceColor) : this(id, id, surfaceType, surfaceColor) { }

        /// <summary>
        /// Every default beyond type and colour is set only here, so changing one affects all of
        /// the shorter overloads.
        /// </summary>
        public SurfaceMaterial(string id, string name, SurfaceType surfaceType, Color4 surfaceColor) : this(id, name, surfaceType, surfaceColor, 0.0, new Color4(0.5, 0.5, 0.5, 0.0), MeshLevelModifier.Zero, 1.0, SurfaceDaylightType.Interior, false, 0.0, 0.0) { }

        /// <summary>
        /// Stores every argument unchanged. There are no range checks on luminance, colour bleed,
        /// specularity or glossiness, and no null checks on id or name.
        /// </summary>
        public SurfaceMaterial(string id, string name, SurfaceType surfaceType, Color4 surfaceColor, double luminance, Color4 luminanceColor, MeshLevelModifier meshLevel, double colorBleed, SurfaceDaylightType surfaceDaylightType, bool luminaireLuminous, double specularity, double glossiness)
        {
            this._Id = id;
            this._Name = name;
            this._SurfaceType = surfaceType;
            this._SurfaceColor = surfaceColor;
            this._Luminance = luminance;
            this._LuminanceColor = luminanceColor;
            this._MeshLevel = meshLevel;
            this._ColorBleed = colorBleed;
            this._SurfaceDaylightType = surfaceDaylightType;
            this._LuminaireLuminous = luminaireLuminous;
            this._Specularity = specularity;
            this._Glossiness = glossiness;
        }

        #endregion // Constructors

        #region Properties

        public string Id => _Id;

        public string Name => _Name;

        public SurfaceType SurfaceType => _SurfaceType;

        public Color4 SurfaceColor => _SurfaceColor;

        public double Luminance => _Luminance;

        public Color4 LuminanceColor => _LuminanceColor;

        public MeshLevelModifier MeshLevel => _MeshLevel;

        public double ColorBleed => _ColorBleed;

        public SurfaceDaylightType SurfaceDaylightType => _SurfaceDaylightType;

        public bool LuminaireLuminous => _LuminaireLuminous;

        public double Specularity => _Specularity;

        public double Glossiness => _Glossiness;

        #endregion // Properties
    }
}
