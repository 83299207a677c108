/*
 * A static, process-wide cache of calculation point definitions and of 3D views keyed by linked
 * document. The definitions list is read from the first document passed in and reused until Clear
 * resets both caches. Element lookups either wrap the element directly or search that cached list
 * for definitions associated with it.
 */
using Valrefen.UI;
using Autodesk.Revit.DB;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public sealed class ElumToolsCommandCache
    {
        private ElumToolsCommandCache()
        {
        }
        public static Dictionary<Document, View3D> LinkedModelGeometryViews = new();
        public static void Clear()
        {
            // Once filled, the definitions getter ignores its document argument, so only this
            // reset lets a different document be read.
            _CalcPointsDefinitionInstances = null; LinkedModelGeometryViews = new();
        }
        private static List<CalcPointsDefinitionInstance> _CalcPointsDefinitionInstances = null;
        public static List<CalcPointsDefinitionInstance> get_CalcPointsDefinitionInstances(Document document)
        {
            if (_CalcPointsDefinitionInstances == null)
                _CalcPointsDefinitionInstances = document.GetCalcPointsDefinitions().ToList();
            return _CalcPointsDefinitionInstances;
        }
        public static IEnumerable<CalcPointsDefinitionInstance> GetCalcPointsDefinitionInstances(IEnumerable<Element> elements)
        {
            // Results from all elements are flattened, and duplicates are dropped by the
            // instance's UniqueId, keeping the first occurrence.
            return elements.SelectMany(e => GetCalcPointsDefinitionInstances(e)).DistinctBy(i => i.Instance.UniqueId);
        }
        public static IEnumerable<CalcPointsDefinitionInstance> GetCalcPointsDefinitionInstances(Element element)
        {
            var ci = CalcPointsDefinitionInstance.Create(element);
            if (ci == null)
            {
                // Fallback for an element that is not itself a definition: match it by UniqueId
                // against each definition's associated elements, comparing null ids as empty
                // strings.
                return get_CalcPointsDefinitionInstances(element.Document).Where(d => d.AssociatedElements?.Any(e => (e?.Element?.UniqueId ?? "") == (element?.UniqueId ?? "")) == true).ToList();
            }
            return new[] { ci };
        }
    }
}
