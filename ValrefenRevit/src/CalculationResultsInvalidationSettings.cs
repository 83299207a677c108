/*
 * Holds two user settings for resetting calculation results after model changes, serialized as
 * data members with an empty contract namespace and shown as an expandable object through its type
 * converter.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using Valrefen.Core;
using Valrefen.Revit.My.Resources;
using Newtonsoft.Json;
using CS = System.Runtime.Serialization;

namespace Valrefen.Revit
{
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [CS.DataContract(Namespace = "")]
    public class CalculationResultsInvalidationSettings
    {
        /// <summary>
        /// Each DefaultValue matches its property initializer; both are true and must change
        /// together to stay in step.
        /// </summary>
        [CS.DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Reset_Invalid_Results))]
        [LocalizedDescription("Reset calculation results when they are no longer valid due to changes in the model (e.g. adding/deleting luminaires).")]
        [DefaultValue(true)]
        public bool Enabled { get; set; } = true;

        [CS.DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Show_Alerts))]
        [LocalizedDescription("Show alerts when invalid results are about to be reset.  Allows you to reset/preserve the results on a case-by-case basis.")]
        [DefaultValue(true)]
        public bool ShowAlerts { get; set; } = true;

        /// <summary>
        /// An empty string leaves no summary text wherever the object itself is shown as a string.
        /// </summary>
        public override string ToString()
        {
            return string.Empty;
        }
    }
}
