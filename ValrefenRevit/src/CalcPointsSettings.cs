/*
 * Holds the calculation-point options that are shown in a property editor and stored through a
 * data contract. The constructor and the OnDeserializing hook both run Initialize. An instance
 * built either way therefore starts with calc points included and with fresh result-invalidation
 * and statistics objects. Values read from stored data then overwrite those defaults, and members
 * absent from the data keep them.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

using Valrefen.Core;
using Valrefen.Revit.My.Resources;

namespace Valrefen.Revit {
    /// <summary>
    /// The empty namespace keeps the serialized elements outside any XML namespace.
    /// </summary>
    [DataContract(Namespace = "")]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class CalcPointsSettings {

        /// <summary>
        /// DefaultValue only describes the default to designers; the actual true comes from
        /// Initialize, so both must be changed together.
        /// </summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Include_Calc_Points))]
        [DefaultValue(true)]
        [LocalizedDescription("Determines whether calc points are included in the calculations.")]
        public bool IncludeCalcPoints { get; set; }

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Results_Invalidation))]
        [LocalizedDescription("Determines how calculation results are invalidated.")]
        public CalculationResultsInvalidationSettings ResultsInvalidation { get; set; }

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Statistics_Visibility))]
        [LocalizedDescription("Determines how calculation statistics are displayed are invalidated.")]
        public CalcPointsStatisticsSettings StatisticsVisibility { get; set; }

        /// <summary>
        /// Initialize does not set this, so false here matches the default of bool, which an
        /// instance keeps when nothing assigns the member.
        /// </summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Validate_Calc_Point_Spacing))]
        [DefaultValue(false)]
        [LocalizedDescription("Determines whether calculation point spacing is validated upon creation.")]
        public bool ValidateCalcPoints { get; set; }

        /// <summary>
        /// Ask has value 0, the default of the enum, so an instance where nothing assigns this
        /// member reports Ask, as the DefaultValue states.
        /// </summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Planar_Face_Points_Placement_Mode))]
        [DefaultValue(FaceBasedPlacementMode.Ask)]
        [LocalizedDescription("Determines the placement mode for planar face calculation points.")]
        public FaceBasedPlacementMode PlanarFacePointsPlacementMode { get; set; }

        /// <summary>
        /// Stacked and Wall are aliases: Stacked equals Face (2) and Wall equals VerticalFace (1),
        /// so a comparison cannot tell an alias from its target.
        /// </summary>
        public enum FaceBasedPlacementMode {
            Ask         = 0,
            VerticalFace = 1,
            Face      = 2,
            Stacked = Face,
            Wall = VerticalFace,
        }

        /// <summary>
        /// Returns empty text, so any display of the object's own text, such as a collapsed row in
        /// a property editor, stays blank.
        /// </summary>
        public override string ToString() => "";

        public CalcPointsSettings() {
            Initialize();
        }

        void Initialize() {
            IncludeCalcPoints = true;
            ResultsInvalidation = new CalculationResultsInvalidationSettings();
            StatisticsVisibility = new CalcPointsStatisticsSettings();
        }

        /// <summary>
        /// Data contract deserialization creates the object without running the constructor, so
        /// this hook runs Initialize before the members are read; without it, sub-settings missing
        /// from the stored data would stay null.
        /// </summary>
        [System.Runtime.Serialization.OnDeserializing]
        void OnDeserializingMethod(System.Runtime.Serialization.StreamingContext context) {
            Initialize();
        }

        /// <summary>
        /// Nothing is adjusted after the members are read.
        /// </summary>
        [System.Runtime.Serialization.OnDeserialized]
        void OnDeserializedMethod(System.Runtime.Serialization.StreamingContext context) { }
    }

}
