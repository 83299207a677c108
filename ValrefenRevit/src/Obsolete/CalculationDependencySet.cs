/*
 * Stores one calculation's record for data contract serialization: an id string, a calculation
 * mode, the ids of the elements it depends on, and the ids of the elements holding its results.
 * GetUpdatedDependencies builds a fresh copy whose ids are re-read from the current host document
 * or its loaded links, so stale ids are refreshed before the record is used again.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Runtime.Versioning;
using System.Xml;
using Autodesk.Revit.DB;
using Valrefen.Core;


namespace Valrefen.Revit.Obsolete
{
    [SupportedOSPlatform("windows")]
    [DataContract(Namespace = "")]
    public class CalculationDependencySet
    {
        /// <summary>
        /// Ids of the elements the calculation was based on. Because this is a HashSet, adding an
        /// id equal to one already present has no effect.
        /// </summary>
        [DataMember]
        public HashSet<ElumToolsElementId> Dependencies { get; set; } = new HashSet<ElumToolsElementId>();

        [DataMember]
        public HashSet<ElumToolsElementId> CalculationResults { get; set; } = new HashSet<ElumToolsElementId>();

        /// <summary>
        /// When the object is created with new, both sets start empty through their property
        /// initializers.
        /// </summary>
        public CalculationDependencySet()
        {
            // Empty Constructor required for DataContract
        }

        [DataMember]
        public string CalculationId { get; set; }

        [DataMember]
        public CalculationMode CalculationMode { get; set; }

        public CalculationDependencySet GetUpdatedDependencies(Autodesk.Revit.DB.Document doc)
        {
            // Fetched once and passed to every GetLinkedDocumentInfo call, so the loaded links are
            // not gathered again for each id.
            List<LinkedDocumentInfo> linkedDocs = doc.GetLoadedLinkedDocuments();

            CalculationDependencySet newSet = new Obsolete.CalculationDependencySet();

            newSet.CalculationId = this.CalculationId;

            newSet.CalculationMode = this.CalculationMode;

            // A dependency whose element can't be found is kept unchanged, so the new set still
            // lists it. A found element is replaced by an id rebuilt from the live element,
            // carrying its link info when it is linked.
            foreach (ElumToolsElementId dep in this.Dependencies)
            {
                try
                {
                    if (dep.IsLinked)
                    {
                        LinkedDocumentInfo linkedDoc = doc.GetLinkedDocumentInfo(dep.LinkElementUniqueId, linkedDocs);

                        // The null-conditional steps send a missing link or a missing link
                        // document to the not-found branch instead of throwing.
                        Element element = linkedDoc?.LinkDocument?.GetElement(dep.UniqueId);

                        if (element == null)
                        {
                            newSet.Dependencies.Add(dep);
                        }
                        else
                        {
                            newSet.Dependencies.Add(new ElumToolsElementId(element, linkedDoc));
                        }
                    }
                    else
                    {
                        Element element = doc.GetElement(dep.UniqueId);

                        if (element == null)
                        {
                            newSet.Dependencies.Add(dep);
                        }
                        else
                        {
                            newSet.Dependencies.Add(new ElumToolsElementId(element));
                        }
                    }
                }
                catch (Autodesk.Revit.Exceptions.ArgumentException x)
                {
                    // A Revit ArgumentException drops only this id. It is logged and the loop goes
                    // on, so the returned set leaves it out.
                    x.Log(ExceptionMode.Log, "Could not update dependency info.");
                }
            }

            // Calculation Results
            foreach (ElumToolsElementId ele in this.CalculationResults)
            {
                // Unlike dependencies, a result whose link or element is gone is not copied. For
                // example, three results where one element was deleted give a new set of two.
                try
                {
                    if (ele.IsLinked)
                    {
                        LinkedDocumentInfo linkedDoc = doc.GetLinkedDocumentInfo(ele.LinkElementUniqueId, linkedDocs);

                        if (linkedDoc != null)
                        {
                            Element element = linkedDoc.LinkDocument.GetElement(ele.UniqueId);

                            if (element != null)
                            {
                                newSet.CalculationResults.Add(new ElumToolsElementId(element, linkedDoc));
                            }
                        }
                    }
                    else
                    {
                        Element element = doc.GetElement(ele.UniqueId);

                        if (element != null)
                        {
                            newSet.CalculationResults.Add(new ElumToolsElementId(element));
                        }
                    }
                }
                catch (Autodesk.Revit.Exceptions.ArgumentException x)
                {
                    x.Log(ExceptionMode.Log, "Could not update dependency info.");
                }
            }

            // The original instance is left as it was, so callers must use the returned set.
            return newSet;
        }
    }
}
