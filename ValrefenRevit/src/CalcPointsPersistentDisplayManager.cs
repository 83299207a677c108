using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Valrefen.Core;

namespace Valrefen.Revit;

/// <summary>
/// Persists per-view result visibility as extensible-storage data elements, intended as one element
/// per view, and keeps duplicates and stale entries pruned.
/// </summary>
[SupportedOSPlatform("windows")]
public class CalcPointsPersistentDisplayManager
{
    /// <summary>
    /// Save results visibility settings for a view (i.e. which are visible are visible).
    /// Only save information for one <see cref="View"/>; the existing information will be completely overwritten.
    /// </summary>
    /// <param name="document"></param>
    /// <param name="info"></param>
    public static void Save(Document document, ViewResultsInfo info)
    {
        // Orphans are pruned before writing so the saved set never grows with entries for deleted
        // views or entries with nothing to show.
        DeleteOrphanedViewResultsInfo(document);

        // Removing the existing entries for this view first is what makes a save overwrite them
        // instead of adding a second entry for the same view.
        DeleteViewResultsInfo(document, info.ViewId);

        RevitTransactionWrapper.InvokeTransaction(document,
            () =>
            {
                // Each save creates a new storage element that holds the whole settings object for
                // the view.
                DataStorage.Create(document).ResultsVisibilitySettings = info;
            },
            "Save results visibility settings.",
            "Could not save results visibility settings.");
    }

    /// <summary>
    /// Find all the results visibility settings for all views that have this information saved in the supplied document
    /// </summary>
    /// <param name="document"></param>
    /// <returns></returns>
    public static IEnumerable<ViewResultsInfo> FindAllViewResultsInfo(Document document)
    {
        return FindAllViewResultsInfoElements(document).Select(x => x.ResultsVisibilitySettings);
    }

    /// <summary>
    /// Find all the results visibility settings for all views that have this information saved in the supplied document
    /// </summary>
    /// <param name="document"></param>
    /// <returns></returns>
    private static IEnumerable<Element> FindAllViewResultsInfoElements(Document document)
    {
        using FilteredElementCollector points = new(document);
        // The list is materialized before the collector is disposed at the end of this method, so
        // callers never enumerate a disposed collector.
        return points
            .OfClass(typeof(DataStorage))
            .WherePasses(new ExtensibleStorageFilter(ExtensibleStorage.ResultsVisibilitySchema.GUID))
            .ToList();
    }

    /// <summary>
    /// Find the results visibility setting for a specific <see cref="View"/>
    /// </summary>
    /// <param name="document"></param>
    /// <param name="viewId"></param>
    /// <returns></returns>
    public static ViewResultsInfo FindViewResultsInfo(Document document, string viewId)
    {
        return FindViewResultsInfoElement(document, viewId)?.ResultsVisibilitySettings;
    }

    /// <summary>
    /// Find the results visibility setting for a specific <see cref="View"/>
    /// </summary>
    /// <param name="document"></param>
    /// <param name="viewId"></param>
    /// <returns></returns>
    private static Element FindViewResultsInfoElement(Document document, string viewId)
    {
        // Entries whose settings cannot be read yield a null view id and so only match a null view
        // id.
        IEnumerable<Element> results = FindAllViewResultsInfoElements(document)
            .Where(e => e.ResultsVisibilitySettings?.ViewId == viewId);

        // Duplicates for one view are resolved here: the newest by CreatedUtc wins and the rest
        // are deleted as a side effect of a lookup.
        if (results.Count() > 1)
        {
            Element foundElement = results.MaxBy(x => x.ResultsVisibilitySettings.CreatedUtc);

            // delete all but the one which was the most recently created
            List<ElementId> oldElementIds =
                results
                .Except([foundElement])
                .Select(e => e.Id)
                .ToList();
            // This opens a transaction, so a call that finds duplicates also writes to the
            // document.
            RevitTransactionWrapper.InvokeTransaction(document, () => document.SafeDelete(oldElementIds), "Delete results visibilty settings", "Could not delete results visibility settings");

            return foundElement;
        }

        // Returns null when no entry exists, so FindViewResultsInfo returns null in that case.
        return results.FirstOrDefault();
    }

    /// <summary>
    /// Delete the results visibility setting for a specific <see cref="View"/>
    /// </summary>
    /// <param name="document"></param>
    /// <param name="viewId"></param>
    public static void DeleteViewResultsInfo(Document document, string viewId)
    {
        // gather all keys in this document
        List<ElementId> idsToDelete = FindAllViewResultsInfoElements(document)
            .Where(e => e.ResultsVisibilitySettings?.ViewId == viewId)
            .EmptyIfNullValrefen()
            .Select(e => e.Id)
            .ToList();

        // The transaction is skipped when nothing matches, so no empty transaction is opened.
        if (!idsToDelete.IsNullOrEmptyValrefen())
        {
            RevitTransactionWrapper.InvokeTransaction(document,
                () => document.SafeDelete(idsToDelete).Any(),
                "Delete results visibilty settings",
                "Could not delete results visibility settings");
        }
    }

    /// <summary>
    /// Delete all results visibility setting
    /// </summary>
    /// <param name="document"></param>
    public static void DeleteAllViewResultsInfo(Document document)
    {
        // The transaction is opened even when no elements are found.
        List<ElementId> elementIds = FindAllViewResultsInfoElements(document).Select(e => e.Id).ToList();

        RevitTransactionWrapper.InvokeTransaction(document,
            () => document.SafeDelete(elementIds),
            "Delete all View Results Info");
    }

    /// <summary>
    /// Delete all <see cref="ViewResultsInfo"/> whose view no longer exists or that have nothing to display
    /// </summary>
    /// <param name="document"></param>
    private static void DeleteOrphanedViewResultsInfo(Document document)
    {
        // View UniqueIds are compared as strings, matching the ViewId stored in the settings.
        HashSet<string> viewIds = document.GetAllDocumentViews().Select(v => v.UniqueId).ToHashSet();

        // The sequence is lazy, so each loop step below runs another collector query against the
        // document.
        IEnumerable<ViewResultsInfo> infos = FindAllViewResultsInfoElements(document)
            .Select(e => e.ResultsVisibilitySettings)
            .WhereNotNullValrefen();

        // check for orphanded settings
        foreach (ViewResultsInfo info in infos)
        {
            // The && binds before the ||: an entry is orphaned if its view is gone, or if it has
            // no enabled points and results are hidden.
            if (!viewIds.Contains(info.ViewId) || info.EnabledCalcPointInstanceIds.IsNullOrEmptyValrefen() && !info.ResultsVisible)
            {
                // This deletes every entry for that view id, including duplicates, in its own
                // transaction.
                DeleteViewResultsInfo(document, info.ViewId);
            }
        }
    }

    /// <summary>
    /// Use to restore a view that was not previously generated during the session, but identified as having results visible.
    /// </summary>
    /// <param name="view"></param>
    public static void RestoreResults(View view)
    {
        // A sheet is restored along with every view placed on it, so results reappear inside
        // viewports too.
        List<View> views = [view];

        if (view is ViewSheet sheet)
        {
            IEnumerable<View> containedViews = sheet
                .GetAllPlacedViews()
                .Select(x => view.Document.GetElement(x))
                .Cast<View>();
            views.AddRange(containedViews);
        }

        ViewResults.RestoreResults(views);
    }
}
