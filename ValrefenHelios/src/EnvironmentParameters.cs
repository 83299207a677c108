using System.ComponentModel;
using System.Runtime.Serialization;
using Valrefen.Core;

namespace Valrefen.Helios
{
    /// <summary>
    /// The environment a calculation runs on: its name, description and the transform from the
    /// project's coordinates to the engine's.
    /// </summary>
    [DataContract(Namespace = "")]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class EnvironmentParameters
    {
        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public string Description { get; set; }

        [DataMember]
        [Browsable(false)]
        public Transform3 Transform { get; set; } = Transform3.Identity;

        public override string ToString() => Name ?? "";

        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
            Transform = Transform3.Identity;
        }
    }
}
