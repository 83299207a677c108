/*
 * Groups the export options for a room or space calculation: a view-visibility filter flag, how
 * several rooms or spaces are combined, and the nested BooleanMode category rules. The constructor
 * and the deserialization hook both run Initialize, so BooleanMode always starts as a fresh
 * default instance that stored data may then overwrite.
 */
using Valrefen.Core;
using Valrefen.Revit.My.Resources;

using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace Valrefen.Revit
{
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [DataContract(Namespace = "")]
    public class SpatialElementExportSettings
    {
        #region Serializable Properties

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Filter_by_View_Visibility))]
        [LocalizedDescriptionAttribute("Determines whether elements are included in the calculations based on visiblity in the ElumTools Working View.")]
        [DefaultValue(false)]
        public bool FilterByViewVisibility { get; set; }

        /// <summary>
        /// DefaultValue is metadata only; Initialize does not set this property, so a new instance
        /// holds the enum's zero value.
        /// </summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Multiple_Rooms_Spaces_Mode))]
        [LocalizedDescriptionAttribute("Determines whether multiple rooms/spaces are calculated independently of each other (isolated) or all together (combined).")]
        [DefaultValue(typeof(CalculateMultipleElementsMode), "None")]
        public CalculateMultipleElementsMode MultipleElementsMode { get; set; }

        /// <summary>
        /// Carries no DefaultValue, since the default is a whole object built by Initialize.
        /// </summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Advanced))]
        [LocalizedDescriptionAttribute("Determines how elements (by category) are included when they intersect the calculation volume.")]
        public SpatialElementBooleanModeSettings BooleanMode { get; set; }

        #endregion

        #region Constructors

        public SpatialElementExportSettings()
        {
            Initialize();
        }

        void Initialize()
        {
            // Each call replaces BooleanMode with a new instance carrying its own defaults.
            BooleanMode = new SpatialElementBooleanModeSettings();
        }

        #endregion

        public override string ToString()
        {
            return "";
        }

        #region OnDeserializing

        /// <summary>
        /// Runs before members are read because the serializer skips constructors; data without a
        /// BooleanMode member then still yields a non-null default.
        /// </summary>
        [OnDeserializing]
        void OnDeserializingMethod(StreamingContext context)
        {
            Initialize();
        }

        #endregion

        #region OnDeserialized

        [OnDeserialized]
        void OnDeserializedMethod(StreamingContext context)
        {
        }

        #endregion
    }
}
