/*
 * Holds an id and an integer size as a data contract with an empty namespace; the parameterless
 * constructor leaves Id null and Size zero.
 */
using System.Runtime.Serialization;

namespace Valrefen.Revit
{
    [DataContract(Namespace = "")]
    public class CalculationPointsFileInfo
    {
        public CalculationPointsFileInfo(string id, int size)
        {
            Id = id;
            Size = size;
        }

        public CalculationPointsFileInfo()
        {
        }

        [DataMember]
        public string Id { get; set; }

        [DataMember]
        public int Size { get; set; }
    }
}
