using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.DB.Events;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;
using Valrefen.Core;
using Valrefen.Revit.SelectionFilters;
using Valrefen.UI;
using OperationCanceledException = Autodesk.Revit.Exceptions.OperationCanceledException;

namespace Valrefen.Revit;

[global::System.Runtime.Versioning.SupportedOSPlatform("windows")]
public static class SelectionExtensions
{
    #region Methods

    /// <summary>
    /// Prompts the user to select (pick) an element and returns it; otherwise returns null.
    /// </summary>
    public static Element SelectElement(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the element.
            var reference = doc.Selection.PickObject(ObjectType.Element, "Select an element...".LocalizeOrDefault());
            // Cancelling throws OperationCanceledException instead of returning null, and that is
            // handled below; this check only guards a null result.
            if (reference is null)
            {
                return null;
            }

            // Return the selected element.
            return doc.Document.GetElement(reference);
        }
        catch (OperationCanceledException)
        {
            // Cancellation by the user is not an error, so it returns null without logging.
            return null;
        }
        catch (Exception ex)
        {
            // Any other failure is logged and reported to the caller as null, never thrown.
            ex.Log("Unable to complete element selection.".LocalizeOrDefault());
            return null;
        }

    }

    /// <summary>
    /// Prompts the user to select (pick) elements and returns them; otherwise returns null.
    /// </summary>
    public static List<Element> SelectElements(this UIDocument doc, List<Element> preselected = null)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the elements.
            var references = doc.Selection.PickObjects(
                ObjectType.Element,
                null,
                "Select one or more elements...".LocalizeOrDefault(),
                preselected.EmptyIfNullValrefen().Select(e => new Reference(e)).ToList());
            if (references is null)
            {
                return null;
            }

            // Return the selected elements.
            var elements = new List<Element>();
            foreach (var reference in references)
            {
                if (reference is null)
                {
                    continue;
                }
                var element = doc.Document.GetElement(reference);
                if (!(element is null))
                {
                    elements.Add(element);
                }
            }
            return elements;
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete element selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) a room and returns it; otherwise returns null.
    /// </summary>
    public static SpatialElement SelectRoom(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the element.
            var reference = doc.Selection.PickObject(
                ObjectType.Element, 
                new CategoryFilter(BuiltInCategory.OST_Rooms),
                "Select a room...".LocalizeOrDefault());
            if (reference is null)
            {
                return null;
            }

            // Return the selected element.
            return (Room)doc.Document.GetElement(reference);
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete room selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) elements and returns them; otherwise returns null.
    /// </summary>
    public static List<SpatialElement> SelectRooms(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the room.
            var references = doc.Selection.PickObjects(
                ObjectType.Element,
                new CategoryFilter(BuiltInCategory.OST_Rooms),
                "Select one or more rooms...".LocalizeOrDefault());
            if (references is null)
            {
                return null;
            }

            // Return the selected elements.
            var elements = new List<SpatialElement>();
            foreach (var reference in references)
            {
                if (reference is null)
                {
                    continue;
                }
                var element = doc.Document.GetElement(reference);
                if (!(element is null))
                {
                    // Throws, and fails the whole selection, if any picked element is not a Room.
                    elements.Add((Room)element);
                }
            }
            return elements;
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete room selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) a space and returns it; otherwise returns null.
    /// </summary>
    public static SpatialElement SelectSpace(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the element.
            var reference = doc.Selection.PickObject(
                ObjectType.Element,
                new CategoryFilter(BuiltInCategory.OST_MEPSpaces),
                "Select a space...".LocalizeOrDefault());
            if (reference is null)
            {
                return null;
            }

            // Return the selected element.
            return (Space)doc.Document.GetElement(reference);
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete space selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) elements and returns them; otherwise returns null.
    /// </summary>
    public static List<SpatialElement> SelectSpaces(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the space.
            var references = doc.Selection.PickObjects(
                ObjectType.Element,
                new CategoryFilter(BuiltInCategory.OST_MEPSpaces),
                "Select one or more spaces...".LocalizeOrDefault());
            if (references is null)
            {
                return null;
            }

            // Return the selected elements.
            var elements = new List<SpatialElement>();
            foreach (var reference in references)
            {
                if (reference is null)
                {
                    continue;
                }
                var element = doc.Document.GetElement(reference);
                if (!(element is null))
                {
                    elements.Add((Space)element);
                }
            }
            return elements;
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete space selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) an area and returns it; otherwise returns null.
    /// </summary>
    public static SpatialElement SelectArea(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the element.
            var reference = doc.Selection.PickObject(
                ObjectType.Element,
                new CategoryFilter(BuiltInCategory.OST_Areas),
                "Select an area...".LocalizeOrDefault());
            if (reference is null)
            {
                return null;
            }

            // Return the selected element.
            return (Area)doc.Document.GetElement(reference);
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete area selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) elements and returns them; otherwise returns null.
    /// </summary>
    public static IList<Area> SelectAreas(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the area.
            var references = doc.Selection.PickObjects(
                ObjectType.Element,
                new CategoryFilter(BuiltInCategory.OST_Areas),
                "Select one or more areas...".LocalizeOrDefault());
            if (references is null)
            {
                return null;
            }

            // Return the selected elements.
            var elements = new List<Area>();
            foreach (var reference in references)
            {
                if (reference is null)
                {
                    continue;
                }
                // Elements that are not Areas are skipped rather than cast, so a mismatch drops
                // the item instead of failing the selection.
                if ((doc.Document.GetElement(reference) as Area) is Area area)
                {
                    elements.Add(area);
                }
            }
            return elements;
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete area selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) a filled region and returns it; otherwise returns null.
    /// </summary>
    public static FilledRegion SelectFilledRegion(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the element.
            var reference = doc.Selection.PickObject(
                ObjectType.Element, 
                new CategoryFilter(BuiltInCategory.OST_DetailComponents),
                "Select a filled region...".LocalizeOrDefault());
            if (reference is null)
            {
                return null;
            }

            // Return the selected element.
            return doc.Document.GetElement(reference) as FilledRegion;
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete filled region selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) filled region and returns it; otherwise returns null.
    /// </summary>
    public static IList<FilledRegion> SelectFilledRegions(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the filled regions.
            var references = doc.Selection.PickObjects(
                ObjectType.Element,
                new CategoryFilter(BuiltInCategory.OST_DetailComponents),
                "Select one or more filled regions...".LocalizeOrDefault());
            if (references is null)
            {
                return null;
            }

            // Return the selected elements.
            var filledRegions = new List<FilledRegion>();
            foreach (var reference in references)
            {
                if (reference is null)
                {
                    continue;
                }
                // Non-filled-region detail components are silently skipped.
                if (doc.Document.GetElement(reference) is FilledRegion fr)
                {
                    filledRegions.Add(fr);
                }
            }
            return filledRegions;
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete filled regions selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select nodes and/or lighting devices or link models or a combination and returns the corresponding element infos;
    /// otherwise returns null.
    /// </summary>
    public static IList<ElementInfo> SelectCategoryElements(this UIDocument doc, BuiltInCategory category, string toolTip)
    {
        // Allowed models are derived from the elements currently in the host and loaded links; doc
        // must not be null here because doc.Document is read before any check.
        return doc.SelectCategoryElements(category, toolTip, doc.Document.ApplicableModels(category));
    }

    /// <summary>
    /// Prompts the user to select nodes and/or lighting devices or link models or a combination and returns the corresponding element infos;
    /// otherwise returns null.
    /// </summary>
    public static IList<ElementInfo> SelectCategoryElements(this UIDocument doc, BuiltInCategory category, string toolTip, AllowedModels allowedModels)
    {
        // Argument check(s).
        // N/A

        // Body.
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Which models are applicable?
            var enumFlags = allowedModels.GetEnumFlags();

            // Both allowed.
            if (enumFlags.Contains(AllowedModels.Host) && enumFlags.Contains(AllowedModels.Links))
            {
                // With both allowed, points on elements are picked so a single filter can accept
                // host and linked elements together.
                return doc.Selection.PickObjects(ObjectType.PointOnElement, new LinkCategoryFilter(doc.Document, [category]), toolTip).GetElements(doc.Document).ToList();
            }
            
            // Only host applicable.
            if (enumFlags.Contains(AllowedModels.Host))
            {
                // Host only: whole elements are picked and each is wrapped directly in an
                // ElementInfo.
                return
                    doc.Selection.PickObjects(ObjectType.Element, new CategoryFilter(category), toolTip)
                        .Select(x => new ElementInfo(doc.Document.GetElement(x))).ToList();
            }

            // Only link applicable.
            if (enumFlags.Contains(AllowedModels.Links))
            {
                // Links only: LinkedElement picks return references into the linked documents,
                // which GetElements resolves.
                return doc.Selection.PickObjects(ObjectType.LinkedElement, new LinkCategoryFilter(doc.Document, [category]), toolTip).GetElements(doc.Document).ToList();
            }

            // Reached only when allowedModels contains neither flag.
            return null;
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete category selection.".LocalizeOrDefault());
            return null;
        }

    }

    /// <summary>
    /// Enum of allowed host and/or link models.
    /// </summary>
    [Flags]
    public enum AllowedModels
    {
        /// <summary>
        /// Nothing allowed.
        /// </summary>
        None = 0,

        /// <summary>
        /// Host document is allowed.
        /// </summary>
        Host = 1 << 0,

        /// <summary>
        ///  Linked documents are allowed.
        /// </summary>
        Links = 1 << 1
    }

    /// <summary>
    /// Determines the legitimate link document options based on available elements in both the host and link documents.
    /// </summary>
    public static AllowedModels ApplicableModels(this Document doc, BuiltInCategory category)
    {
        // Argument check(s).
        // N/A
            
        // Body.
        var hostElements = doc.GetElementsOfCategory(category);
        // Only loaded links are queried, so elements in unloaded links do not make Links
        // applicable.
        var linkElements = doc.GetLoadedLinkedDoumentInfos().SelectMany(x => x.LinkDocument.GetElementsOfCategory(category));
        return ApplicableModels(hostElements, linkElements);
    }

    /// <summary>
    /// Maps element presence to flags. Example: host empty and links non-empty gives Links only;
    /// both non-empty gives Host | Links; both empty gives Host.
    /// </summary>
    public static AllowedModels ApplicableModels(IEnumerable<Element> hostDocumentElements, IEnumerable<Element> linkDocumentElements)
    {
        // Argument check(s).
        // N/A

        // Body.
        var result = AllowedModels.None;
        // Host is allowed only when the host document has at least one element of the category.
        result = result.SetEnumFlag(AllowedModels.Host, !hostDocumentElements.IsNullOrEmptyValrefen());
        // Links is allowed only when some loaded linked document has at least one element of the
        // category.
        result = result.SetEnumFlag(AllowedModels.Links, !linkDocumentElements.IsNullOrEmptyValrefen());

        // Make sure Host is allowed always.
        if (hostDocumentElements.IsNullOrEmptyValrefen() && linkDocumentElements.IsNullOrEmptyValrefen())
        {
            result = result.SetEnumFlag(AllowedModels.Host, true);
        }

        // Return result.
        return result;
    }

    /// <summary>
    /// Prompts the user to select a calculation points element and returns it; otherwise returns null.
    /// </summary>
    public static Element SelectCalcPointsElement(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        // Body.
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the element.
            var reference = doc.Selection.PickObject(
                ObjectType.Element,
                new CalcPointsInstanceFilter(),
                "Select calculation points...".LocalizeOrDefault());
            if (reference is null)
            {
                return null;
            }

            // Return the selected element.
            return doc.Document.GetElement(reference);
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete calculation points selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select multiple calculation points elements and returns them; otherwise returns null.
    /// </summary>
    public static List<Element> SelectCalcPointsElements(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        // Body.
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select elements.
            var references = doc.Selection.PickObjects(
                ObjectType.Element,
                new CalcPointsInstanceFilter(),
                "Select calculation points...".LocalizeOrDefault());
            if (references is null)
            {
                return null;
            }

            // Return the selected elements.
            return references.Where(r => r is not null).Select(@ref => doc.Document.GetElement(@ref)).Where(e => e is not null).ToList();
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete calculation points selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select an element with calculation points and returns it; otherwise returns null.
    /// </summary>
    public static Element SelectElementWithCalcPoints(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        // Body.
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the element.
            var reference = doc.Selection.PickObject(
                ObjectType.Element,
                new ElementWithCalcPointsFilter(),
                "Select calculation points...".LocalizeOrDefault());
            if (reference is null)
            {
                return null;
            }

            // Return the selected element.
            return doc.Document.GetElement(reference);
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete calculation points selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select elements with projected calculation points and returns element info references to them; 
    /// otherwise returns null.
    /// </summary>
    public static List<ElementInfo> SelectProjectedCalcPointElements(this UIDocument doc, List<ElementInfo> preselected = null)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        // Body.
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select elements.
            var references = doc.Selection.PickObjects(
                ObjectType.Element,
                new CalcPointProjectionElementFilter(),
                "Select Elements...".LocalizeOrDefault(),
                preselected.EmptyIfNullValrefen().Select(e => new Reference(e.Element)).ToList());
            if (references is null)
            {
                return null;
            }

            // Return the selected elements.
            return references.GetElements(doc.Document).ToList();
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete non-opening element selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select element masking others from calculation point projection and returns 
    /// an element info reference to it; otherwise returns null.
    /// </summary>
    public static List<ElementInfo> SelectCalcPointMaskingElements(this UIDocument doc, List<ElementInfo> preselected = null)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        // Body.
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select.
            var references = doc.Selection.PickObjects(
                ObjectType.Element,
                new CalcPointMaskingElementFilter(),
                "Select Elements...".LocalizeOrDefault(),
                preselected.EmptyIfNullValrefen().Select(e => new Reference(e.Element)).ToList());
            if (references is null)
            {
                return null;
            }

            // Return the selected elements.
            return references.GetElements(doc.Document).ToList();
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete non-opening element selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select a calculation points family instance and returns it; otherwise returns null.
    /// </summary>
    public static CalcPointsDefinitionInstance SelectCalcPointDefinitionInstance(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        // Body.
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the element.
            var reference = doc.Selection.PickObject(
                ObjectType.Element,
                new CalcPointsDefinitionInstanceFilter(),
                "Select calculation points family instance...".LocalizeOrDefault());
            if (reference is null)
            {
                return null;
            }

            // Get the corresponding document element.
            var e = doc.Document.GetElement(reference);
            if (e is null)
            {
                return null;
            }

            // Retrieve the one and only calc points definition instance.
            var cpdis = ElumToolsCommandCache.GetCalcPointsDefinitionInstances(e);
            // An element with no calc points definition instance yields null rather than an error.
            if (cpdis is null || !cpdis.Any())
            {
                return null;
            }
            // Single throws if the element has more than one definition instance; that exception
            // is logged by the general handler and the method returns null.
            var cpdi = cpdis.Single();
            return cpdi;
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete calculation points selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) a room, space, area, or region and returns it; otherwise returns null.
    /// </summary>
    public static BoundaryElement SelectBoundaryElement(this UIDocument doc)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the element.
            var reference = doc.Selection.PickObject(
                ObjectType.Element,
                new BoundaryElementFilter(),
                "Select a room, space, area, or region...".LocalizeOrDefault());
            if (reference is null)
            {
                return null;
            }

            // Return the selected boundary element.
            var element = doc.Document.GetElement(reference);
            if (element is null)
            {
                return null;
            }
            // The second argument is passed as false to BoundaryElement.Create here and in
            // SelectBoundaryElements.
            return BoundaryElement.Create(new ElementInfo(element), false);
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete boundary element selection...".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) boundary elements and returns them; otherwise returns null.
    /// </summary>
    public static List<BoundaryElement> SelectBoundaryElements(this UIDocument doc, List<Element> preselected = null)
    {
        // Argument check(s).
        if (doc is null || doc.Document is null)
        {
            return null;
        }

        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the elements.
            var references = doc.Selection.PickObjects(
                ObjectType.Element,
                new BoundaryElementFilter(),
                "Select one or more rooms, spaces, areas, and/or regions...".LocalizeOrDefault(),
                preselected.EmptyIfNullValrefen().Select(e => new Reference(e)).ToList());
            if (references is null)
            {
                return null;
            }

            // Return the selected boundary elements.
            return BoundaryElement.Create(references.Where(r => r is not null).Select(@ref => doc.Document.GetElement(@ref)).Where(e => e is not null)
                .Select(e => new ElementInfo(e)), false).ToList();
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete boundary elements selection...".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) a line element and returns it; otherwise returns null.
    /// </summary>
    public static LineElement SelectLineElement(this UIDocument doc)
    {
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the element.
            var reference = doc.Selection.PickObject(
                ObjectType.Element,
                new LineElementFilter(),
                "Select a line element...".LocalizeOrDefault());

            // Return the selected line element.
            return LineElement.Create(new ElementInfo(doc.Document.GetElement(reference)));
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete line element selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Prompts the user to select (pick) line elements and returns them; otherwise returns null.
    /// </summary>
    public static List<LineElement> SelectLineElements(this UIDocument doc, List<Element> preselected = null)
    {
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the elements.
            var references = doc.Selection.PickObjects(
                ObjectType.Element,
                new LineElementFilter(),
                "Select one or more line elements...".LocalizeOrDefault(),
                preselected.EmptyIfNullValrefen().Select(e => new Reference(e)).ToList());

            // Return the selected line elements.
            return LineElement.Create(references.Select(@ref => new ElementInfo(doc.Document.GetElement(@ref)))).ToList();
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete line elements selection.".LocalizeOrDefault());
            return null;
        }
    }
    
    /// <summary>
    /// Prompts the user to select a luminaire instance and returns it; otherwise returns null.
    /// </summary>
    public static LuminaireFamilyInstance SelectLuminaireInstance(this UIDocument doc)
    {
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Select the element.
            var reference = doc.Selection.PickObject(
                ObjectType.Element,
                new CategoryFilter(BuiltInCategory.OST_LightingFixtures),
                "Select a luminaire...".LocalizeOrDefault());
            var element = doc.Document.GetElement(reference);
            if (LuminaireFamilyInstance.IsLuminaireFamilyInstance(element))
            {
                return new LuminaireFamilyInstance(element);
            }
            // A lighting fixture that is not a luminaire family instance is treated as a failure,
            // logged by the handler below, and null is returned.
            throw new InvalidOperationException("Selected element was not a luminaire family instance.".LocalizeOrDefault());
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete luminaire instance selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Lets the user pick a ceiling tile and returns the picked points (roughly) corresponding to the
    /// corners.
    /// </summary>
    public static List<Vector3> SelectCeilingGrid(this UIDocument doc)
    {
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Check the active view work plane.
            if (doc.ActiveView.SketchPlane is null)
            {
                RevitTransactionWrapper.InvokeTransaction(
                    doc.Document,
                    () => doc.ActiveView.SetDefaultWorkPlane(),
                    "Set default view workplane for " + doc.ActiveView.Name,
                    "Could not set default view workplane for " + doc.ActiveView.Name);
            }

            // Pick three points.
            var pick1 = doc.Selection.PickPoint("Select ceiling grid tile corner (1 of 3)...".LocalizeOrDefault());
            var pick2 = doc.Selection.PickPoint("Select ceiling grid tile corner (2 of 3)...".LocalizeOrDefault());
            var pick3 = doc.Selection.PickPoint("Select ceiling grid tile corner (3 of 3)...".LocalizeOrDefault());

            // Return the picked points as a list.
            return new List<Vector3>(new []
                {pick1.ToVector3(), pick2.ToVector3(), pick3.ToVector3()});    
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete ceiling grid selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Creates a sketch plane through the view origin with the view direction as its normal and
    /// assigns it to the view. Modifies the document, so it must run inside a transaction.
    /// </summary>
    public static void SetDefaultWorkPlane(this View view)
    {
        var origin = view.Origin;
        var normal = view.ViewDirection;
        var plane = Plane.CreateByNormalAndOrigin(normal, origin);
        var sketchPlane = SketchPlane.Create(view.Document, plane);
        view.SketchPlane = sketchPlane;
    }

    /// <summary>
    /// Lets the user pick an angle of rotation and returns the two picked points.
    /// </summary>
    public static List<Vector3> SelectRotationAngle(this UIDocument doc)
    {
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Pick two points.
            var pick1 = doc.Selection.PickPoint("Select rotation angle (1 of 2)...".LocalizeOrDefault());
            var pick2 = doc.Selection.PickPoint("Select rotation angle (2 of 2)...".LocalizeOrDefault());

            // Return the picked points as a list.
            return new List<Vector3>(new[]
                { pick1.ToVector3(), pick2.ToVector3() });
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete rotation selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Lets the user pick a direction and returns it as a unit vector.
    /// </summary>
    public static Vector3 SelectDirection(this UIDocument doc)
    {
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Pick two points.
            var pick1 = doc.Selection.PickPoint("Select direction (1 of 2)...".LocalizeOrDefault()).ToVector3();
            var pick2 = doc.Selection.PickPoint("Select direction (2 of 2)...".LocalizeOrDefault()).ToVector3();
            // Picking the same point twice gives a zero-length segment, whose unit direction
            // depends on LineSegment3.
            var dir = new LineSegment3(pick1, pick2);

            // Return unit direction vector.
            return dir.DirectionUnit;
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete rotation selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Lets the user pick a point and returns it.
    /// </summary>
    public static Vector3 SelectPoint(this UIDocument doc)
    {
        try
        {
            // Check the active view.
            if (!doc.ActiveViewAllowsSelection())
            {
                return null;
            }

            // Pick a point.
            var point = doc.Selection.PickPoint("Select point...".LocalizeOrDefault()).ToVector3();

            // Return the picked point.
            return point;
        }
        catch (OperationCanceledException)
        {
            return null;
        }
        catch (Exception ex)
        {
            ex.Log("Unable to complete rotation selection.".LocalizeOrDefault());
            return null;
        }
    }

    /// <summary>
    /// Lets the user pick a set of points and returns them as an area region.
    /// </summary>
    public static Region3 SelectDrawArea(this UIDocument doc)
    {
        // Check the active view.
        if (!doc.ActiveViewAllowsSelection())
        {
            return null;
        }

        // Pick the points.
        var vectors = new List<Vector3>();
        var count = 0;
        // The loop ends only when the user presses ESC (cancel), so cancelling here finishes the
        // area rather than aborting it as in the other methods.
        while (true)
        {
            // Incremented before the pick so the prompt counts from 1; the total is unknown, hence
            // the "?" in the prompt.
            count++;

            // Pick a point.
            try
            {
                vectors.Add(
                    doc.Selection.PickPoint(
                        $"Select area point ({count} of ?) -- Press ESC to finish...").ToVector3());
            }

            // User cancelled - done.
            catch (OperationCanceledException)
            {
                // Points picked before the cancel are kept and passed on to region creation.
                break;
            }

            // Something went wrong.
            catch (Exception ex)
            {
                ex.Log("Unable to complete area selection.".LocalizeOrDefault());
                // Any other failure abandons the whole drawing and discards the points picked so
                // far.
                return null;
            }
        }

        // Try and create a region.
        try
        {
            // Any failure building the polygon, surface or region from the picked points (for
            // example too few points) is swallowed and yields null without logging.
            var region = new Region3(new Surface3(new Polygon3(vectors)));
            // A region that constructs but fails IsValid is also reported as null, so callers
            // cannot tell an invalid shape from a cancel.
            if (!(region is null) && region.IsValid())
            {
                return region;
            }
            return null;
        }
        catch (Exception)
        {
            return null;
        }
    }

    /// <summary>
    /// Lets the user pick the insertion point(s) of the passed luminaire symbol and returns a list of resulting ids.
    /// </summary>
    public static List<ElementId> PlaceNewInstances(this UIDocument doc, FamilySymbol symbol)
    {
        // Listen for document changed events to record the element ids of all elements placed.
        // The reason we're doing is is that it'll be possible to capture the full list when the user either finishes or terminates.
        CreatedElementIds = new List<ElementId>();
        // The handler stays attached only for the duration of the placement prompt, so only
        // elements added while the user is placing instances are recorded. Detaching right after
        // the prompt keeps later document changes out of the list.
        doc.Application.Application.DocumentChanged += DocumentChanged;
        // This call blocks until the user finishes or cancels placement; every DocumentChanged
        // raised meanwhile appends its added ids to CreatedElementIds.
        try
        {
            doc.PromptForFamilyInstancePlacement(symbol);
        }
        catch (OperationCanceledException)
        {
            // Ending placement with ESC is the normal way to finish; the recorded ids are kept.
        }
        finally
        {
            doc.Application.Application.DocumentChanged -= DocumentChanged;
        }

        // Return
        return CreatedElementIds;
    }
    /// <summary>
    /// Shared static state written by DocumentChanged and reset at the start of each
    /// PlaceNewInstances call, so only one placement session can be recorded at a time and a new
    /// call discards the previous list.
    /// </summary>
    private static List<ElementId> CreatedElementIds;

    private static void DocumentChanged(object sender, DocumentChangedEventArgs e)
    {
        // Adds every element id the change reports as added, which can include elements other than
        // the placed instances if the change creates them too.
        CreatedElementIds.AddRange(e.GetAddedElementIds());
    }

    /// <summary>
    /// Determines whether the passed view argument supports graphical selection.
    /// </summary>
    public static bool ActiveViewAllowsSelection(this UIDocument doc)
    {
        // A non-graphical view cannot be picked in, so the user is told and every selection method
        // returns null.
        if (doc.ActiveView.IsGraphical())
        {
            return true;
        }
        RevitMessages.GraphicalViewRequired();
        return false;
    }

    #endregion

}
