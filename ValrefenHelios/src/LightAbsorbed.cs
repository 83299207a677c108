/*
 * Holds the radiosity stopping settings as one preset accuracy plus separate interior and exterior
 * stopping criteria, in an object that raises property changes and is serialized by data contract.
 * Choosing a preset through Accuracy writes both criteria from StoppingCriterion. Initialize
 * supplies the Medium defaults at construction and again just before deserialization fills the
 * stored members.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;
using Valrefen.Core;

namespace Valrefen.Helios
{
    /// <summary>
    /// The share of the emitted light that the radiosity calculation absorbs before it stops. The
    /// stopping criteria are the shares still unabsorbed: High (99 %) stops at 0.01.
    /// </summary>
    [DataContract(Namespace = "")]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class LightAbsorbed : NotifyPropertyChangedBase
    {
        public LightAbsorbed()
        {
            Initialize();
        }

        /// <summary>
        /// Writes the fields directly, so neither SetProperty nor the Accuracy setter's rewrite of
        /// the criteria runs here.
        /// </summary>
        private void Initialize()
        {
            _Accuracy = LightAbsorbedAccuracy.Medium;
            // StoppingCriterion divides the cast enum value by 100.0 so the division is not
            // integer division; a value of 95 would give 1 - 0.95 = 0.05.
            _InteriorStoppingCriterion = StoppingCriterion(LightAbsorbedAccuracy.Medium);
            _ExteriorStoppingCriterion = StoppingCriterion(LightAbsorbedAccuracy.Medium);
        }

        /// <summary>
        /// The unabsorbed share that a preset accuracy stops at.
        /// </summary>
        public static double StoppingCriterion(LightAbsorbedAccuracy accuracy) => 1.0 - (int)accuracy / 100.0;

        private LightAbsorbedAccuracy _Accuracy;
        [DataMember]
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Accuracy")]
        [DefaultValue(LightAbsorbedAccuracy.Medium)]
        public LightAbsorbedAccuracy Accuracy
        {
            get => _Accuracy;
            set
            {
                // A preset sets both criteria; Custom keeps the ones entered.
                if (SetProperty(ref _Accuracy, value) && value != LightAbsorbedAccuracy.Custom)
                {
                    // Going through the criterion setters means these values also pass Bound(0, 1)
                    // and SetProperty.
                    InteriorStoppingCriterion = StoppingCriterion(value);
                    ExteriorStoppingCriterion = StoppingCriterion(value);
                }
            }
        }

        private double _InteriorStoppingCriterion;
        [DataMember]
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Stopping_Criterion")]
        public double InteriorStoppingCriterion
        {
            get => _InteriorStoppingCriterion;
            // Setting a criterion here does not switch Accuracy to Custom, so a preset can stand
            // beside criteria it would not give.
            set => SetProperty(ref _InteriorStoppingCriterion, value.Bound(0, 1));
        }

        private double _ExteriorStoppingCriterion;
        [DataMember]
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Stopping_Criterion")]
        public double ExteriorStoppingCriterion
        {
            get => _ExteriorStoppingCriterion;
            set => SetProperty(ref _ExteriorStoppingCriterion, value.Bound(0, 1));
        }

        /// <summary>
        /// An empty string replaces the default type name as the object's text.
        /// </summary>
        public override string ToString() => "";

        /// <summary>
        /// Runs before stored members are read, so a member missing from the data keeps its
        /// Initialize value instead of its type's default.
        /// </summary>
        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
            Initialize();
        }
    }
}
