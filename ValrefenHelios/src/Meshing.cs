/*
 * Holds the engine's meshing options as properties that report changes through SetProperty and are
 * serialized by data contract. No setter checks a range, so any value is stored as given.
 * Initialize supplies the non-zero defaults both from the constructor and just before
 * deserialization, so data lacking a member still gets that default. The mesh level modifiers and
 * the subdivision level are left to their enum type's default in both cases.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;
using Valrefen.Core;

namespace Valrefen.Helios
{
    /// <summary>
    /// How the engine meshes the environment's surfaces into patches and elements.
    /// </summary>
    [DataContract(Namespace = "")]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class Meshing : NotifyPropertyChangedBase
    {
        public Meshing()
        {
            Initialize();
        }

        /// <summary>
        /// Sets six members; PatchLevel, ElementLevel, DaylightTransitionPatchLevel and
        /// LuminaireSubdivisionLevel are not set, and none of those four has a DefaultValue
        /// attribute.
        /// </summary>
        private void Initialize()
        {
            _CoplanarMerging = true;
            _MaximumFaceAspectRatio = 10;
            _MaximumFacePlanarTolerance = 0.01;
            _MinimumFaceArea = 0.0001;
            _MinimumFaceDimension = 0.01;
            _LuminaireSubdivisionEnabled = true;
        }

        private bool _CoplanarMerging;
        /// <summary>
        /// Each DefaultValue here repeats the value Initialize writes; the attribute only declares
        /// what counts as default and sets nothing, so a changed default must be changed in both
        /// places.
        /// </summary>
        [DataMember]
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Coplanar_Merging")]
        [DefaultValue(true)]
        public bool CoplanarMerging { get => _CoplanarMerging; set => SetProperty(ref _CoplanarMerging, value); }

        private MeshLevelModifier _PatchLevel;
        [DataMember]
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Patch_Level_Modifier")]
        public MeshLevelModifier PatchLevel { get => _PatchLevel; set => SetProperty(ref _PatchLevel, value); }

        private MeshLevelModifier _ElementLevel;
        [DataMember]
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Element_Level_Modifier")]
        public MeshLevelModifier ElementLevel { get => _ElementLevel; set => SetProperty(ref _ElementLevel, value); }

        private MeshLevelModifier _DaylightTransitionPatchLevel;
        [DataMember]
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Daylight_Transition_Patch_Level_Modifier")]
        public MeshLevelModifier DaylightTransitionPatchLevel { get => _DaylightTransitionPatchLevel; set => SetProperty(ref _DaylightTransitionPatchLevel, value); }

        private double _MaximumFaceAspectRatio;
        /// <summary>
        /// Written 10.0 so the attribute holds a double like the property; an int 10 boxed in the
        /// attribute would not equal the stored double.
        /// </summary>
        [DataMember]
        [DefaultValue(10.0)]
        public double MaximumFaceAspectRatio { get => _MaximumFaceAspectRatio; set => SetProperty(ref _MaximumFaceAspectRatio, value); }

        private double _MaximumFacePlanarTolerance;
        /// <summary>
        /// A tolerance of zero or less is accepted as it is, since the setter does no checking.
        /// </summary>
        [DataMember]
        [DefaultValue(0.01)]
        public double MaximumFacePlanarTolerance { get => _MaximumFacePlanarTolerance; set => SetProperty(ref _MaximumFacePlanarTolerance, value); }

        private double _MinimumFaceArea;
        /// <summary>
        /// The defaults fit together: a square face at the minimum dimension 0.01 has area 0.01 ×
        /// 0.01 = 0.0001, exactly the minimum area.
        /// </summary>
        [DataMember]
        [DefaultValue(0.0001)]
        public double MinimumFaceArea { get => _MinimumFaceArea; set => SetProperty(ref _MinimumFaceArea, value); }

        private double _MinimumFaceDimension;
        [DataMember]
        [DefaultValue(0.01)]
        public double MinimumFaceDimension { get => _MinimumFaceDimension; set => SetProperty(ref _MinimumFaceDimension, value); }

        private bool _LuminaireSubdivisionEnabled;
        /// <summary>
        /// Independent of LuminaireSubdivisionLevel; turning subdivision off leaves the level as it
        /// was.
        /// </summary>
        [DataMember]
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Luminaire_Subdivision_Enabled")]
        [DefaultValue(true)]
        public bool LuminaireSubdivisionEnabled { get => _LuminaireSubdivisionEnabled; set => SetProperty(ref _LuminaireSubdivisionEnabled, value); }

        private LuminaireSubdivisionLevel _LuminaireSubdivisionLevel;
        [DataMember]
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Luminaire_Subdivision_Level")]
        public LuminaireSubdivisionLevel LuminaireSubdivisionLevel { get => _LuminaireSubdivisionLevel; set => SetProperty(ref _LuminaireSubdivisionLevel, value); }

        /// <summary>
        /// An empty string replaces the default type name as the object's text.
        /// </summary>
        public override string ToString() => "";

        /// <summary>
        /// Runs before stored members are read, which is how Initialize's defaults survive for
        /// members absent from the data.
        /// </summary>
        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
            Initialize();
        }
    }
}
