/*
 * Groups the eight sub-settings that drive a calculation into one data-contract object shown as an
 * expandable node in a property editor: rooms and spaces, luminaires, calc points, viewer
 * defaults, renderings, radiosity, raytracing and advanced geometry. Initialize gives every member
 * a new instance of its type. It runs from the constructor and from the OnDeserializing hook, so
 * each member starts filled whether the object is built in code or read from stored data. During
 * deserialization the stored members replace those fresh instances, and a member missing from the
 * data keeps its new default.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;
using Valrefen.Core;
using Valrefen.Revit.My.Resources;
using Valrefen.Helios;

namespace Valrefen.Revit {
    [DataContract(Namespace = "")]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class CalculationSettings {

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Rooms_Spaces))]
        [LocalizedDescription("Determines how rooms and spaces are included in the calculations.")]
        public SpatialElementExportSettings SpatialElements { get; set; }

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Luminaires))]
        [LocalizedDescription("Determines how luminaires are included in the calculations.")]
        public LuminaireSettings Luminaires { get; set; }

        /// <summary>
        /// CalcPointsSettings runs its own Initialize as well, so this nested object also arrives
        /// with its defaults filled in.
        /// </summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Calc_Points))]
        [LocalizedDescription("Determines how calculation points are included in the calculations.")]
        public CalcPointsSettings CalcPoints { get; set; }

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Viewer_Defaults))]
        [LocalizedDescription("Default settings used for the Calculation Viewer")]
        public DefaultViewerSettings ViewerDefaults { get; set; }

        /// <summary>
        /// Unlike most members, this label is the literal property name rather than a Resources
        /// entry, so it does not follow the resource culture.
        /// </summary>
        [DataMember]
        [DisplayName(nameof(Renderings))]
        [LocalizedDescription("Determines how renderings (resulting from completed calculations) integrate with the project.")]
        public RenderingsSettings Renderings { get; set; }

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Radiosity))]
        [LocalizedDescription("Determines how radiosity calculations are performed.")]
        public RadiosityParameters Radiosity { get; set; }

        /// <summary>
        /// Uses the same literal-name label as Renderings instead of a Resources lookup.
        /// </summary>
        [DataMember]
        [DisplayName(nameof(Raytrace))]
        [LocalizedDescription("Determines how raytracing is performed.")]
        public RaytraceParameters Raytrace { get; set; }

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Advanced_Geometry))]
        [LocalizedDescription("Determines how geometry is included in the calculations.")]
        public AdvancedGeometrySettings AdvancedGeometry { get; set; }

        public CalculationSettings() {
            Initialize();
        }

        /// <summary>
        /// Needed because data contract deserialization skips the constructor; the hook runs before
        /// the members are read, so stored values win over the defaults.
        /// </summary>
        [OnDeserializing]
        void OnDeserializingMethod(StreamingContext context) {
            Initialize();
        }

        [OnDeserialized]
        void OnDeserializedMethod(StreamingContext context) { }

        /// <summary>
        /// Each call replaces all eight members with new instances, so calling it on a live object
        /// discards every edit made to them.
        /// </summary>
        void Initialize() {
            SpatialElements = new SpatialElementExportSettings();
            Luminaires = new LuminaireSettings();
            CalcPoints = new CalcPointsSettings();
            ViewerDefaults = new DefaultViewerSettings();
            Renderings = new RenderingsSettings();
            Radiosity = new RadiosityParameters();
            AdvancedGeometry = new AdvancedGeometrySettings();
            Raytrace = new RaytraceParameters();
        }

        /// <summary>
        /// Empty text keeps the object's own label blank wherever its text is shown.
        /// </summary>
        public override string ToString() => "";
    }

}
