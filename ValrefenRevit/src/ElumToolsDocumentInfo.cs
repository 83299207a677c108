/*
 * Keeps one info object per open Revit document in a static dictionary, holding values that are
 * costly to find: the path name, the calc-points family symbol ids, a transient display manager,
 * an updaters flag, and the clipping-solid material and graphics style ids. GetOrCreate always
 * builds a new instance, copying the old entry's state into it, and stores that instance. Lazy
 * getters write the instance back into the dictionary once they fill a field. Calc-point symbols
 * are found by their stored unique id first, then by family and type name, and can then be loaded,
 * with inactive symbols activated in a transaction.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Valrefen.Core;
using Material = Autodesk.Revit.DB.Material;

namespace Valrefen.Revit
{
	[System.Runtime.Versioning.SupportedOSPlatform("windows")]
	public sealed class ElumToolsDocumentInfo
	{
        /// <summary>
        /// Keyed by Document; an entry leaves only through Remove, so entries for closed documents
        /// stay until Remove is called.
        /// </summary>
        static Dictionary<Document, ElumToolsDocumentInfo> Cache { get; set; } = new Dictionary<Document, ElumToolsDocumentInfo>();
        Document Doc;
        string _PathName;
		public static bool Exists(Document doc)
		{
			return Cache.ContainsKey(doc);
		}

		public static ElumToolsDocumentInfo GetOrCreate(Document doc)
		{
			ElumToolsDocumentInfo info = null;
			// An existing entry is never returned as is: a new instance copies its state, so
			// cached ids, the flag and the display manager carry over.
			if (Cache.TryGetValue(doc, out info))
			{
				info = new ElumToolsDocumentInfo(doc, info);
			}
			else
			{
				info = new ElumToolsDocumentInfo(doc);
			}
            // Whichever branch ran, the returned instance is now the cached one for this document.
            Cache[doc] = info;
			return info;
		}
        
        public static bool Remove(Document doc)
        {
            return Cache.Remove(doc);
        }
        
        Dictionary<CalcPointsFamilyKind, string> CalcPointsFamilySymbolUniqueIds = new Dictionary<CalcPointsFamilyKind, string>();
        
        /// <summary>
        /// Used only when the document has no cache entry, so a new display manager is built once
        /// per entry and then handed on by the copy constructor.
        /// </summary>
        ElumToolsDocumentInfo(Document doc)
        {
            Doc = doc;
            _CalcPointsResultsDisplay = new CalcPointsTransientDisplayManager(Doc);
        }
        
        ElumToolsDocumentInfo(Document doc, ElumToolsDocumentInfo info)
        {
        	Doc = doc;
        	// The dictionary is assigned by reference, so old and new instances share one map, and
        	// symbol ids stored through either are seen by both.
        	CalcPointsFamilySymbolUniqueIds = info.CalcPointsFamilySymbolUniqueIds;
        	_CalcPointsResultsDisplay = info._CalcPointsResultsDisplay;
        	UpdatersRegistered = info.UpdatersRegistered;
        	// Reading info.PathName makes the old instance read Doc.PathName if it has not yet
        	// done so, so the path fixed at that first read is carried forward.
        	_PathName = info.PathName;
        	_ClippingSolidMaterialId = info._ClippingSolidMaterialId;
        	_ClippingSolidGraphicsStyleId = info._ClippingSolidGraphicsStyleId;
        }
        
        // The path could change when Revit does an undo/redo.
        public string PathName
        {
        	get
        	{
        		// Only null triggers the read, so an empty path is cached like any other value.
        		if (_PathName == null)
        		{
        			_PathName = Doc.PathName;
        		}
        		return _PathName;
        	}
        }
        
        public string ElumToolsDocumentNameId
        {
        	get
        	{
        		// A document with no saved path is identified by its title instead.
        		if (String.IsNullOrEmpty(PathName))
        		{
        			return Doc.Title;
        		}
        		return PathName;
        	}
        }

        bool _UpdatersRegistered;
        public bool UpdatersRegistered
        {
            get
            {
                return _UpdatersRegistered;
            }
            set
            {
                _UpdatersRegistered = value;
				// Update cache.
				Cache[Doc] = this;
            }
        }

        /// <summary>
        /// Gets/Loads the CalcPointsFamily family symbol. Returns null if it can't be loaded.
        /// </summary>
        /// <param name="kind"></param>
        /// <param name="load"></param>
        /// <returns></returns>
        public FamilySymbol get_CalcPointsFamilySymbol(CalcPointsFamilyKind kind, bool load)
        {
            FamilySymbol familySymbol;
            // Check if we have the family unique id symbol stored.
            if (CalcPointsFamilySymbolUniqueIds.GetValueOrDefaultValrefen(kind) == null)
            {
                familySymbol = GetOrLoadCalcPointsSymbol(kind, load);
            }
            else
            {
                // Validate against Revit.
                familySymbol = Doc.GetElement(CalcPointsFamilySymbolUniqueIds[kind]) as FamilySymbol;
                if (familySymbol == null)
                {
                    //No family found, so load.
                    familySymbol = GetOrLoadCalcPointsSymbol(kind, load);
                }
            }
            // Update the dictionary IF We have a symbol, otherwise leave the dictionary
            // as is so later on if the user has loaded the family, we will get it.
            if (familySymbol != null)
            {
                // Stored so the next call resolves by id and skips the collector scan.
                CalcPointsFamilySymbolUniqueIds[kind] = familySymbol.UniqueId;
            }
            return familySymbol;
        }

        private FamilySymbol GetOrLoadCalcPointsSymbol(CalcPointsFamilyKind kind, bool load)
        {
            var familyName = kind.get_FamilyName();
            var symbolName = kind.get_FamilySymbolName();
            // Get family in Revit
            var familySymbol = GetCalcPointsSymbol(familyName, symbolName);
            // get or load.
            if (familySymbol == null && load)
            {
                // The collector is searched again only when loading reports success; otherwise
                // null is returned.
                if (Doc.LoadCalcPointsFamily(kind))
                {
                    familySymbol = GetCalcPointsSymbol(familyName, symbolName);
                }
            }
            return familySymbol;
        }
        private FamilySymbol GetCalcPointsSymbol(string familyName, string symbolName)
        {
            using (FilteredElementCollector coll = new FilteredElementCollector(Doc))
            {
                coll.OfClass(typeof(FamilySymbol));
                coll.OfCategory(BuiltInCategory.OST_GenericModel);
                // Exact match on both family and type name, with null names compared as empty
                // strings.
                FamilySymbol symbol = coll.Cast<FamilySymbol>().FirstOrDefault(s => (s.FamilyName ?? "") == (familyName ?? "") && (s.Name ?? "") == (symbolName ?? ""));
                if (symbol == null)
                {
                    // If no type name matches, the first symbol of the family in collector order
                    // is used, so a family whose types are named differently still resolves.
                    symbol = coll.Cast<FamilySymbol>().FirstOrDefault(s => (s.FamilyName ?? "") == (familyName ?? ""));
                }
                // Compares false when symbol is null, so no transaction runs then; Revit needs a
                // symbol to be active before instances of it are placed.
                if (symbol?.IsActive == false)
                {
                    RevitTransactionWrapper.InvokeTransaction(Doc, () => { symbol?.Activate(); }, "Activate calc points symbol.");
                }
                return symbol;
            }
        }

        CalcPointsTransientDisplayManager _CalcPointsResultsDisplay;
        public CalcPointsTransientDisplayManager CalcPointsResultsDisplay
        {
            get
            {
                return _CalcPointsResultsDisplay;
            }
        }
        
		ElementId _ClippingSolidMaterialId;
		public ElementId ClippingSolidMaterialId
		{
			get
			{
				// InvalidElementId is not null, so the result for linked or family documents is
				// cached too and not looked up again.
				if (_ClippingSolidMaterialId == null)
				{
					_ClippingSolidMaterialId = GetOrCreateClippingSolidMaterialId();
					Cache[Doc] = this;
				}
				return _ClippingSolidMaterialId;
			}
		}
		
		ElementId GetOrCreateClippingSolidMaterialId()
		{
			// Linked and family documents get an invalid id, and no material is created in them.
			if (Doc.IsLinked || Doc.IsFamilyDocument) return ElementId.InvalidElementId;
			var checkName = "ElumTools Ignore";
			var existingMaterials = Doc.GetMaterialElements().Where( x => (x.Name ?? "") == (checkName ?? ""));
			// An existing material with this exact name is reused, so repeated calls add no
			// duplicates.
			if (!existingMaterials.IsNullOrEmptyValrefen()) return existingMaterials.First().Id;
			return
				RevitTransactionWrapper.InvokeTransaction(Doc,
				                                          () => Material.Create(Doc, checkName),
				                                          "Create Clipping Solid Material",
				                                          "Could not Create Clipping Solid Material"
				                                         );
		}
		
		ElementId _ClippingSolidGraphicsStyleId;
		public ElementId ClippingSolidGraphicsStyleId
		{
			get
			{
				if (_ClippingSolidGraphicsStyleId == null)
				{
					// The projection graphics style of the Rooms category is tried first.
					GraphicsStyle style =
						Doc.Settings
						.Categories
						.get_Item(BuiltInCategory.OST_Rooms)
						.GetGraphicsStyle(GraphicsStyleType.Projection);
					if (style != null)
					{
						_ClippingSolidGraphicsStyleId = style.Id;
					}
					else
					{
						// Fallback to furniture.
						GraphicsStyle style2 =
							Doc.Settings
							.Categories
							.get_Item(BuiltInCategory.OST_Furniture)
							.GetGraphicsStyle(GraphicsStyleType.Projection);
						_ClippingSolidGraphicsStyleId = style2.Id;
					}
					
					// Update cache.
					Cache[Doc] = this;
					
				}
				return _ClippingSolidGraphicsStyleId;
			}
		}
	}
}
