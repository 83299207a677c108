using System.Runtime.Serialization;

namespace Valrefen.Core.Serialization
{
    /// <summary>
    /// The saved form of a data object together with the version of the data.
    /// </summary>
    [DataContract(Namespace = "", Name = "ValrefenDataContractSerializationObject_Of_{0}")]
    public class ValrefenDataContractSerializationObject<T>
    {
        public ValrefenDataContractSerializationObject() { }

        public ValrefenDataContractSerializationObject(Version dataVersion, T dataObject)
        {
            DataVersion = dataVersion;
            DataObject = dataObject;
        }

        public Version DataVersion { get; set; }

        /// <summary>
        /// DataVersion must be set before serializing; a malformed version string fails the read.
        /// </summary>
        [DataMember(Order = 0, Name = "DataVersion")]
        private string Version
        {
            get => DataVersion.ToString();
            set => DataVersion = new Version(value);
        }

        [DataMember(Order = 1)]
        public T DataObject { get; set; }
    }
}
