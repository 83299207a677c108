/*
 * Wraps a Revit Document and caches its path, read once through the document's cached info object.
 * It names the document by that path, or by its title when the path is empty.
 */
using Autodesk.Revit.DB;
using System;

namespace Valrefen.Revit
{
	[System.Runtime.Versioning.SupportedOSPlatform("windows")]
	public class RevitDocument
	{
		string _Path;

		public RevitDocument(Document document)
		{
			Document = document;
		}
		public Document Document { get; set; }

		public string Path
		{
			get
			{
				// Once read, even an empty path is kept, so later changes to the document's path
				// are not seen here.
				if (_Path == null)
				{
					var info = Document.ElumToolsInfo();
					_Path = info.PathName;
					return _Path;
                }
				return _Path;
			}
		}
        public string ElumToolsDocumentNameId
        {
            get
            {
                // Unsaved documents have no path, so the title serves as the name, as in
                // ElumToolsDocumentInfo.
                if (String.IsNullOrEmpty(Path))
                {
                    return Document.Title;
                }
                return Path;
            }
        }
		internal Element GetElement(ElementId id)
		{
			return Document.GetElement(id);
		}
	}
}
