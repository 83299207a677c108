/*
 * Extension methods that reach ElumTools data and Revit elements from Document, Element, View,
 * Reference and related types. Element lookups accept plain unique ids, ElementIds and "link
 * instance|element" link ids, and follow link ids into loaded linked documents through
 * GetLoadedLinkedDocuments. Working views are found by a per-kind name from ApplicationData and
 * are created through InvokeTransaction when missing. A document counts as initialized only once
 * the project information drafting view stores a version. Calc points families are loaded from
 * files and their symbols are read through ElumToolsInfo, while the per-element get/set pairs
 * forward to ExtensibleStorage.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.UI;
using System.Runtime.Versioning;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Helios;
using Valrefen.Revit.Obsolete;
using Transform3 = Valrefen.Core.Transform3;
using Material = Autodesk.Revit.DB.Material;
using Definition = Valrefen.Core.CalcPoints.Definition;
using Valrefen.Core.Obsolete.CalcPoints;

namespace Valrefen.Revit;

/// <summary>
/// Extension methods on Revit types: the ElumTools data a document, view or element carries
/// (extensible storage, view parameters, working views, calc points families) and conversions
/// between Revit and Valrefen geometry.
/// </summary>
[SupportedOSPlatform("windows")]
public static partial class RevitExtensions
{
    /// <summary>
    /// Result of validating a document for ElumTools: the application's view of the document
    /// (Validated, NotValidated, Invalid, OutOfDate) and the validator's outcome (Success, Failed,
    /// LimitedCommandAccess).
    /// </summary>
    public enum ElumToolsDocumentValidation
    {
        NotValidated,
        Validated,
        Invalid,
        OutOfDate,
        Success,
        Failed,
        LimitedCommandAccess
    }

    #region Document

    /// <summary>
    /// Each call goes straight to ElumToolsDocumentInfo.GetOrCreate, so whether the returned object
    /// is shared between calls is decided there.
    /// </summary>
    public static ElumToolsDocumentInfo ElumToolsInfo(this Document doc) => ElumToolsDocumentInfo.GetOrCreate(doc);

    /// <summary>
    /// A new RevitDocument wrapper is built on every call, so two calls give two distinct objects
    /// over the same document.
    /// </summary>
    public static RevitDocument RevitDocument(this Document doc) => new RevitDocument(doc);

    /// <summary>
    /// The drafting view that holds the project's ElumTools data, or null before the document is
    /// initialized.
    /// </summary>
    public static ViewDrafting ProjectInformationElumTools(this Document doc) => FindWorkingView(doc, ElumToolsWorkingView.ProjectInformation) as ViewDrafting;

    public static ProjectInfo ProjectInformation(this Document doc) => doc.ProjectInformation;

    /// <summary>
    /// The drafting view must exist and must carry a ProjectVersion entry. A null document gives
    /// false instead of throwing.
    /// </summary>
    public static bool ElumToolsInitialized(this Document doc) => doc?.ProjectInformationElumTools()?.ProjectVersion() != null;

    /// <summary>
    /// The newest ElumTools version that saved the document, or null when none did.
    /// </summary>
    public static Version ElumToolsVersion(this Document doc) =>
        doc.ProjectInformationElumTools()?.ProjectVersion()?.Versions.OrderByDescending(v => v.TimeStampUtc).FirstOrDefault()?.Version;

    /// <summary>
    /// Null is returned when there is no active view, when it is not graphical, or when it is a
    /// template.
    /// </summary>
    public static View ActiveGraphicalView(this Document doc)
    {
        var view = doc.ActiveView;
        return view != null && view.IsGraphical() && !view.IsTemplate ? view : null;
    }

    /// <summary>
    /// The UI document's active graphical view wins. The document's own view is the fallback when
    /// uiDoc is null or has none. The template test from ActiveGraphicalView is not repeated for
    /// the uiDoc result.
    /// </summary>
    public static View ActiveGraphicalViewDocOrUIDoc(this Document doc, UIDocument uiDoc)
    {
        var view = uiDoc?.ActiveGraphicalView ?? doc.ActiveGraphicalView();
        return view != null && view.IsGraphical() ? view : null;
    }

    /// <summary>
    /// The element of a unique id, or of an ElementInfo link id ("link instance|element").
    /// </summary>
    public static Element GetElementFromId(this Document doc, string uniqueId) =>
        string.IsNullOrEmpty(uniqueId) ? null : doc.GetElement(uniqueId) ?? uniqueId.GetElementFromId(doc).Item1;

    /// <summary>
    /// The element of an ElementInfo link id ("link instance|element"), with its link when it is
    /// in a linked document.
    /// </summary>
    public static Tuple<Element, LinkedDocumentInfo> GetElementFromId(this string uniqueLinkId, Document doc)
    {
        // A string that does not parse as a link id is tried as a plain unique id. A null or empty
        // string yields a null element without reaching doc.GetElement.
        var id = ElementInfo.ParseElementId(uniqueLinkId);
        if (id == null) return Tuple.Create(string.IsNullOrEmpty(uniqueLinkId) ? null : doc.GetElement(uniqueLinkId), (LinkedDocumentInfo)null);
        // An invalid link instance id marks an element of the host document itself, read through
        // HostElementId.
        if (id.LinkInstanceId == ElementId.InvalidElementId) return Tuple.Create(doc.GetElement(id.HostElementId), (LinkedDocumentInfo)null);
        // The link instance id must name a RevitLinkInstance whose link document is loaded.
        // Otherwise both parts of the result are null.
        var linkDocument = (doc.GetElement(id.LinkInstanceId) as RevitLinkInstance)?.GetLinkDocument();
        if (linkDocument == null) return Tuple.Create((Element)null, (LinkedDocumentInfo)null);
        // The LinkedDocumentInfo is matched by document reference among the host's loaded links.
        // FirstOrDefault returns null when no loaded link reports that document.
        return Tuple.Create(linkDocument.GetElement(id.LinkedElementId), doc.GetLoadedLinkedDocuments().FirstOrDefault(l => l.LinkDocument == linkDocument));
    }

    /// <summary>
    /// Both a null id and InvalidElementId give null without calling doc.GetElement.
    /// </summary>
    public static Element GetElementFromId(this Document doc, ElementId id) => id == null || id == ElementId.InvalidElementId ? null : doc.GetElement(id);

    /// <summary>
    /// A null sequence counts as empty. Ids with no element are dropped, so the result can be
    /// shorter than the input.
    /// </summary>
    public static List<Element> GetElementsFromIds(this Document doc, IEnumerable<ElementId> ids) =>
        ids.EmptyIfNullValrefen().Select(doc.GetElement).Where(e => e != null).ToList();

    /// <summary>
    /// Each string goes through the unique-id/link-id overload, so link ids resolve to elements
    /// inside linked documents. Unresolved strings are dropped.
    /// </summary>
    public static List<Element> GetElementsFromIds(this Document doc, IEnumerable<string> uniqueIds) =>
        uniqueIds.EmptyIfNullValrefen().Select(doc.GetElementFromId).Where(e => e != null).ToList();

    /// <summary>
    /// The elements of host and link ids, each with its link.
    /// </summary>
    public static List<ElementInfo> GetElementsFromIds(this Document doc, IEnumerable<LinkElementId> ids) =>
        ids.EmptyIfNullValrefen().Select(id => id.LinkInstanceId == ElementId.InvalidElementId
                ? $"{ElementId.InvalidElementId}{ElementInfo.IdDelimiter}{id.HostElementId}"
                : $"{id.LinkInstanceId}{ElementInfo.IdDelimiter}{id.LinkedElementId}")
            .Select(uniqueLinkId => uniqueLinkId.GetElementFromId(doc))
            .Where(t => t.Item1 != null)
            .Select(t => new ElementInfo(t.Item1, t.Item2, t.Item2?.LinkInstances.FirstOrDefault()))
            .ToList();

    /// <summary>
    /// Same as GetElementsFromIds, including its null handling and dropping of unresolved ids.
    /// </summary>
    public static List<Element> GetElements(this Document doc, IEnumerable<ElementId> ids) => doc.GetElementsFromIds(ids);

    public static List<Element> GetElements(this Document doc, IEnumerable<string> uniqueIds) => doc.GetElementsFromIds(uniqueIds);

    /// <summary>
    /// References that resolve to nothing, including linked references whose element is missing,
    /// are dropped.
    /// </summary>
    public static List<ElementInfo> GetElements(this IEnumerable<Reference> references, Document doc) =>
        references.EmptyIfNullValrefen().Select(r => r.GetElement(doc)).Where(e => e != null).ToList();

    /// <summary>
    /// The element the reference picks: for a reference into a link, the linked element with
    /// its link.
    /// </summary>
    public static ElementInfo GetElement(this Reference reference, Document doc)
    {
        // For a linked reference, ElementId names the link instance in the host, and
        // LinkedElementId names the element inside the link.
        var element = doc.GetElement(reference.ElementId);
        // A link instance picked as a whole has an invalid LinkedElementId. It falls through and
        // is returned as a host element.
        if (element is RevitLinkInstance instance && reference.LinkedElementId != ElementId.InvalidElementId)
        {
            var linkDocument = instance.GetLinkDocument();
            // An unloaded link gives a null linkDocument, which makes linked null below. The
            // method then returns null rather than the instance.
            var link = doc.GetLoadedLinkedDocuments().FirstOrDefault(l => l.LinkDocument == linkDocument);
            var linked = linkDocument?.GetElement(reference.LinkedElementId);
            return linked == null ? null : new ElementInfo(linked, link, instance);
        }
        return element == null ? null : new ElementInfo(element);
    }

    public static List<Element> GetElementsOfCategory(this Document doc, BuiltInCategory category)
    {
        // ToList materializes the results before the using declaration disposes the collector at
        // method exit. Returning the lazy query instead would hand callers a disposed collector.
        // Only instances are kept; element types of the category are excluded.
        using var collector = new FilteredElementCollector(doc);
        return collector.OfCategory(category).WhereElementIsNotElementType().ToList();
    }

    public static List<Material> GetMaterialElements(this Document doc)
    {
        using var collector = new FilteredElementCollector(doc);
        return collector.OfClass(typeof(Material)).Cast<Material>().ToList();
    }

    /// <summary>
    /// The common and model categories of the document; with cheapMethod only those of its settings, else
    /// only the categories that elements of the document use.
    /// </summary>
    public static IEnumerable<Category> GetProjectCategories(this Document doc, bool cheapMethod)
    {
        // ElumToolsCategoryType(true) classifies each category, and only Common and Model pass.
        // The query stays lazy until one of the ToList calls below.
        var categories = doc.Settings.Categories.Cast<Category>().Where(c => c.ElumToolsCategoryType(true) is CategoryType.Common or CategoryType.Model);
        if (cheapMethod) return categories.ToList();
        using var collector = new FilteredElementCollector(doc);
        // Category ids of all non-type elements are gathered as long values, so the membership
        // test below is a hash lookup. Elements without a category are skipped.
        var used = new HashSet<long>(collector.WhereElementIsNotElementType().Where(e => e.Category != null).Select(e => e.Category.Id.Value));
        return categories.Where(c => used.Contains(c.Id.Value)).ToList();
    }

    public static List<View> GetAllDocumentViews(this Document doc)
    {
        using var collector = new FilteredElementCollector(doc);
        // Templates are excluded. Every other view remains, graphical or not.
        return collector.OfClass(typeof(View)).Cast<View>().Where(v => !v.IsTemplate).ToList();
    }

    /// <summary>
    /// Deletes the elements that still exist, one at a time so that one failure loses only that
    /// element; returns the ids deleted, dependents included.
    /// </summary>
    public static ICollection<ElementId> SafeDelete(this Document doc, IEnumerable<ElementId> ids)
    {
        var deleted = new List<ElementId>();
        // The ids are copied to a list first, so a lazy sequence is enumerated once, before any
        // deletion changes the document.
        foreach (var id in ids.EmptyIfNullValrefen().ToList())
        {
            try
            {
                // An id whose element is already gone is skipped rather than passed to Delete.
                // This covers a dependent removed by an earlier deletion in this loop.
                if (doc.GetElement(id) == null) continue;
                // Document.Delete needs an open transaction. It returns every id it removed,
                // including dependents, so the result can hold more ids than were requested.
                deleted.AddRange(doc.Delete(id));
            }
            catch (Exception ex)
            {
                // The failure is logged and the loop moves on to the next id, so one bad id does
                // not stop the rest.
                ex.Log($"RevitExtensions.SafeDelete: could not delete element {id}");
            }
        }
        return deleted;
    }

    public static ICollection<ElementId> SafeDelete(this Document doc, ElementId id) => doc.SafeDelete(new[] { id });

    /// <summary>
    /// Strings are resolved with doc.GetElement, which takes unique ids of this document only.
    /// Strings that resolve to no element are dropped before deletion.
    /// </summary>
    public static ICollection<ElementId> SafeDelete(this Document doc, IEnumerable<string> uniqueIds) =>
        doc.SafeDelete(uniqueIds.EmptyIfNullValrefen().Select(doc.GetElement).Where(e => e != null).Select(e => e.Id).ToList());

    #endregion

    #region Linked documents

    public static List<LinkedDocumentInfo> GetLoadedLinkedDocuments(this Document doc)
    {
        using var collector = new FilteredElementCollector(doc);
        // One LinkedDocumentInfo is built per RevitLinkType. Types whose info reports a null
        // LinkDocument are left out.
        return collector.OfClass(typeof(RevitLinkType)).Cast<RevitLinkType>()
            .Select(link => new LinkedDocumentInfo(doc, link))
            .Where(info => info.LinkDocument != null)
            .ToList();
    }

    /// <summary>
    /// Same as GetLoadedLinkedDocuments.
    /// </summary>
    public static List<LinkedDocumentInfo> GetLoadedLinkedDoumentInfos(this Document doc) => doc.GetLoadedLinkedDocuments();

    /// <summary>
    /// The loaded links of the document and of its links, each once.
    /// </summary>
    public static List<Document> GetAllLinkedDocuments(this Document doc)
    {
        var result = new List<Document>();
        // This is a breadth-first walk starting at the host, so links nested inside links are
        // reached too.
        var pending = new Queue<Document>(new[] { doc });
        while (pending.Count > 0)
        {
            foreach (var link in pending.Dequeue().GetLoadedLinkedDocuments())
            {
                // The host and any document already collected are skipped. This removes duplicates
                // and also ends the walk when links refer back to each other.
                if (link.LinkDocument == doc || result.Contains(link.LinkDocument)) continue;
                result.Add(link.LinkDocument);
                pending.Enqueue(link.LinkDocument);
            }
        }
        return result;
    }

    /// <summary>
    /// A null instance gives null.
    /// </summary>
    public static Document GetLinkedDocument(this Document doc, RevitLinkInstance instance) => instance?.GetLinkDocument();

    /// <summary>
    /// Returns null for instances whose type is not a RevitLinkType.
    /// </summary>
    public static RevitLinkType GetInstanceType(this Instance instance) => instance.Document.GetElement(instance.GetTypeId()) as RevitLinkType;

    /// <summary>
    /// The elements (of the document and its links) that the view shows.
    /// </summary>
    public static List<ElementInfo> FilterExportElementsByViewVisibility(this IEnumerable<ElementInfo> elements, View view)
    {
        // The export context records what the exporter visits in the view. The export must finish
        // before the filter below reads the context.
        var context = new ElementsVisibleInViewExportContext(view);
        using (var exporter = new CustomExporter(view.Document, context))
        {
            exporter.Export(view);
        }
        // Visibility is looked up by each element's own document and id, so linked elements are
        // checked against their link document.
        return elements.Where(e => context.get_ElementVisibleInView(e.Element.Document, e.Element.Id)).ToList();
    }

    /// <summary>
    /// The loaded linked document whose title, or path file name, matches the link name.
    /// </summary>
    public static Document GetLinkedDocument(this Document doc, string linkName)
    {
        if (string.IsNullOrEmpty(linkName)) return null;
        using var collector = new FilteredElementCollector(doc);
        // A document matches when linkName starts with its title, ignoring case, or when its
        // path's file name equals linkName. The first match in collector order is returned.
        return collector.OfClass(typeof(RevitLinkInstance)).Cast<RevitLinkInstance>()
            .Select(i => i.GetLinkDocument())
            .FirstOrDefault(d => d != null && (linkName.StartsWith(d.Title, StringComparison.OrdinalIgnoreCase) || string.Equals(Path.GetFileName(d.PathName), linkName, StringComparison.OrdinalIgnoreCase)));
    }

    /// <summary>
    /// The link whose link element has the unique id, from the given list or else from the
    /// document's loaded links.
    /// </summary>
    public static LinkedDocumentInfo GetLinkedDocumentInfo(this Document doc, string linkElementUniqueId, IEnumerable<LinkedDocumentInfo> links = null) =>
        (links ?? doc.GetLoadedLinkedDocuments()).FirstOrDefault(l => l.LinkElement?.UniqueId == linkElementUniqueId || l.LinkInstances.EmptyIfNullValrefen().Any(i => i.UniqueId == linkElementUniqueId));

    #endregion

    #region Luminaires

    public static List<LuminaireFamilySymbol> GetLuminaireFamilySymbols(this Document doc)
    {
        using var collector = new FilteredElementCollector(doc);
        // Symbols are pre-filtered by class and by the lighting fixtures category.
        // IsLuminaireFamilySymbol then decides which ones become wrappers.
        return collector.OfClass(typeof(FamilySymbol)).OfCategory(BuiltInCategory.OST_LightingFixtures)
            .Where(LuminaireFamilySymbol.IsLuminaireFamilySymbol)
            .Select(e => new LuminaireFamilySymbol(e)).ToList();
    }

    public static List<LuminaireFamilyInstance> GetLuminaireFamilyInstances(this Document doc)
    {
        using var collector = new FilteredElementCollector(doc);
        // Instances are pre-filtered by class and by the lighting fixtures category.
        // IsLuminaireFamilyInstance then decides which ones become wrappers.
        return collector.OfClass(typeof(FamilyInstance)).OfCategory(BuiltInCategory.OST_LightingFixtures)
            .Where(LuminaireFamilyInstance.IsLuminaireFamilyInstance)
            .Select(e => new LuminaireFamilyInstance(e)).ToList();
    }

    /// <summary>
    /// Each call reruns the full document collection and keeps instances whose Symbol id equals the
    /// given symbol's. Instances with a null Symbol never match.
    /// </summary>
    public static List<LuminaireFamilyInstance> GetLuminaireFamilyInstances(this Document doc, FamilySymbol symbol) =>
        doc.GetLuminaireFamilyInstances().Where(i => i.Instance.Symbol?.Id == symbol.Id).ToList();

    /// <summary>
    /// The luminaires of the document and its links that the luminaires working view shows, each
    /// with the light sources read from its geometry.
    /// </summary>
    public static IReadOnlyList<LuminaireFamilyInstance> GetLuminaireFamilyInstancesWithLightSources(this Document doc, IEnumerable<LuminaireFamilyInstance> filter = null)
    {
        // A null view yields an empty list. This happens when the view is missing and cannot be
        // made: in a linked or family document, with no 3D view type, or when creation fails.
        var view = doc.FindOrCreateWorkingView3d(ElumToolsWorkingView.LuminairesView);
        if (view == null) return new List<LuminaireFamilyInstance>();
        // The context gathers luminaires and their light sources while the exporter walks the
        // view. The true flag and the filter are passed to it unchanged.
        var context = new LuminairesViewExportContext(view, true, filter);
        using (var exporter = new CustomExporter(doc, context))
        {
            exporter.Export(view);
        }
        return context.LuminaireInstances;
    }

    /// <summary>
    /// Runs the whole export limited to this one instance. Returns the first result, or null when
    /// the export yields none.
    /// </summary>
    public static LuminaireFamilyInstance GetLuminaireFamilyInstancesWithLightSources(this Document doc, LuminaireFamilyInstance instance) =>
        doc.GetLuminaireFamilyInstancesWithLightSources(new[] { instance }).FirstOrDefault();

    public static HashSet<ElementId> GetNonLinkedLuminaireInstanceElementIdsVisibleInLuminairesView(this Document doc, View view3d)
    {
        // A view-scoped collector returns elements of doc only, so linked fixtures are never in
        // the set.
        using var collector = new FilteredElementCollector(doc, view3d.Id);
        return new HashSet<ElementId>(collector.OfCategory(BuiltInCategory.OST_LightingFixtures).OfClass(typeof(FamilyInstance)).Select(e => e.Id));
    }

    /// <summary>
    /// The luminaires of the document whose insertion point is inside the solid, in the phase,
    /// less the ignored ones.
    /// </summary>
    public static List<ElementInfo> GetAssociatedLuminaires(this Document doc, Solid solid, Phase phase, List<ElementId> ignoreElements) =>
        doc.GetElementsIntersectingBoundingBox(solid, phase, new[] { BuiltInCategory.OST_LightingFixtures }, ignoreElements, null)
            .Where(e => LuminaireFamilyInstance.IsLuminaireFamilyInstance(e) && e.Location is LocationPoint point
                && solid.SolidContainsBufferedBoundingBox(point.Point.ToVector3(), 0, doc.Application.ShortCurveTolerance))
            .Select(e => new ElementInfo(e)).ToList();

    /// <summary>
    /// Sorts the luminaires inside the boundaries into instances of the layout symbol and others;
    /// the exclude list is left out of both.
    /// </summary>
    public static void FindExistingLuminaires(this Document doc, IEnumerable<BoundaryElement> boundaries, Phase phase, IEnumerable<ElementId> exclude, LuminaireFamilySymbol layoutSymbol, List<LuminaireFamilyInstance> layoutLuminaires, List<LuminaireFamilyInstance> otherLuminaires)
    {
        // Excluded ids go into a hash set, so each luminaire's test is a single lookup.
        var excluded = new HashSet<ElementId>(exclude.EmptyIfNullValrefen());
        foreach (var luminaire in doc.GetLuminaireFamilyInstances())
        {
            var instance = luminaire.Instance;
            if (excluded.Contains(instance.Id)) continue;
            // With a phase, only luminaires whose status in it is Existing or New are kept, and
            // any other status drops out. Without a phase every luminaire passes this test.
            if (phase != null && instance.GetPhaseStatus(phase.Id) is not (ElementOnPhaseStatus.Existing or ElementOnPhaseStatus.New)) continue;
            // Only point-based luminaires have an insertion point to test against the boundaries.
            if (instance.Location is not LocationPoint location) continue;
            var point = location.Point.ToVector3();
            // A luminaire inside any one boundary is kept, and the two true flags go to Contains2D
            // unchanged. Boundaries with a null Boundary are skipped. A null boundaries collection
            // keeps no luminaire at all.
            if (!boundaries.EmptyIfNullValrefen().Any(b => b.Boundary?.Contains2D(point, true, true) == true)) continue;
            // With no layout symbol, every kept luminaire goes to otherLuminaires. A null target
            // list drops its share.
            if (layoutSymbol != null && instance.Symbol.Id == layoutSymbol.Symbol.Id) layoutLuminaires?.Add(luminaire);
            else otherLuminaires?.Add(luminaire);
        }
    }

    #endregion

    #region Working views

    static string WorkingViewName(ElumToolsWorkingView kind) => ApplicationData.get_ElumToolsWorkingViewName(kind);

    static View FindWorkingView(Document doc, ElumToolsWorkingView kind)
    {
        var name = WorkingViewName(kind);
        using var collector = new FilteredElementCollector(doc);
        // Views are matched by exact, case-sensitive name, excluding templates, and the first
        // match wins. All working-view methods find views this way. A renamed working view is
        // therefore no longer found, and the create methods make a new one.
        return collector.OfClass(typeof(View)).Cast<View>().FirstOrDefault(v => !v.IsTemplate && v.Name == name);
    }

    /// <summary>
    /// The 3D view ElumTools works in for the kind, made on first use; with a phase, the view
    /// shows that phase.
    /// </summary>
    public static View3D FindOrCreateWorkingView3d(this Document doc, ElumToolsWorkingView kind, Phase phase = null)
    {
        // The cast gives null when the view found under that name is not a View3D, which leads on
        // to the creation branch.
        var view = FindWorkingView(doc, kind) as View3D;
        if (view == null)
        {
            // Linked and family documents are never modified here. Null is returned instead.
            if (doc.IsLinked || doc.IsFamilyDocument) return null;
            using var collector = new FilteredElementCollector(doc);
            // The first three-dimensional view family type in collector order is used.
            var type = collector.OfClass(typeof(ViewFamilyType)).Cast<ViewFamilyType>().FirstOrDefault(t => t.ViewFamily == ViewFamily.ThreeDimensional);
            if (type == null) return null;
            // Creation and naming are handed to InvokeTransaction together, with a transaction
            // name and an error text built from the view name.
            view = doc.InvokeTransaction(() =>
            {
                var created = View3D.CreateIsometric(doc, type.Id);
                created.Name = WorkingViewName(kind);
                return created;
            }, $"Create {WorkingViewName(kind)} view", "Could not create working view");
        }
        // The phase is applied to both found and new views, and only when it differs. A view that
        // already shows the phase is left untouched.
        if (view != null && phase != null && view.GetPhase()?.Id != phase.Id) view.SetPhase(phase);
        return view;
    }

    public static View FindOrCreateWorkingViewDrafting(this Document doc, ElumToolsWorkingView kind)
    {
        var view = FindWorkingView(doc, kind);
        // An existing view of that name is returned as it is, even when it is not a drafting view.
        // Linked and family documents get null when none exists.
        if (view != null || doc.IsLinked || doc.IsFamilyDocument) return view;
        using var collector = new FilteredElementCollector(doc);
        var type = collector.OfClass(typeof(ViewFamilyType)).Cast<ViewFamilyType>().FirstOrDefault(t => t.ViewFamily == ViewFamily.Drafting);
        if (type == null) return null;
        return doc.InvokeTransaction(() =>
        {
            View created = ViewDrafting.Create(doc, type.Id);
            created.Name = WorkingViewName(kind);
            return created;
        }, $"Create {WorkingViewName(kind)} view", "Could not create working view");
    }

    public static bool DeleteWorkingView(this Document doc, ElumToolsWorkingView kind)
    {
        var view = FindWorkingView(doc, kind);
        // False when no such view exists. Otherwise the InvokeTransaction result for the
        // SafeDelete call is returned.
        return view != null && doc.InvokeTransaction(() => { doc.SafeDelete(view.Id); }, $"Delete {WorkingViewName(kind)} view");
    }

    public static View3D CreateDefaultIsometricView(this Document doc, string name)
    {
        using var collector = new FilteredElementCollector(doc);
        var type = collector.OfClass(typeof(ViewFamilyType)).Cast<ViewFamilyType>().FirstOrDefault(t => t.ViewFamily == ViewFamily.ThreeDimensional);
        if (type == null) return null;
        // View3D.CreateIsometric is called directly, not through InvokeTransaction, so the caller
        // must already have a transaction open.
        var view = View3D.CreateIsometric(doc, type.Id);
        view.Name = name;
        return view;
    }

    #endregion

    #region Calc points families and definitions

    public static string get_FamilyName(this CalcPointsFamilyKind kind) => CalcPointsFamilyInfo.get_FamilyName(kind);

    public static string get_FamilySymbolName(this CalcPointsFamilyKind kind) => CalcPointsFamilyInfo.get_FamilySymbolName(kind);

    /// <summary>
    /// Differs from GetOrLoadCalcPointsSymbol only in the false flag passed to
    /// get_CalcPointsFamilySymbol.
    /// </summary>
    public static FamilySymbol GetCalcPointsSymbol(this Document doc, CalcPointsFamilyKind kind) => doc.ElumToolsInfo().get_CalcPointsFamilySymbol(kind, false);

    public static FamilySymbol GetOrLoadCalcPointsSymbol(this Document doc, CalcPointsFamilyKind kind) => doc.ElumToolsInfo().get_CalcPointsFamilySymbol(kind, true);

    /// <summary>
    /// Loads the family of the kind from the calc points families folder; true when it is in the
    /// document afterwards.
    /// </summary>
    public static bool LoadCalcPointsFamily(this Document doc, CalcPointsFamilyKind kind)
    {
        // The path built with true is tried first, and the path built with false is the fallback.
        // False is returned when neither file exists.
        var path = CalcPointsFamilyInfo.get_FamilyFilePath(kind, true);
        if (!File.Exists(path)) path = CalcPointsFamilyInfo.get_FamilyFilePath(kind, false);
        if (!File.Exists(path)) return false;
        Family family = null;
        // Success is LoadFamily returning true or handing back a Family. A modifiable document
        // already has a transaction open, so the load runs in it. Otherwise the load goes through
        // InvokeTransaction.
        return doc.IsModifiable
            ? doc.LoadFamily(path, out family) || family != null
            : doc.InvokeTransaction(() => doc.LoadFamily(path, out family) || family != null, $"Load {kind.get_FamilyName()}", $"Could not load {kind.get_FamilyName()}");
    }

    /// <summary>
    /// Reloads the family of the kind, so a document gets the current version of it.
    /// </summary>
    public static bool RefreshCalcPointsFamily(this Document doc, CalcPointsFamilyKind kind) =>
        doc.GetCalcPointsSymbol(kind) == null || doc.LoadCalcPointsFamily(kind);

    /// <summary>
    /// Deletes the symbol's whole family, and with it the family's types and their instances. False
    /// for a null symbol.
    /// </summary>
    public static bool UnloadSymbolFamily(this Document doc, FamilySymbol symbol) =>
        symbol != null && doc.InvokeTransaction(() => { doc.SafeDelete(symbol.Family.Id); }, $"Unload {symbol.FamilyName}");

    /// <summary>
    /// Deletes every calc points family of the document, inside the caller's transaction.
    /// </summary>
    public static void DeleteCalcPointsFamiliesInternal(this Document doc)
    {
        // Every kind is looked up without loading, and Distinct lists a family that several kinds
        // share only once.
        var ids = Enum.GetValues(typeof(CalcPointsFamilyKind)).Cast<CalcPointsFamilyKind>()
            .Select(doc.GetCalcPointsSymbol).Where(s => s != null).Select(s => s.Family.Id).Distinct().ToList();
        // SafeDelete skips families that are gone and logs any whose deletion fails.
        doc.SafeDelete(ids);
    }

    public static List<CalcPointsDefinitionInstance> GetCalcPointsDefinitions(this Document doc)
    {
        using var collector = new FilteredElementCollector(doc);
        // Every FamilyInstance of the document is scanned. IsInstance picks the calc points ones,
        // and Create wraps each one.
        return collector.OfClass(typeof(FamilyInstance)).Where(CalcPointsDefinitionInstance.IsInstance).Select(CalcPointsDefinitionInstance.Create).ToList();
    }

    extension(Document doc)
    {
        // Property form of GetCalcPointsDefinitions. Each read runs a fresh collector and builds a
        // new list.
        public List<CalcPointsDefinitionInstance> CalcPointsDefinitionInstances => doc.GetCalcPointsDefinitions();
    }

    /// <summary>
    /// The calc points instances shown in the view, in its document and its links.
    /// </summary>
    public static IEnumerable<CalcPointsDefinitionInstance> GetAllAssociatedCalcPointsDefinitions(this View view)
    {
        using var collector = new FilteredElementCollector(view.Document, view.Id);
        // The collector is scoped to the view's id, so instances come from those the view shows in
        // view.Document.
        return collector.OfClass(typeof(FamilyInstance)).Where(CalcPointsDefinitionInstance.IsInstance).Select(CalcPointsDefinitionInstance.Create).ToList();
    }

    /// <summary>
    /// Both ids are read from ElumToolsInfo properties. Any creation happens inside those
    /// properties, not here.
    /// </summary>
    public static ElementId GetOrCreateClippingSolidMaterialId(this Document doc) => doc.ElumToolsInfo().ClippingSolidMaterialId;

    public static ElementId GetClippingSolidGraphicsStyleId(this Document doc) => doc.ElumToolsInfo().ClippingSolidGraphicsStyleId;

    /// <summary>
    /// The units a metric's values are stored in by Revit: the metric's natural units, which are
    /// Revit's internal imperial units (feet, footcandles).
    /// </summary>
    public static Valrefen.Core.Units RevitDatabaseUnits(this Metric metric) => metric.ValueUnits();

    #endregion

    #region Daylighting

    public static WeatherData.WeatherSite RevitProjectSite(this Document doc)
    {
        var location = doc.SiteLocation;
        // SiteLocation stores latitude and longitude in radians, and multiplying by 180/π gives
        // degrees. For example, 0.7854 rad × 180 / 3.14159 ≈ 45.0°.
        return new WeatherData.WeatherSite
        {
            Name = location.PlaceName,
            Latitude = location.Latitude * 180 / Math.PI,
            Longitude = location.Longitude * 180 / Math.PI,
        };
    }

    /// <summary>
    /// Project north in degrees from true north, from the active project location.
    /// </summary>
    public static double RevitProjectCompassNorth(this Document doc) =>
        doc.ActiveProjectLocation.GetProjectPosition(XYZ.Zero).Angle * 180 / Math.PI;

    /// <summary>
    /// The daylight parameters of the settings, with the project's site and north when none are
    /// set yet.
    /// </summary>
    public static DaylightParameters RevitProjectInitialDaylightParameters(this Document doc, ProjectSettings settings)
    {
        // A fresh DaylightParameters is used when settings.Daylighting is null. This method does
        // not assign it back to settings.
        var parameters = settings.Daylighting ?? new DaylightParameters();
        // Site and compass north are filled together, and only when Site is null. A Site that is
        // already set keeps whatever CompassNorth holds.
        if (parameters.Site == null)
        {
            parameters.Site = doc.RevitProjectSite();
            parameters.CompassNorth = doc.RevitProjectCompassNorth();
        }
        return parameters;
    }

    #endregion

    #region Extensible storage on elements

    /// <summary>
    /// Each get/set pair in this region forwards to the matching ExtensibleStorage accessor.
    /// Reading and writing the element's data happens there.
    /// </summary>
    public static ProjectSettings ProjectSettings(this Element element) => ExtensibleStorage.get_ProjectSettings(element);

    public static void ProjectSettings(this Element element, ProjectSettings value) => ExtensibleStorage.set_ProjectSettings(element, value);

    public static ElumToolsVersionInfo ProjectVersion(this Element element) => ExtensibleStorage.get_ProjectVersion(element);

    public static void ProjectVersion(this Element element, ElumToolsVersionInfo value) => ExtensibleStorage.set_ProjectVersion(element, value);

    /// <summary>
    /// MaterialMap and get_MaterialMap, like their setters, reach the same accessor, and repairMap
    /// is passed on unchanged.
    /// </summary>
    public static MaterialMap MaterialMap(this Element element, bool repairMap = false) => ExtensibleStorage.get_MaterialMap(element, repairMap);

    public static void MaterialMap(this Element element, bool repairMap, MaterialMap value) => ExtensibleStorage.set_MaterialMap(element, repairMap, value);

    public static MaterialMap get_MaterialMap(this Element element, bool repairMap = false) => ExtensibleStorage.get_MaterialMap(element, repairMap);

    public static void set_MaterialMap(this Element element, bool repairMap, MaterialMap value) => ExtensibleStorage.set_MaterialMap(element, repairMap, value);

    /// <summary>
    /// CategoryMaterialMap and get_CategoryMaterialMap, like their setters, reach the same
    /// accessor, and repairMap is passed on unchanged.
    /// </summary>
    public static CategoryMaterialMap CategoryMaterialMap(this Element element, bool repairMap = false) => ExtensibleStorage.get_CategoryMaterialMap(element, repairMap);

    public static void CategoryMaterialMap(this Element element, bool repairMap, CategoryMaterialMap value) => ExtensibleStorage.set_CategoryMaterialMap(element, repairMap, value);

    public static CategoryMaterialMap get_CategoryMaterialMap(this Element element, bool repairMap = false) => ExtensibleStorage.get_CategoryMaterialMap(element, repairMap);

    public static void set_CategoryMaterialMap(this Element element, bool repairMap, CategoryMaterialMap value) => ExtensibleStorage.set_CategoryMaterialMap(element, repairMap, value);

    public static ProjectCalculationDependencies CalculationDependencies(this Element element) => ExtensibleStorage.get_CalculationDependencies(element);

    public static void CalculationDependencies(this Element element, ProjectCalculationDependencies value) => ExtensibleStorage.set_CalculationDependencies(element, value);

    public static ICalcPointsEntity CalcPointsEntity_Obsolete(this Element element) => ExtensibleStorage.get_CalcPointsEntity_Obsolete(element);

    public static void CalcPointsEntity_Obsolete(this Element element, ICalcPointsEntity value) => ExtensibleStorage.set_CalcPointsEntity_Obsolete(element, value);

    /// <summary>
    /// The file-valued getters return a string from ExtensibleStorage. The radiosity getter also
    /// passes on a destination path.
    /// </summary>
    public static string GetCalculationPointsFile(this Element element) => ExtensibleStorage.GetCalculationPointsFile(element);

    public static string GetRadiositySolutionFile(this Element element, string destinationFilePath) => ExtensibleStorage.GetRadiositySolutionFile(element, destinationFilePath);

    /// <summary>
    /// The setters take a source file path and return the int that ExtensibleStorage gives back.
    /// </summary>
    public static int SetRadiositySolutionFile(this Element element, string sourceFilePath) => ExtensibleStorage.SetRadiositySolutionFile(element, sourceFilePath);

    public static int SetCalculationPointsFile(this Element element, string sourceFilePath) => ExtensibleStorage.SetCalculationPointsFile(element, sourceFilePath);

    /// <summary>
    /// ProjectInfo is an Element, so this resolves to the CalculationSets extension property below,
    /// and missing data reads as an empty list.
    /// </summary>
    public static List<RoomGroup> get_CalculationSets(this ProjectInfo projectInfo) => projectInfo.CalculationSets;

    public static void set_CalculationSets(this ProjectInfo projectInfo, List<RoomGroup> value) => projectInfo.CalculationSets = value;

    extension(Element element)
    {
        public Definition CalcPointsDefinition
        {
            // Each property in this block maps its getter and setter onto the matching
            // ExtensibleStorage accessor pair for the element.
            get => ExtensibleStorage.get_CalcPointsDefinition(element);
            set => ExtensibleStorage.set_CalcPointsDefinition(element, value);
        }

        public SeriesGroup CalcPointsSeriesGroup
        {
            get => ExtensibleStorage.get_CalcPointsSeriesGroup(element);
            set => ExtensibleStorage.set_CalcPointsSeriesGroup(element, value);
        }

        public ResultGroup CalcPointsResultsGroup
        {
            get => ExtensibleStorage.get_CalcPointsResultsGroup(element);
            set => ExtensibleStorage.set_CalcPointsResultsGroup(element, value);
        }

        public StatisticsOptions CalcPointsStatisticsOptions
        {
            get => ExtensibleStorage.get_CalcPointsStatisticsOptions(element);
            set => ExtensibleStorage.set_CalcPointsStatisticsOptions(element, value);
        }

        public CalculationInfo CalculationInfo
        {
            get => ExtensibleStorage.get_CalculationInfo(element);
            set => ExtensibleStorage.set_CalculationInfo(element, value);
        }

        public CalculationOriginatingElementInfo CalculationOriginatingElementInfo
        {
            get => ExtensibleStorage.get_CalculationOriginatingElementInfo(element);
            set => ExtensibleStorage.set_CalculationOriginatingElementInfo(element, value);
        }

        public ViewResultsInfo ResultsVisibilitySettings
        {
            get => ExtensibleStorage.get_ResultsVisibilitySettings(element);
            set => ExtensibleStorage.set_ResultsVisibilitySettings(element, value);
        }

        public List<RoomGroup> CalculationSets
        {
            // A null from storage becomes a new empty list on each read. Adding to that list
            // stores nothing until the setter is called with it.
            get => ExtensibleStorage.get_CalculationSets(element) ?? new List<RoomGroup>();
            set => ExtensibleStorage.set_CalculationSets(element, value);
        }
    }

    #endregion
}
