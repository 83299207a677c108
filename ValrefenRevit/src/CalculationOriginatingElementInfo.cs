/*
 * Pairs a calculation id with the id of the element it originates from, as a data contract whose
 * empty namespace lets both string members serialize without an XML namespace.
 */
using System.Runtime.Serialization;

namespace Valrefen.Revit
{
    [DataContract(Namespace = "")]
    public class CalculationOriginatingElementInfo
    {
        public CalculationOriginatingElementInfo(string originatingElementId, string calculationId)
        {
            OriginatingElementId = originatingElementId;
            CalculationId = calculationId;
        }

        /// <summary>
        /// Leaves both ids null until the setters fill them.
        /// </summary>
        public CalculationOriginatingElementInfo() 
        {
        }

        [DataMember]
        public string OriginatingElementId { get; set; }

        [DataMember]
        public string CalculationId { get; set; }
    }
}
