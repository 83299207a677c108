using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.Serialization;
using System.Runtime.Versioning;

using Autodesk.Revit.Exceptions;
using Autodesk.Revit.UI;

using Valrefen.Core;
using Valrefen.UI;

using Newtonsoft.Json;

using RevitApp = Autodesk.Revit.ApplicationServices.Application;
using RevitDoc = Autodesk.Revit.DB.Document;
using Rvt = Autodesk.Revit.DB;

namespace Valrefen.Revit;

/// <summary>
/// Serialized with DataContract; only members marked DataMember are stored.
/// </summary>
[SupportedOSPlatform("windows")]
[DataContract(Namespace = "")]
public class CalculationDependencyInfo
{
    public CalculationDependencyInfo()
    {
    }

    /// <summary>
    /// Unique ids of the elements in the dependency to know which elements will generate the dependency when they are changed.
    /// </summary>
    [DataMember]
    public HashSet<string> OriginatingElementIds { get; set; } = new HashSet<string>();

    /// <summary>
    /// Unique ids of the calculation points instances.
    /// </summary>
    [DataMember]
    public HashSet<string> CalcPointsInstanceIds { get; set; } = new HashSet<string>();

    /// <summary>
    /// Included element ids, i.e. elements that give rise to this dependency.
    /// </summary>
    [DataMember]
    public HashSet<ElumToolsElementId> IncludedElementIds { get; set; } = new HashSet<ElumToolsElementId>();

    /// <summary>
    /// Update included element ids with the elements currently found in the document
    /// or in the linked documents. Ids whose elements can no longer be found are kept as they are.
    /// </summary>
    public void UpdateIncludedElementIds(RevitDoc doc, List<LinkedDocumentInfo> links)
    {
        // A new set is built and swapped in at the end because IncludedElementIds cannot be
        // changed while it is being enumerated.
        var ids = new HashSet<ElumToolsElementId>();
        foreach (var id in IncludedElementIds)
        {
            try
            {
                if (id.IsLinked)
                {
                    // When no link info is found, nothing is added for this id, so it is dropped
                    // from the set, unlike an element that is missing from a link that was found.
                    var linkDocInfo = doc.GetLinkedDocumentInfo(id.LinkElementUniqueId, links);
                    if (linkDocInfo != null)
                    {
                        var linkedElement = linkDocInfo.LinkDocument.GetElement(id.UniqueId);
                        if (linkedElement == null)
                        {
                            // Element does not exist any more in the link document.
                            // Use original id instead (which is an id within the link document).
                            ids.Add(id);
                        }
                        else
                        {
                            // Use the id of the element found in the link document.
                            ids.Add(new ElumToolsElementId(linkedElement, linkDocInfo));
                        }
                    }
                }
                else
                {
                    var element = doc.GetElement(id.UniqueId);
                    if (element == null)

                    {
                        // Element does not exist any more in the document.
                        // Use original id instead.
                        ids.Add(id);
                    }
                    else
                    {
                        // Use the id of the element found in the document.
                        ids.Add(new ElumToolsElementId(element));
                    }
                }
            }
            catch (Autodesk.Revit.Exceptions.ArgumentException ae)
            {
                ae.Log(ExceptionMode.Log, "Could not update dependency included element ids.");
            }
        }
        // Values built from one id that end up equal are merged into one entry in the set.
        IncludedElementIds = ids;
    }
}
