/*
 * Holds the unique id, name, calculation mode, rendering size and rendering unique id for one set
 * of calculation points, as a data contract that DataContractSerializer can serialize.
 */
using System.Runtime.Serialization;


namespace Valrefen.Revit;

/// <summary>
/// An empty Namespace means the serialized contract and its members carry no XML namespace.
/// </summary>
[DataContract(Namespace = "")]
public class CalcPointsRenderingInfo
{
    [DataMember]
    public string CalcPointsUniqueId { get; set; }

    [DataMember]
    public string CalcPointsName { get; set; }

    [DataMember]
    public CalculationMode CalcPointsMode { get; set; }

    [DataMember]
    public int RenderingSize { get; set; }

    [DataMember]
    public string RenderingUniqueId { get; set; }

    public CalcPointsRenderingInfo()
    {
    }

    public CalcPointsRenderingInfo(string calcPointsUniqueId,
                                   string calcPointsName,
                                   CalculationMode calcPointsMode,
                                   int renderingSize,
                                   string renderingUniqueId)
    {
        CalcPointsUniqueId = calcPointsUniqueId;
        CalcPointsName = calcPointsName;
        CalcPointsMode = calcPointsMode;
        RenderingSize = renderingSize;
        RenderingUniqueId = renderingUniqueId;
    }
}
