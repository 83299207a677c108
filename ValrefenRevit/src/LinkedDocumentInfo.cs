/*
 * Relates a linked document to its host: the linked Document, the host's RevitLinkInstance
 * elements that show it, and their link type. One constructor takes the linked document and later
 * takes the type from the first matching instance; the other takes the link type and looks up the
 * linked document by the type's name. Instances and type are found on first access and cached.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Valrefen.Core;

namespace Valrefen.Revit
{
	[System.Runtime.Versioning.SupportedOSPlatform("windows")]
	public class LinkedDocumentInfo
	{
	    List<Instance> _LinkInstances;

	    /// <summary>
	    /// Constructor.
	    /// </summary>
	    /// <param name="host"></param>
	    /// <param name="linkedDocument"></param>
	    public LinkedDocumentInfo(Document host, Document linkedDocument)
	    {
	    	HostDocument = host;
	    	LinkDocument = linkedDocument;
	    }
	    RevitLinkType _LinkElement;
	    public LinkedDocumentInfo(Document host, RevitLinkType link)
	    {
	    	HostDocument = host;
	    	_LinkElement = link;
	    	LinkDocument = HostDocument.GetLinkedDocument(LinkElement.Name);
	    }

		public Document HostDocument { get; set; }
		public Document LinkDocument { get; set; }
		void InitializeLinkInstances()
		{
			// With no linked document the list is left null, so LinkInstances returns null and
			// tries again on each access.
			if (LinkDocument != null)
			{
				using (var collector = new FilteredElementCollector(HostDocument))
				{
					collector.OfCategory(BuiltInCategory.OST_RvtLinks);
					// Unloaded links return no document, so they drop out; only instances whose
					// loaded document equals LinkDocument remain.
					var linkInstances = collector.OfType<RevitLinkInstance>().WhereNullable(x => x.GetLinkDocument()?.Equals(LinkDocument));
					_LinkInstances = linkInstances.Cast<Instance>().ToList();
				}
			}
		}
	    public List<Instance> LinkInstances
	    {
	        get
	        {
	            if (_LinkInstances == null)
	            {
	            	InitializeLinkInstances();
	            }
	            return _LinkInstances;
	        }
	    }
	    public RevitLinkType LinkElement
	    {
	        get
	        {
	        	if (_LinkElement == null)
	        	{
	        		// Taken from the first matching instance; stays null while none are found, so
	        		// it is looked up again next time.
	        		_LinkElement = LinkInstances.FirstOrDefault()?.GetInstanceType();
	        	}
	            return _LinkElement;
	        }
	    }
	}
}
