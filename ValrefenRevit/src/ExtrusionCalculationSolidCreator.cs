/*
 * Builds a buffered Revit calculation solid from a set of extrusion definitions and uses it to
 * find the model elements it meets in the host document and in linked documents. The union solid,
 * two shells and two regions are each built lazily on first access from the definitions, buffers
 * and transform given to the constructor. For links, the same solid is rebuilt in each link
 * instance's coordinates before the link document is filtered.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
internal class ExtrusionCalculationSolidCreator
{
    public Autodesk.Revit.DB.Document Document;

    public Transform3 Transform { get; private set; }
    public double BoundaryBuffer { get; private set; }
    public double LowerBuffer { get; private set; }
    public double UpperBuffer { get; private set; }
    public List<ExtrusionDefinition> Definitions { get; private set; }

    private Solid _CalculationSolid;
    public Solid CalculationSolid
    {
        get
        {
            // If UnionSolids returns null, nothing is cached and every access rebuilds all the
            // solids.
            if (_CalculationSolid is null)
            {
                CreateSolids();
            }
            return _CalculationSolid;
        }
    }

    private Solid _OutsideShell;
    public Solid OutsideShell
    {
        get
        {
            if (_OutsideShell is null)
            {
                // The outside shell passes BoundaryBuffer and half of it, and the center shell
                // passes 0 and half of it, both with the clipping-solid material and graphics
                // style; a buffer of 2 thus gives 2 and 1 against 0 and 1.
                _OutsideShell = Document.CreateBufferedShell(Definitions, BoundaryBuffer, BoundaryBuffer * 0.5, Transform, new SolidOptions(Document.GetOrCreateClippingSolidMaterialId(), Document.GetClippingSolidGraphicsStyleId()));
            }
            return _OutsideShell;
        }
    }

    private Solid _CenterShell;
    public Solid CenterShell
    {
        get
        {
            if (_CenterShell is null)
            {
                _CenterShell = Document.CreateBufferedShell(Definitions, 0, BoundaryBuffer * 0.5, Transform, new SolidOptions(Document.GetOrCreateClippingSolidMaterialId(), Document.GetClippingSolidGraphicsStyleId()));
            }
            return _CenterShell;
        }
    }

    private Region3 _CalculationRegion;
    public Region3 CalculationRegion
    {
        get
        {
            if (_CalculationRegion is null)
            {
                // Merges the regions of all definitions; their offsets play no part here.
                _CalculationRegion = Region3.Merge(Definitions.Select(d => d.Region), false);
            }
            return _CalculationRegion;
        }
    }

    private Region3 _BufferedCalculationRegion;
    public Region3 BufferedCalculationRegion
    {
        get
        {
            if (_BufferedCalculationRegion is null)
            {
                // Offsets the merged 2D region by minus half the buffer, for example -1 for a
                // buffer of 2, then maps it back with the inverse of the region's 2D transform.
                var offsetRegion = CalculationRegion.Region2D.Buffer2D(-BoundaryBuffer / 2);
                _BufferedCalculationRegion = offsetRegion.Transform(CalculationRegion.Transform2D.Inverse);
            }
            return _BufferedCalculationRegion;
        }
    }

    public ExtrusionCalculationSolidCreator(Autodesk.Revit.DB.Document doc, IEnumerable<ExtrusionDefinition> extrusions, double BoundaryBuffer = 0, double lowerBuffer = 0, double upperBuffer = 0, Transform3 transform = null)
    {
        this.Document = doc;
        this.Definitions = extrusions.ToList();
        this.Transform = transform;
        this.BoundaryBuffer = BoundaryBuffer;
        this.LowerBuffer = lowerBuffer;
        this.UpperBuffer = upperBuffer;
    }

    private void CreateSolids()
    {
        // Definitions whose buffered solid comes back null are dropped before the union.
        var solids = Definitions.Select(d => Document.CreateBufferedSolid(d, BoundaryBuffer, UpperBuffer, LowerBuffer, Transform, new SolidOptions(Document.GetOrCreateClippingSolidMaterialId(), Document.GetClippingSolidGraphicsStyleId()))).WhereNotNullValrefen();
        _CalculationSolid = Document.UnionSolids(solids);
    }

    internal Solid GetTransformedCalculationSolid(Transform3 transform)
    {
        // Same build as CreateSolids but with the given transform in place of Transform, and the
        // result is not cached.
        var solids = Definitions.Select(d => Document.CreateBufferedSolid(d, BoundaryBuffer, UpperBuffer, LowerBuffer, transform, new SolidOptions(Document.GetOrCreateClippingSolidMaterialId(), Document.GetClippingSolidGraphicsStyleId()))).WhereNotNullValrefen();
        return Document.UnionSolids(solids.ToList());
    }

    /// <summary>
    /// The model elements of the host and of its links that meet the calculation solid, in the
    /// phase where one is given; excludeIds leave host elements out, includeIds (where given) keep
    /// only those, and linkExcludeIds leave out elements of the link documents, by title.
    /// </summary>
    internal List<ElementInfo> GetElementsIntersectingSolid(IEnumerable<LinkedDocumentInfo> links, Phase phase, ICollection<ElementId> excludeIds, ICollection<ElementId> includeIds, Dictionary<string, HashSet<ElementId>> linkExcludeIds)
    {
        var result = new List<ElementInfo>();
        // A null calculation solid gives an empty list, without searching any link.
        if (CalculationSolid == null) return result;
        result.AddRange(ElementsIntersecting(Document, CalculationSolid, phase, excludeIds, includeIds).Select(e => new ElementInfo(e)));
        foreach (var link in links ?? Enumerable.Empty<LinkedDocumentInfo>())
        {
            // Link exclusions are looked up by link document title, so links with the same title
            // share one set; link elements get no phase filter and no include filter.
            var excluded = linkExcludeIds != null && linkExcludeIds.TryGetValue(link.LinkDocument.Title, out var ids) ? ids : null;
            foreach (var instance in link.LinkInstances ?? new List<Instance>())
            {
                // The inverse of the instance transform brings the host-space solid into the link
                // document's coordinates, so a separate solid is built and unioned for every
                // instance.
                var solid = GetTransformedCalculationSolid(instance.GetTransform().Inverse.ToTransform3());
                if (solid == null) continue;
                result.AddRange(ElementsIntersecting(link.LinkDocument, solid, null, excluded, null).Select(e => new ElementInfo(e, link, instance)));
            }
        }
        return result;
    }

    static IEnumerable<Element> ElementsIntersecting(Autodesk.Revit.DB.Document doc, Solid solid, Phase phase, ICollection<ElementId> excludeIds, ICollection<ElementId> includeIds)
    {
        // ToList runs the query while the collector is still alive; returning the lazy query would
        // use the collector after the using declaration disposes it. Only elements whose category
        // maps to Common or Model are kept, and when a phase is given, only those that are
        // Existing or New in it.
        using var collector = new FilteredElementCollector(doc);
        return collector.WhereElementIsNotElementType()
            .WherePasses(new ElementIntersectsSolidFilter(solid))
            .Where(e => e.Category != null && e.Category.ElumToolsCategoryType(true) is Valrefen.Revit.CategoryType.Common or Valrefen.Revit.CategoryType.Model)
            .Where(e => excludeIds == null || !excludeIds.Contains(e.Id))
            .Where(e => includeIds == null || includeIds.Contains(e.Id))
            .Where(e => phase == null || e.GetPhaseStatus(phase.Id) is ElementOnPhaseStatus.Existing or ElementOnPhaseStatus.New)
            .ToList();
    }
}
