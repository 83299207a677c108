/*
 * Holds the user options for luminaires: whether they are included, whether validation alerts
 * show, color filter and color temperature handling, how luminous areas are displayed and how
 * bright they look, subdivision, and parameter mode. The constructor and data-contract
 * deserialization both run Initialize, so a new object and one read from stored data start from
 * the same defaults. The Display, description and DefaultValue attributes give each property a
 * localized name, a description and a default for display and editing, and the type converter lets
 * the whole object expand as a nested property.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Runtime.Serialization;
using Valrefen.Revit.My.Resources;
using Valrefen.Core;
using Valrefen.Helios;

namespace Valrefen.Revit
{
    /// <summary>
    /// Settings for how luminaires are handled in photometric calculations and rendering.
    /// </summary>
    [System.ComponentModel.TypeConverterAttribute(typeof(Valrefen.Core.SerializableExpandableObjectConverter))]
    [DataContract(Namespace = "")]
    public class LuminaireSettings
    {
        public LuminaireSettings()
        {
            Initialize();
        }

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Include_Luminaires")]
        [LocalizedDescription("Determines whether luminaires are included in the calculations.")]
        [DefaultValue(true)]
        public bool IncludeLuminaires { get; set; }


        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Show_Luminaire_Validation_Alerts")]
        [LocalizedDescription("Show alerts when invalid luminaires are detected during calculation.")]
        [DefaultValue(true)]
        public bool ShowLuminaireAlerts { get; set; }


        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Enable_Color_Filters")]
        [LocalizedDescription("Determines whether luminaire color filters are accounted for in the rendering.  This setting affects calculated results.")]
        [DefaultValue(true)]
        public bool EnableColorFilters { get; set; }


        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Enable_Color_Temperature")]
        [LocalizedDescription("Determines whether luminaire color temperature is accounted for in the rendering.  This setting has little to no effect on calculated results.")]
        [DefaultValue(false)]
        public bool EnableColorTemperature { get; set; }


        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Luminous_Area_Display_Mode")]
        [LocalizedDescription("Determines how to display the luminous area of luminaires in the rendering.  This setting has little to no effect on calculated results.")]
        [DefaultValue(LuminousShapeDisplayMode.Materials)]
        public LuminousShapeDisplayMode LuminousShapeDisplayMode { get; set; }


        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Luminous_Area_Luminance_Factor")]
        [LocalizedDescription("Determines how brightly luminous areas of luminaires appear in the rendering.  This setting has little to no effect on calculated results.")]
        [DefaultValue(10000d)]
        public double LuminousAreaLuminanceFactor { get; set; }


        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Subdivision")]
        [LocalizedDescription("Determines how luminaires are discretized to approximate area soures.")]
        public LuminaireSubdivisionSettings Subdivision { get; set; }


        [DataMember]
        [Display(Name = "Parameter Mode")]
        [Description("Select which parameters are associated with project luminaires.")]
        [DefaultValue(LuminaireParameterMode.Required)]
        public LuminaireParameterMode ParameterMode { get; set; }


        /// <summary>
        /// Sets each property to the value named in its DefaultValue attribute, because
        /// DefaultValueAttribute only describes a default and assigns nothing; changing a default
        /// means changing both the attribute and this method.
        /// </summary>
        private void Initialize()
        {
            IncludeLuminaires = true;
            LuminousShapeDisplayMode = LuminousShapeDisplayMode.Materials;
            LuminousAreaLuminanceFactor = 10000.0;
            EnableColorFilters = true;
            EnableColorTemperature = false;
            ShowLuminaireAlerts = true;
            // Subdivision has no DefaultValue attribute. A new instance is made here, so each
            // settings object gets its own subdivision settings. A stored value read during
            // deserialization replaces it.
            Subdivision = new LuminaireSubdivisionSettings();
            ParameterMode = LuminaireParameterMode.Required;
        }

        public override String ToString()
        {
            return "";
        }

        /// <summary>
        /// Data-contract deserialization does not run the constructor. Running Initialize before
        /// the stored members are read means any member missing from the data keeps its default
        /// here instead of false, zero or null.
        /// </summary>
        [OnDeserializing]
        void OnDeserializingMethod(StreamingContext context)
        {
            Initialize();
        }

        [OnDeserialized]
        void OnDeserializedMethod(StreamingContext context)
        {
        }
    }

}
