/*
 * Defines data-contract settings objects that appear as expandable nodes in a property grid and
 * serialize with an empty XML namespace. Serialized members carry DataMember, and most also carry
 * localized display names, descriptions and default-value attributes. ProjectSettings guarantees a
 * non-null Daylighting, both at construction and before deserialization fills its members. It logs
 * any exception rather than letting it escape.
 */
using Valrefen.Core;
using Valrefen.Helios;
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace Valrefen.Revit
{

    /// <summary>
    /// Groups the luminaire subdivision options. Both editable members are serialized and shown
    /// with localized names.
    /// </summary>
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [DataContract(Namespace = "")]
    public class LuminaireSubdivisionSettings
    {
        [DataMember, Display(ResourceType = typeof(My.Resources.Resources), Name = nameof(My.Resources.Resources.Force_Subdivision))]
        [LocalizedDescription("Forces luminaires to subdivide to specified size regardless of surface proximity.")]
        [DefaultValue(false)]
        public bool ForceSubdivision { get; set; } = false;

        /// <summary>
        /// DisplayName and Display both name this property; which one is shown depends on the
        /// grid's converter.
        /// </summary>
        [System.ComponentModel.DisplayName("Minimum Luminaire Segment")]
        [LocalizedDescription("Determines the maximum discretization level for luminaires when the luminaire is in close proximity to other surfaces.")]
        [DefaultValue(1.0d), DataMember, Display(ResourceType = typeof(My.Resources.Resources), Name = nameof(My.Resources.Resources.Minimum_Luminaire_Segment))]
        public double MinimumLuminaireSegment { get; set; } = 1.0d;

        /// <summary>
        /// This is a fixed constant of 16 without DataMember, so it is neither serialized nor shown
        /// in the grid.
        /// </summary>
        [Browsable(false)]
        public int MaximumSubdivisionLevel
        {
            get
            {
                return 16;
            }
        }

        /// <summary>
        /// Returns an empty string instead of the default type name wherever this object is
        /// converted to text.
        /// </summary>
        public override string ToString()
        {
            return "";
        }
    }

    /// <summary>
    /// Exception-reporting preferences; both flags are serialized.
    /// </summary>
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [DataContract(Namespace = "")]
    public class ExceptionSettings
    {
        /// <summary>
        /// Carries no display attributes, so it is stored alongside the preference without a
        /// localized label.
        /// </summary>
        [DataMember]
        public bool AutomaticallyReportExceptionsInitialized { get; set; } = false;

        [DataMember, Display(ResourceType = typeof(My.Resources.Resources), Name = nameof(My.Resources.Resources.Automatically_Report_Errors))]
        [LocalizedDescription("Determines whether errors are automatically reported to Contoso Labs so they can be fixed.")]
        [DefaultValue(true)]
        public bool AutomaticallyReportExceptions { get; set; } = true;
    }
    /// <summary>
    /// Holds the rendering-save preference shown under a localized label.
    /// </summary>
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [DataContract(Namespace = "")]
    public class RenderingsSettings
    {
        /// <summary>
        /// DefaultValue only informs designers and serializers. With no initializer, the property
        /// itself starts at the enum's zero value.
        /// </summary>
        [DataMember, Display(ResourceType = typeof(My.Resources.Resources), Name = nameof(My.Resources.Resources.Save_Renderings))]
        [LocalizedDescription("Determines whether renderings are saved in the project (required to view renderings after the calculation viewer is closed).")]
        [DefaultValue(typeof(SaveRenderingsSetting), "Always")]
        public SaveRenderingsSetting SaveRenderings { get; set; }

        public override string ToString()
        {
            return "";
        }
    }

    /// <summary>
    /// Holds project-wide daylight parameters. Construction and deserialization both go through
    /// Initialize, and each has a fallback that creates DaylightParameters again if it throws.
    /// </summary>
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [DataContract(Namespace = "")]
    public class ProjectSettings
    {
        [DataMember]
        public DaylightParameters Daylighting { get; set; }

        /// <summary>
        /// Initializes a new instance of ProjectSettings with safe initialization.
        /// </summary>
        public ProjectSettings()
        {
            // A second DaylightParameters creation in the catch block covers exceptions that
            // escape Initialize, so the constructor itself never throws from this path.
            try
            {
                Initialize();
            }
            catch (Exception ex)
            {
                ex.Log("ProjectSettings constructor: Failed to initialize");
                // Ensure Daylighting is available even if other initialization fails
                Daylighting = new DaylightParameters();
            }
        }

        /// <summary>
        /// Performs initialization with robust null checks and error handling.
        /// </summary>
        private void Initialize()
        {
            // Logs and retries the construction on an exception; if the retry also throws, the
            // exception goes to the caller.
            try
            {
                // Safely initialize Daylighting with null check
                Daylighting = new DaylightParameters();
                
                // Verify that Daylighting was actually created
                if (Daylighting == null)
                {
                    "ProjectSettings.Initialize: DaylightParameters constructor returned null, creating fallback".Log();
                    Daylighting = new DaylightParameters();
                }
            }
            catch (Exception ex)
            {
                ex.Log("ProjectSettings.Initialize: Exception creating DaylightParameters");
                "ProjectSettings.Initialize: Using default DaylightParameters due to exception".Log();
                Daylighting = new DaylightParameters();
            }
        }

        /// <summary>
        /// Serializers that skip constructors call this before filling members, so Daylighting is
        /// set even when the incoming data omits it.
        /// </summary>
        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
            try
            {
                Initialize();
            }
            catch (Exception ex)
            {
                ex.Log("ProjectSettings.OnDeserializingMethod: Exception during initialization");
                // Ensure Daylighting is available even if initialization fails during deserialization
                if (Daylighting == null)
                {
                    "ProjectSettings.OnDeserializingMethod: Creating fallback DaylightParameters".Log();
                    Daylighting = new DaylightParameters();
                }
            }
        }

        [OnDeserialized()]
        private void OnDeserializedMethod(StreamingContext context)
        {
        }

        /// <summary>
        /// An empty string keeps the grid from showing the type name for this object.
        /// </summary>
        public override string ToString()
        {
            return "";
        }
    }
}
