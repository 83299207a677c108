/*
 * Data-contract record that pairs a required name and identifier with an optional free-form XML
 * payload.
 */
using System.Runtime.Serialization;
using System.Xml;

[DataContract]
public class CustomData
{
    [DataMember(IsRequired = true)]
    public string Name { get; set; }

    [DataMember(IsRequired = true)]
    public string UniqueIdentifier { get; set; }

    [DataMember]
    public XmlElement AnyData { get; set; }
}
