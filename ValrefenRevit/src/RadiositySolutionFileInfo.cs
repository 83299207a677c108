/*
 * Serializable record pairing a radiosity solution file's id with its integer size, written under
 * an empty data contract namespace.
 */
using Valrefen.Helios;
using System.Runtime.Serialization;

namespace Valrefen.Revit;

[DataContract(Namespace = "")]
public class RadiositySolutionFileInfo
{
    public RadiositySolutionFileInfo()
    {
    }
    public RadiositySolutionFileInfo(string id, int size)
    {
        Id = id;
        Size = size;
    }
    [DataMember]
    public string Id { get; set; }
    [DataMember]
    public int Size { get; set; }
}
