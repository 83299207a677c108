/*
 * Wraps one Revit family instance of the calculation points family and keeps its definition, point
 * series and results, which live in extensible storage on that instance, in lazily loaded caches;
 * each property setter writes straight back to storage. The geometry update paths (level-hosted
 * from boundary and line elements, face-hosted from the host face) rebuild the definition, then
 * regenerate the series and drop stale results. Projected definitions go through the point
 * projector. Simple ones get a masking region built from mask element footprints, with a shared
 * progress form that appears only after two seconds. Results are merged per calculation mode,
 * turned into statistics and written into the instance's shared parameters, which needs an open
 * Revit transaction that some methods open themselves. Static helpers recognize calc points
 * elements and filter instance lists by working-view visibility or by whether their ids match.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Revit.My.Resources;
using Valrefen.WeatherData;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Diagnostics;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using EnumResourceConverterModule = Valrefen.Core.EnumResourceConverterModule;
using ValrefenUnitConversion = Valrefen.Core.ValrefenUnitConversion;
using MiscellaneousExtensions = Valrefen.Core.MiscellaneousExtensions;
using NumericExtensions = Valrefen.Core.NumericExtensions;
using StringExtensions = Valrefen.Core.StringExtensions;
using Units = Valrefen.Core.Units;
using Definition = Valrefen.Core.CalcPoints.Definition;

#nullable enable
namespace Valrefen.Revit;

/// <summary>
/// <para>This class provides functions and properties for interacting with calculation points stored as family instances with point extensible storage.</para>
/// </summary>
[SupportedOSPlatform("windows")]
public class CalcPointsDefinitionInstance
{
    /// <summary>
    /// Filled from Instance on the first HostInfo read and never cleared afterwards, so it keeps
    /// describing the host as it was at that moment.
    /// </summary>
    private FamilyInstanceHostInfo _HostInfo;
    /// <summary>
    /// Null means "not loaded yet", so the getter reads storage again on every access for as long
    /// as storage yields null.
    /// </summary>
    private Definition _CalcPointsDefinition;
    /// <summary>
    /// Series cache, which follows the same null-means-unloaded rule; the CalcPointsSeries setter
    /// writes through to storage.
    /// </summary>
    private SeriesGroup _CalcPointsSeries;
    /// <summary>
    /// Results cache; after CalcPointsResults is set to null, the next get reads storage again.
    /// </summary>
    private ResultGroup _CalcPointsResults;
    /// <summary>
    /// Association caches are derived from the definition geometry's region and line ids; the
    /// CalcPointsDefinition setter clears all three so they rebuild against the new ids.
    /// </summary>
    private List<ElementInfo> _AssociatedElements;
    private List<BoundaryElement> _AssociatedBoundaryElements;
    private List<LineElement> _AssociatedLineElements;
    /// <summary>
    /// Built from the instance's sub-components on first access and never reset.
    /// </summary>
    private List<CalcPointsResultsInstance> _CalcPointsResultsInstances;

    /// <summary>
    /// <para>Provides an enumeration of element information for a set of cached solids to use for masking.</para>
    /// </summary>
    public IEnumerable<ElementInfo> ViewerElementCache;
    /// <summary>
    /// Static, so one progress form and one timer are shared by every instance; CloseProgressForm
    /// resets both for the next masking run.
    /// </summary>
    private static ElumToolsProgressForm ProgressForm;
    private static Stopwatch StopWatch;
    /// <summary>
    /// Progress counters for a masking run, reset by GetMaskingRegion and advanced only when
    /// progress is shown.
    /// </summary>
    private int MaskCounter;
    private int MaskTotal;

    /// <summary>
    /// Reached only through Create, which has already checked that the element is a calc points
    /// main family instance.
    /// </summary>
    private CalcPointsDefinitionInstance(FamilyInstance instance)
    {
        if (instance is null)
        {
            StringExtensions.Log("CalcPointsDefinitionInstance constructor: instance is null (should not happen as Create() guards this)");
        }

        Instance = instance;
    }

    /// <summary>
    /// <para>Returns true if the element is family instance a Calc Points Definition family, otherwise returns false.</para>
    /// </summary>
    /// <param name="element"></param>
    public static bool IsInstance(Autodesk.Revit.DB.Element element)
    {
        // Handles null input by logging it and returning false, with no exception thrown.
        if (element is null)
        {
            StringExtensions.Log("CalcPointsDefinitionInstance.IsInstance: element is null, returning false");
            return false;
        }

        // The single negated type pattern works as a guard: anything that is not a FamilyInstance
        // is rejected before the cast below.
        switch (element)
        {
            case not FamilyInstance:
                {
                    return false;
                }
        }

        try
        {
            var familyInstance = (FamilyInstance)element;
            if (familyInstance.Symbol is null)
            {
                StringExtensions.Log($"CalcPointsDefinitionInstance.IsInstance: Symbol is null for element {element.Id}, returning false");
                return false;
            }

            // Only the level-hosted and face-hosted main family names are accepted here, whereas
            // IsCalcPoints tests membership in CalcPointsFamilyInfo.FamilyNames; null names on
            // either side are compared as empty strings.
            if ((familyInstance.Symbol.FamilyName ?? "") != (CalcPointsFamilyInfo.get_FamilyName(CalcPointsFamilyKind.LevelHostedMain) ?? "")
                && (familyInstance.Symbol.FamilyName ?? "") != (CalcPointsFamilyInfo.get_FamilyName(CalcPointsFamilyKind.FaceHostedMain) ?? ""))
            {
                return false;
            }

            return true;
        }
        catch (Exception e)
        {
            // Any exception while reading the symbol or family names is logged and treated as "not
            // an instance".
            e.Log("CalcPointsDefinitionInstance.IsInstance: Exception checking element " + element?.Id);
            StringExtensions.Log("CalcPointsDefinitionInstance.IsInstance: Returning false due to exception");
            return false;
        }
    }

    /// <summary>
    /// <para>The the input element info is containing a Revit FamilyInstance element of the Calc Points family and is neightear a DWF nor a DWG link, otherwise returns false.</para>
    /// </summary>
    public static bool IsCalcPoints(ElementInfo element)
    {
        if (element is null)
        {
            StringExtensions.Log("CalcPointsDefinitionInstance.IsCalcPoints: element is null, returning false");
            return false;
        }

        // An info whose Element is null is rejected without logging, unlike a null info.
        if (element.Element is null)
        {
            return false;
        }

        // Elements reached through a link are rejected even when their family name matches, so
        // only host-document calc points count.
        if (element.Link is not null)
        {
            return false;
        }

        switch (element.Element)
        {
            case not FamilyInstance:
                {
                    return false;
                }
        }

        try
        {
            var familyInstance = (FamilyInstance)element.Element;
            if (familyInstance.Symbol is null)
            {
                StringExtensions.Log($"CalcPointsDefinitionInstance.IsCalcPoints: Symbol is null for element {element.Element.Id}, returning false");
                return false;
            }

            // Guards the Contains call below, which would otherwise throw on a null name
            // collection.
            if (CalcPointsFamilyInfo.FamilyNames is null)
            {
                StringExtensions.Log("CalcPointsDefinitionInstance.IsCalcPoints: FamilyNames is null, returning false");
                return false;
            }

            if (CalcPointsFamilyInfo.FamilyNames.Contains(familyInstance.Symbol.FamilyName))
            {
                return true;
            }

            return false;
        }
        catch (Exception e)
        {
            e.Log("CalcPointsDefinitionInstance.IsCalcPoints: Exception checking element " + element?.Element?.Id);
            StringExtensions.Log("CalcPointsDefinitionInstance.IsCalcPoints: Returning false due to exception");
            return false;
        }
    }

    /// <summary>
    /// <para>Create a new CalcPointsDefinitionInstance object. Returns null if not a CalcPoints family instance.</para>
    /// </summary>
    public static CalcPointsDefinitionInstance Create(Autodesk.Revit.DB.Element element)
    {
        // Callers must check for null, because the method returns null for null input, for a
        // non-calc-points element and for any exception.
        if (element is null)
        {
            StringExtensions.Log("CalcPointsDefinitionInstance.Create: element is null, returning null");
            return null;
        }

        try
        {
            // IsInstance has already confirmed the FamilyInstance type, so this cast cannot fail.
            return IsInstance(element) ? new CalcPointsDefinitionInstance((FamilyInstance)element) : null;
        }
        catch (Exception e)
        {
            e.Log("CalcPointsDefinitionInstance.Create: Exception creating instance for element " + element?.Id);
            StringExtensions.Log("CalcPointsDefinitionInstance.Create: Returning null due to exception");
            return null;
        }
    }

    /// <summary>
    /// <para>Returns the source collection if there are no invalid Calc Points instances, otherwise returns only the valid instances.</para>
    /// </summary>
    /// <param name="instances"></param>
    /// <param name="showAlert"></param>
    public static IEnumerable<CalcPointsDefinitionInstance> FilterByWorkingViewVisibility(
      IEnumerable<CalcPointsDefinitionInstance> instances,
      bool showAlert)
    {
        // A null collection becomes an empty sequence; every other early exit returns the input
        // unchanged, so filtering only ever removes items when every lookup succeeds.
        if (instances is null)
        {
            StringExtensions.Log("CalcPointsDefinitionInstance.FilterByWorkingViewVisibility: instances is null, returning empty collection");
            return Enumerable.Empty<CalcPointsDefinitionInstance>();
        }

        try
        {
            // When the settings path is missing, nothing is filtered.
            if (ApplicationData.Settings?.Calculation?.SpatialElements is null)
            {
                StringExtensions.Log("CalcPointsDefinitionInstance.FilterByWorkingViewVisibility: Settings path is null, returning original instances");
                return instances;
            }

            if (ApplicationData.Settings.Calculation.SpatialElements.FilterByViewVisibility)
            {
                // The document is taken from the first entry; if that entry or its Instance is
                // null, the block is skipped and the input comes back unfiltered.
                var document = instances.FirstOrDefault()?.Instance?.Document;
                if (document is not null)
                {
                    var workingView = document.FindOrCreateWorkingView3d(ElumToolsWorkingView.WorkingView);
                    if (workingView is null)
                    {
                        StringExtensions.Log("CalcPointsDefinitionInstance.FilterByWorkingViewVisibility: workingView is null, returning original instances");
                        return instances;
                    }

                    // Null entries and entries with no Instance are dropped before the visibility
                    // check; if nothing is left, the result is empty.
                    var elementInfos = instances
                        .Where(x => x?.Instance is not null)
                        .Select(x => new ElementInfo(x.Instance))
                        .ToList();

                    if (elementInfos.IsNullOrEmptyValrefen())
                    {
                        StringExtensions.Log("CalcPointsDefinitionInstance.FilterByWorkingViewVisibility: No valid element infos, returning empty collection");
                        return Enumerable.Empty<CalcPointsDefinitionInstance>();
                    }

                    // Visibility is judged in the 3D working view, and only elements that survive
                    // the export visibility filter contribute ids.
                    var visibleElements = elementInfos.FilterExportElementsByViewVisibility(workingView);
                    if (visibleElements is null)
                    {
                        StringExtensions.Log("CalcPointsDefinitionInstance.FilterByWorkingViewVisibility: FilterExportElementsByViewVisibility returned null, returning original instances");
                        return instances;
                    }

                    // Matching uses UniqueId strings gathered into a hash set, so each lookup in
                    // the filters below is constant time.
                    var visibleIds = visibleElements
                        .Where(e => e?.Element is not null)
                        .Select(e => e.Element.UniqueId)
                        .ToHashSet();

                    // Both queries are deferred, so they are evaluated again each time the caller
                    // or the alert enumerates them.
                    var filteredInstances = instances.Where(x => x?.Instance is not null && visibleIds.Contains(x.Instance.UniqueId));
                    var invisibleInstances = instances.Where(x => x?.Instance is not null && !visibleIds.Contains(x.Instance.UniqueId));

                    // The count covers null entries too. Example: 5 instances with 3 visible ids
                    // gives 3 < 5, so the 3 visible ones are returned and the 2 hidden definition
                    // names go to the alert; if all 5 are visible, the original sequence comes
                    // back untouched.
                    if (visibleIds.Count < Enumerable.Count(instances))
                    {
                        if (showAlert)
                        {
                            var invisibleCalcPointsFamilyNames = invisibleInstances
                                .Where(x => x?.CalcPointsDefinition is not null)
                                .Select(x => x.CalcPointsDefinition.Name);

                            // The alert is raised only if at least one hidden instance has a
                            // readable definition name.
                            if (Enumerable.Any(invisibleCalcPointsFamilyNames))
                            {
                                RevitMessages.InvisibleCalcPointsFamilyMessage(invisibleCalcPointsFamilyNames);
                            }
                        }

                        return filteredInstances;
                    }
                }
            }

            return instances;
        }
        catch (Exception e)
        {
            e.Log("CalcPointsDefinitionInstance.FilterByWorkingViewVisibility: Exception filtering instances");
            StringExtensions.Log("CalcPointsDefinitionInstance.FilterByWorkingViewVisibility: Returning original instances due to exception");
            return instances;
        }
    }

    /// <summary>
    /// <para>Gets the Revit FamilyInstance element.</para>
    /// </summary>
    public FamilyInstance Instance { get; private set; }

    /// <summary>
    /// Created once from Instance on first access; the getter does not retry when Create yields
    /// null.
    /// </summary>
    public FamilyInstanceHostInfo HostInfo
    {
        get
        {
            if (_HostInfo is null)
            {
                _HostInfo = FamilyInstanceHostInfo.Create(Instance);
            }

            return _HostInfo;
        }
    }

    /// <summary>
    /// <para>Gets calculation points are level hosted, that is host element is a building level, otherwise calculation points can be face-hosted.</para>
    /// </summary>
    public bool IsLevelHosted => (Instance.Symbol.FamilyName ?? "") == (CalcPointsFamilyInfo.get_FamilyName(CalcPointsFamilyKind.LevelHostedMain) ?? "");

    /// <summary>
    /// <para>Gets calcultion points are face hosted, that is hosted on a host element family face, otherwise calculation points can be level-hosted.</para>
    /// </summary>
    public bool IsFaceHosted => (Instance.Symbol.FamilyName ?? "") == (CalcPointsFamilyInfo.get_FamilyName(CalcPointsFamilyKind.FaceHostedMain) ?? "");

    /// <summary>
    /// <para>Gets a value indicating whether the calculation points instance has consistent ids. Can be false if a Calc Points family instance was duplicated onto another element.</para>
    /// </summary>
    public bool HasConsistentIds => ((Instance?.UniqueId) ?? "") == ((CalcPointsDefinition?.Id) ?? "");

    /// <summary>
    /// <para>Gets or sets the calculation points definition.</para>
    /// </summary>
    public Definition CalcPointsDefinition
    {
        // Loaded from the instance's extensible storage on first access and cached after that.
        get
        {
            if (_CalcPointsDefinition is null)
            {
                _CalcPointsDefinition = ExtensibleStorage.get_CalcPointsDefinition(Instance);
            }

            return _CalcPointsDefinition;
        }

        // The order matters: cache, then storage, then shared parameters in their own transaction,
        // then the association caches are cleared so the next read of region and line ids uses the
        // new geometry.
        set
        {
            _CalcPointsDefinition = value;
            ExtensibleStorage.set_CalcPointsDefinition(Instance, _CalcPointsDefinition);
            var instance1 = Instance;
            // If Instance is null the parameter update is skipped, but the storage write above has
            // already been attempted.
            if (instance1 is not null)
                RevitTransactionWrapper.InvokeTransaction(instance1.Document, () => UpdateDefinitionParameters(), "Update Calculation Point Definition Parameters.", new TransactionFailureHandler());
            _AssociatedElements = null;
            _AssociatedBoundaryElements = null;
            _AssociatedLineElements = null;
        }
    }

    /// <summary>
    /// <para>Gets the simple definition.</para>
    /// <para>Handles both regular Simple definitions and Projected Points definitions, ultimately returning a Simple Definition.</para>
    /// </summary>
    public SimpleDefinition CalcPointsSimpleDefinition
    {
        // Projected definitions wrap a SimpleDefinition, so both kinds resolve to one; a null
        // definition falls into the cast branch and fails on member access, so callers need a
        // loaded definition.
        get
        {
            return CalcPointsDefinition is SimpleDefinition ? (SimpleDefinition)CalcPointsDefinition : ((ProjectedDefinition)CalcPointsDefinition).SimpleDefinition;
        }
    }

    /// <summary>
    /// <para>Gets or sets the calculation points series.</para>
    /// </summary>
    public SeriesGroup CalcPointsSeries
    {
        // Lazily read from storage, following the same rule as the definition cache.
        get
        {
            if (_CalcPointsSeries is null)
            {
                _CalcPointsSeries = ExtensibleStorage.get_CalcPointsSeriesGroup(Instance);
            }

            return _CalcPointsSeries;
        }

        // Writes straight to storage; it does not touch the definition or the results.
        set
        {
            _CalcPointsSeries = value;
            ExtensibleStorage.set_CalcPointsSeriesGroup(Instance, _CalcPointsSeries);
        }
    }

    /// <summary>
    /// <para>Gets or sets the calculation points results.</para>
    /// </summary>
    public ResultGroup CalcPointsResults
    {
        // Lazily read from storage, following the same rule as the other caches.
        get
        {
            if (_CalcPointsResults is null)
            {
                _CalcPointsResults = ExtensibleStorage.get_CalcPointsResultsGroup(Instance);
            }

            return _CalcPointsResults;
        }

        // Clearing results that this object already holds, on a simple definition, also drops the
        // geometry's mask region, so the next UpdateCalcPointsGeometry recomputes it; the test is
        // on the cached field, so results never loaded here do not trigger it.
        set
        {
            // Going through the CalcPointsDefinition setter means the mask removal is also written
            // to storage and to the definition parameters.
            if (_CalcPointsResults is not null && value is null && CalcPointsDefinition is SimpleDefinition)
                CalcPointsDefinition = CalcPointsSimpleDefinition.WithGeometry(CalcPointsSimpleDefinition.Geometry.WithMaskRegion(null));
            _CalcPointsResults = value;
            ExtensibleStorage.set_CalcPointsResultsGroup(Instance, _CalcPointsResults);
        }
    }

    /// <summary>
    /// <para>Gets the Element (e.g. face, mass, building, etc.) this calculation point's base family instance is sitting on.</para>
    /// </summary>
    public List<ElementInfo> AssociatedElements
    {
        // Face-hosted instances associate only with their host element. Level-hosted ones combine
        // boundary and line elements, keeping one entry per UniqueId, so an element used both as a
        // boundary and as a line appears once.
        get
        {
            if (_AssociatedElements is null)
            {
                if (IsFaceHosted)
                {
                    _AssociatedElements = new[] { new ElementInfo(HostInfo.HostElement) }.WhereNotNullValrefen().ToList();
                }
                else
                {
                    // Here ei.Element is the boundary's ElementInfo and e.Element is its Revit
                    // element; boundaries without a Revit element are skipped.
                    var boundaryElements = AssociatedBoundaryElements.Select(ei => ei.Element).Where(e => e.Element is not null);
                    var lineElements = AssociatedLineElements.Select(e => e.Element);
                    _AssociatedElements = boundaryElements.Concat(lineElements.Select(e => new ElementInfo(e))).WhereNotNullValrefen().DistinctBy(e => e.Element.UniqueId).ToList();
                }
            }

            return _AssociatedElements;
        }
    }

    public List<BoundaryElement> AssociatedBoundaryElements
    {
        get
        {
            // The boundaries are rebuilt from the current definition's region ids until the
            // definition setter clears the cache.
            if (_AssociatedBoundaryElements is null)
            {
                // Region ids are split two ways: ids that ParseElementId cannot parse are looked
                // up as plain ids, while the parsed ones, held in linkIds, go to an overload that
                // already returns ElementInfo.
                var ids = CalcPointsSimpleDefinition.Geometry.Regions.Where(r => ElementInfo.ParseElementId(r.Id) is null).Select(r => r.Id).Distinct().WhereNotNullValrefen();
                var linkIds = CalcPointsSimpleDefinition.Geometry.Regions.Select(x => ElementInfo.ParseElementId(x.Id)).Distinct().WhereNotNullValrefen();
                var boundaryElements = Instance.Document.GetElementsFromIds(ids).Select(e => new ElementInfo(e)).Concat(Instance.Document.GetElementsFromIds(linkIds));
                // The projected flag is passed so boundaries are built the way a projected
                // definition expects.
                _AssociatedBoundaryElements = BoundaryElement.Create(boundaryElements, CalcPointsDefinition is ProjectedDefinition).ToList();
            }

            return _AssociatedBoundaryElements;
        }
    }

    public List<LineElement> AssociatedLineElements
    {
        get
        {
            if (_AssociatedLineElements is null)
            {
                // Line ids are de-duplicated first, so a line referenced by several geometry lines
                // is resolved only once.
                var ids = CalcPointsSimpleDefinition.Geometry.Lines.Select(l => l.Id).Distinct().WhereNotNullValrefen();
                var lineElements = Instance.Document.GetElementsFromIds(ids).Select(e => new ElementInfo(e));
                _AssociatedLineElements = LineElement.Create(lineElements).ToList();
            }

            return _AssociatedLineElements;
        }
    }

    public List<CalcPointsResultsInstance> CalcPointsResultsInstances
    {
        get
        {
            // Only sub-components that CalcPointsResultsInstance.Create recognizes are kept; other
            // nested elements are dropped.
            if (_CalcPointsResultsInstances is null)
            {
                var instances = Instance.Document.GetElementsFromIds(Instance.GetSubComponentIds()).Select(e => CalcPointsResultsInstance.Create(e)).WhereNotNullValrefen();
                _CalcPointsResultsInstances = instances.ToList();
            }

            return _CalcPointsResultsInstances;
        }
    }

    /// <summary>
    /// Face-hosted instances are orphaned when either the host face or the host element is gone.
    /// Level-hosted ones stay attached while any boundary is valid or any line element exists; for
    /// example, two invalid boundaries and no lines give true.
    /// </summary>
    public bool IsOrphaned
    {
        get
        {
            if (IsFaceHosted)
            {
                if (HostInfo?.HostFace is null || HostInfo?.HostElement is null)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (AssociatedBoundaryElements.Where(b => b.IsValid()).Any())
            {
                return false;
            }
            else if (AssociatedLineElements.Count > 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
    }

    /// <summary>
    /// The comparison with true turns a missing definition or geometry into false instead of a
    /// null.
    /// </summary>
    public bool HasGeometry => CalcPointsSimpleDefinition?.Geometry?.HasGeometry == true;

    /// <summary>
    /// Masking direction is the reversed normal of the first region, or null when there are no
    /// regions; the cast requires a simple definition.
    /// </summary>
    private SeriesGroup MaskPoints(SeriesGroup calcPointsSeries)
    {
        Vector3 direction = null;
        if (!CalcPointsSimpleDefinition.Geometry.Regions.IsNullOrEmptyValrefen())
        {
            direction = CalcPointsSimpleDefinition.Geometry.Regions.First().UnitNormal.Reverse();
        }

        var options = ((SimpleDefinition)CalcPointsDefinition).Options;
        // The working 3D view is looked up (or created) inside the lambda, once for each series
        // masked.
        var maskedSeries = calcPointsSeries.Series.Select(s => CalcPointMasker.MaskSeries(s, direction, Instance.Document.FindOrCreateWorkingView3d(ElumToolsWorkingView.WorkingView), options)).ToList();
        return new SeriesGroup(maskedSeries);
    }

    /// <summary>
    /// Returns true without changes for instances that are not level-hosted; false is returned only
    /// when a geometry update reports failure or cancellation.
    /// </summary>
    public bool UpdateCalcPointsLevelHostedGeometry(bool updateSeriesAndResults, bool showProgress, IEnumerable<Autodesk.Revit.DB.Solid> maskingSolids)
    {
        if (IsLevelHosted)
        {
            if (CalcPointsDefinition is not null)
            {
                // Regions and lines are rebuilt from the current boundary and line elements, so
                // edits to those elements flow into the stored geometry.
                var regions = AssociatedBoundaryElements.Select(b => b.Boundary).WhereNotNullValrefen();
                var lines = AssociatedLineElements.SelectMany(b => b.Lines).ToList();
                var geometry = CalcPointsSimpleDefinition.Geometry.WithRegions(regions.ToImmutableArray()).WithLines(lines.ToImmutableArray());
                // Projected definitions keep their projection options and go through the
                // projector; every other definition takes the simple path with masking.
                if (CalcPointsDefinition is ProjectedDefinition)
                {
                    if (!UpdateProjectedPointsGeometry(updateSeriesAndResults, geometry, showProgress))
                    {
                        return false;
                    }
                }
                else
                {
                    if (!UpdateCalcPointsGeometry(updateSeriesAndResults, geometry, showProgress))
                    {
                        return false;
                    }
                }
            }

            // This step runs even when there is no definition, as long as a non-empty series
            // exists, and a null solid list counts as empty.
            if (CalcPointsSeries?.Series is not null && !CalcPointsSeries.Series.IsNullOrEmptyValrefen())
            {
                var maskedSeries = CalcPointsSeries.Series.Select(s => this.RemovePointsIntersectingSolids(s, maskingSolids.EmptyIfNullValrefen()));
                // Assigning the property writes the filtered series back to storage.
                CalcPointsSeries = new SeriesGroup(maskedSeries);
            }
        }

        return true;
    }

    /// <summary>
    /// Does nothing and returns true unless the instance is face-hosted with host info and a
    /// definition. The optional solid is passed to GetPlanarGeometry so a modified host shape can
    /// be used.
    /// </summary>
    public bool UpdateCalcPointsFaceHostedGeometry(bool updateSeriesAndResults, bool showProgress, Autodesk.Revit.DB.Solid modifiedHostSolid = null)
    {
        if (IsFaceHosted && HostInfo is not null && CalcPointsDefinition is not null)
        {
            var region = HostInfo.GetPlanarGeometry(modifiedHostSolid);
            // If no planar region can be derived, the stored geometry is left alone and the call
            // still reports success.
            if (region is not null)
            {
                // The face supplies exactly one region, which replaces the existing regions while
                // the existing lines are kept.
                var geometry = CalcPointsSimpleDefinition.Geometry.WithRegions(new[] { region }.ToImmutableArray());
                return UpdateCalcPointsGeometry(updateSeriesAndResults, geometry, showProgress);
            }
        }

        return true;
    }

    /// <summary>
    /// Returns false only when the user cancels masking. Geometry with nothing in it is ignored and
    /// reports success without any change.
    /// </summary>
    private bool UpdateCalcPointsGeometry(bool updateSeriesAndResults, SimpleGeometry geometry, bool showProgress)
    {
        if (geometry.HasGeometry)
        {
            // The mask region is computed only when the geometry has none; clearing results on a
            // simple definition clears it and so forces a recompute.
            if (geometry.MaskRegion is null)
            {
                var maskingRegion = GetMaskingRegion(geometry.Regions, showProgress);
                // UpdateProgress closes the form on cancel but keeps the static reference, so the
                // flag can still be read here before CloseProgressForm disposes it.
                if (ProgressForm?.CancledByUser == true)
                {
                    CloseProgressForm();
                    return false;
                }
                else
                {
                    CloseProgressForm();
                    geometry = geometry.WithMaskRegion(maskingRegion);
                }
            }

            // The setter persists the new geometry and refreshes the definition parameters in a
            // transaction of its own.
            CalcPointsDefinition = CalcPointsSimpleDefinition.WithGeometry(geometry);
            if (updateSeriesAndResults)
            {
                // A series regenerated from the definition is compared with the stored one;
                // results are cleared only when the points actually changed.
                var series = new SeriesGroup(CalcPointsDefinition);
                if (!series.Equals(CalcPointsSeries))
                {
                    CalcPointsSeries = series;
                    CalcPointsResults = null;
                }
            }
            else if (CalcPointsResults is null)
            {
                CalcPointsSeries = null;
            }
        }

        return true;
    }

    private bool UpdateProjectedPointsGeometry(bool updateSeriesAndResults, SimpleGeometry geometry, bool showProgress)
    {
        // Works on a copy of the options; each removal below builds a new options value from the
        // previous one.
        var projectedDefinition = (ProjectedDefinition)CalcPointsDefinition;
        var projectedOptions = projectedDefinition.Options;

        // update the projected options to omit elements that have been deleted
        foreach (var targetId in projectedDefinition.Options.GetTargetElementIds())
        {
            if (Instance.Document.GetElementFromId(targetId) is null)
            {
                projectedOptions = projectedOptions.WithTargetIds(projectedOptions.TargetIds.Except(new[] { targetId }).ToHashSet());
            }
        }

        foreach (var excludeId in projectedDefinition.Options.GetExcludeElementIds())
        {
            if (Instance.Document.GetElementFromId(excludeId) is null)
            {
                projectedOptions = projectedOptions.WithExcludeIds(projectedOptions.ExcludeIds.Except(new[] { excludeId }).ToHashSet());
            }
        }

        foreach (var maskId in projectedDefinition.Options.GetMaskElementIds())
        {
            if (Instance.Document.GetElementFromId(maskId) is null)
            {
                projectedOptions = projectedOptions.WithMaskIds(projectedOptions.MaskIds.Except(new[] { maskId }).ToHashSet());
            }
        }

        // The simple part receives the new geometry and the cleaned options replace the old ones;
        // the setter persists both.
        CalcPointsDefinition = ((ProjectedDefinition)CalcPointsDefinition).WithSimpleDefinition(CalcPointsSimpleDefinition.WithGeometry(geometry)).WithOptions(projectedOptions);
        if (updateSeriesAndResults)
        {
            var newSeries = new SeriesGroup(CalcPointsDefinition);
            var currentSeries = CalcPointsSeries;
            SeriesGroup projectedSeries = null;
            if (newSeries is not null)
            {
                // Cleared so the projector can fill it again through the ref argument.
                ViewerElementCache = null;
                projectedSeries = CalcPointProjector.ProjectPoints(this, newSeries, showProgress, ref ViewerElementCache);
                // A null projection means projection did not complete, and no series or results
                // are changed.
                if (projectedSeries is null)
                {
                    return false;
                }
            }

            // Results are only dropped, and their parameters reset in a transaction, when the
            // projected points differ from the stored series.
            if ((projectedSeries is not null) && !projectedSeries.Equals(currentSeries))
            {
                CalcPointsSeries = projectedSeries;
                CalcPointsResults = null;
                RevitTransactionWrapper.InvokeTransaction(Instance.Document, () => UpdateResultsParameters(true), "Reset Results Parameters", "Could not reset results parameters.");
            }
        }

        return true;
    }

    /// <summary>
    /// Must run inside a transaction, as the definition setter arranges. The values of
    /// SharedParameter are used without null checks, so every parameter named here is expected to
    /// exist on the family.
    /// </summary>
    public void UpdateDefinitionParameters()
    {
        var definitionName = Instance.SharedParameter(SharedParameter.CalcPointsName);
        definitionName.Set(CalcPointsDefinition.Name);

        // Enabled flags and the mode and metric summary strings are written before the numeric
        // option values.
        UpdateModeAndMetricParameters();

        var regionOptions = CalcPointsSimpleDefinition.Options.RegionOptions;
        var pointSpacingU = Instance.SharedParameter(SharedParameter.CalcPointsAreaPointsSpacingU);
        pointSpacingU.Set(regionOptions.PointSpacing.X);
        var pointSpacingV = Instance.SharedParameter(SharedParameter.CalcPointsAreaPointsSpacingV);
        pointSpacingV.Set(regionOptions.PointSpacing.Y);
        var pointOffsetU = Instance.SharedParameter(SharedParameter.CalcPointsAreaPointsOffsetU);
        pointOffsetU.Set(regionOptions.PointsOffset.X);
        var pointOffsetV = Instance.SharedParameter(SharedParameter.CalcPointsAreaPointsOffsetV);
        pointOffsetV.Set(regionOptions.PointsOffset.Y);
        var pointOffsetW = Instance.SharedParameter(SharedParameter.CalcPointsAreaPointsOffsetW); pointOffsetW.Set(regionOptions.PointsOffset.Z);
        var boundaryOffset = Instance.SharedParameter(SharedParameter.CalcPointsAreaBoundaryOffset);
        boundaryOffset.Set(regionOptions.BoundaryOffset);
        var pointsRotation = Instance.SharedParameter(SharedParameter.CalcPointsAreaPointsRotation);
        pointsRotation.Set(regionOptions.PointsRotation);

        var autoRotatePoints = Instance.SharedParameter(SharedParameter.CalcPointsAreaAutoRotatePoints);
        autoRotatePoints.Set(regionOptions.AutoRotatePoints);
        var centerPointsOnRegion = Instance.SharedParameter(SharedParameter.CalcPointsAreaCenterPoints);
        centerPointsOnRegion.Set(regionOptions.CenterPoints);
        var includePointsInHoles = Instance.SharedParameter(SharedParameter.CalcPointsAreaIncludePointsInHoles);
        includePointsInHoles.Set(regionOptions.IncludePointsInHoles);
        var includePointsOnBoundary = Instance.SharedParameter(SharedParameter.CalcPointsAreaIncludePointsOnBoundary);
        includePointsOnBoundary.Set(regionOptions.IncludePointsOnBoundaries);

        var aimingMode = Instance.SharedParameter(SharedParameter.CalcPointsAreaMeterAimingMode);
        // The aiming mode is stored as its resource description text, not as an enum number.
        aimingMode.Set(regionOptions.MeterAiming.Mode.ResourceDescription());

        var orient = Instance.SharedParameter(SharedParameter.CalcPointsAreaMeterOrient);
        // A missing aiming direction writes 0 for both angles, and a missing aiming point writes 0
        // for each coordinate.
        orient.Set(regionOptions.MeterAiming.Direction?.Orient.ToRadians() ?? 0d);
        var tilt = Instance.SharedParameter(SharedParameter.CalcPointsAreaMeterTilt);
        tilt.Set(regionOptions.MeterAiming.Direction?.Tilt.ToRadians() ?? 0d);

        var meterAimingPointX = Instance.SharedParameter(SharedParameter.CalcPointsAreaMeterAimingPointX);
        meterAimingPointX.Set(regionOptions.MeterAiming.Point?.X ?? 0d);
        var meterAimingPointY = Instance.SharedParameter(SharedParameter.CalcPointsAreaMeterAimingPointY);
        meterAimingPointY.Set(regionOptions.MeterAiming.Point?.Y ?? 0d);
        var meterAimingPointZ = Instance.SharedParameter(SharedParameter.CalcPointsAreaMeterAimingPointZ);
        meterAimingPointZ.Set(regionOptions.MeterAiming.Point?.Z ?? 0d);

        var lineOptions = CalcPointsSimpleDefinition.Options.LineOptions;
        var linePointSpacing = Instance.SharedParameter(SharedParameter.CalcPointsLinePointsSpacing);
        linePointSpacing.Set(lineOptions.PointSpacing);
        var cpWithinLmSegments = Instance.SharedParameter(SharedParameter.CalcPointsLineCenterPointsWithinSegments);
        cpWithinLmSegments.Set(lineOptions.CenterPointsWithinSegments);

        var offsetLineCount = Instance.SharedParameter(SharedParameter.CalcPointsLineOffsetLinesCount);
        // Only the number of line offsets is stored, not their values.
        offsetLineCount.Set(lineOptions.LineOffsets.Count());

        var lineAimingMode = Instance.SharedParameter(SharedParameter.CalcPointsLineMeterAimingMode);
        lineAimingMode.Set(lineOptions.MeterAiming.Mode.ResourceDescription());

        var lineOrient = Instance.SharedParameter(SharedParameter.CalcPointsLineMeterOrient);
        lineOrient.Set(lineOptions.MeterAiming.Direction?.Orient.ToRadians() ?? 0d);
        var lineTilt = Instance.SharedParameter(SharedParameter.CalcPointsLineMeterTilt);
        lineTilt.Set(lineOptions.MeterAiming.Direction?.Tilt.ToRadians() ?? 0d);

        var lineMeterAimingPointX = Instance.SharedParameter(SharedParameter.CalcPointsLineMeterAimingPointX);
        lineMeterAimingPointX.Set(lineOptions.MeterAiming.Point?.X ?? 0d);
        var lineMeterAimingPointY = Instance.SharedParameter(SharedParameter.CalcPointsLineMeterAimingPointY);
        lineMeterAimingPointY.Set(lineOptions.MeterAiming.Point?.Y ?? 0d);
        var lineMeterAimingPointZ = Instance.SharedParameter(SharedParameter.CalcPointsLineMeterAimingPointZ);
        lineMeterAimingPointZ.Set(lineOptions.MeterAiming.Point?.Z ?? 0d);
    }

    /// <summary>
    /// Series are merged first because replacing a series removes its old results; adding the new
    /// results afterwards keeps them from being removed.
    /// </summary>
    public void AddUpdateSeriesResults(CalculationMode mode, IEnumerable<Series> series, IEnumerable<SeriesResult> results)
    {
        foreach (var s in series)
        {
            UpdateSeries(s);
        }

        AddUpdateResults(mode, results);
    }

    /// <summary>
    /// Results of other layers are kept and this mode's old results are replaced. Example: with
    /// stored Daylighting and Emergency results and new Emergency results, Daylighting stays and
    /// Emergency is swapped; incoming results tagged with another layer are ignored.
    /// </summary>
    private void AddUpdateResults(CalculationMode mode, IEnumerable<SeriesResult> results)
    {
        var allResults = (CalcPointsResults?.Results ?? Enumerable.Empty<SeriesResult>()).Where(r => (r.LayerId ?? "") != (mode.ToString() ?? ""));
        allResults = allResults.Concat(results.Where(r => (r.LayerId ?? "") == (mode.ToString() ?? "")));
        CalcPointsResults = new ResultGroup(allResults);
        // Only this mode's parameters are refreshed, and the caller must already hold a
        // transaction.
        UpdateResultsParameters(mode, false);
    }

    private void UpdateSeries(Series series)
    {
        // FindSeries locates the stored counterpart of the incoming series; when none is found,
        // the incoming one is appended.
        var existingSeries = (CalcPointsSeries?.FindSeries(series)).SingleOrDefaultIfMultiple();
        // An identical stored series leaves both series and results untouched, so unchanged points
        // keep their results.
        if (existingSeries is null || !series.Equals(existingSeries))
        {
            var allSeries = (CalcPointsSeries?.Series ?? Enumerable.Empty<Series>()).ToList();
            // Removing null from the list when nothing matched is harmless; List.Remove just
            // returns false.
            allSeries.Remove(existingSeries);
            allSeries.Add(series);
            CalcPointsSeries = new SeriesGroup(allSeries);
            RemoveResults(series);
        }
    }

    /// <summary>
    /// Results linked to the replaced series are removed, and then every supported mode's
    /// parameters are recomputed from what remains.
    /// </summary>
    private void RemoveResults(Series series)
    {
        var results = CalcPointsResults?.FindResults(series)?.EmptyIfNullValrefen();
        if (!results.IsNullOrEmptyValrefen())
        {
            var allResults = CalcPointsResults.Results.Where(r => !results.Contains(r));
            CalcPointsResults = new ResultGroup(allResults);
            UpdateResultsParameters(false);
        }
    }

    /// <summary>
    /// Covers the supported modes only (Daylighting, Equivalent, Emergency and Horticulture). With
    /// reset true, empty statistics are written and only point counts are kept.
    /// </summary>
    public void UpdateResultsParameters(bool reset)
    {
        foreach (CalculationMode mode in Enum.GetValues(typeof(CalculationMode)))
        {
            if (SupportedMode(mode))
            {
                UpdateResultsParameters(mode, reset);
            }
        }
    }

    /// <summary>
    /// Unsupported metrics are skipped, so their parameters are never written.
    /// </summary>
    private void UpdateResultsParameters(CalculationMode mode, bool reset)
    {
        foreach (Metric metric in Enum.GetValues(typeof(Metric)))
        {
            if (SupportedMetric(metric))
            {
                if (reset)
                {
                    UpdateResultParameters(mode, metric, GetEmptyStatistics(mode, metric));
                }
                else
                {
                    UpdateResultParameters(mode, metric, Statistics(mode, metric));
                }
            }
        }
    }

    /// <summary>
    /// <para>Updates point result parameters for a given mode and metric.</para>
    /// </summary>
    private void UpdateResultParameters(CalculationMode mode, Metric metric, Statistics statistics)
    {
        // Status parameters come first, then one parameter for each statistic type; a pair with no
        // matching parameter is skipped by SetResultParameter.
        UpdateCalculationStatusParameters(mode, metric, statistics);
        foreach (StatisticType statistic in Enum.GetValues(typeof(StatisticType)))
        {
            var parameter = CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, statistic);
            SetResultParameter(statistics, statistic, parameter);
        }
    }

    /// <summary>
    /// Returns whether a value was written. A missing parameter, or one of string or ElementId
    /// type, gives false; null statistics write zero into numeric parameters.
    /// </summary>
    private bool SetResultParameter(Statistics statistics, StatisticType statistic, SharedParameter sharedParameter)
    {
        var rangeParameter = Instance.SharedParameter(sharedParameter);
        if (rangeParameter is null)
        {
            return false;
        }
        else
        {
            if (statistics is null)
            {
                switch (rangeParameter.StorageType)
                {
                    case StorageType.Integer:
                        {
                            return rangeParameter.Set(0);
                        }

                    case StorageType.String:
                        {
                            break;
                        }

                    case StorageType.Double:
                        {
                            return rangeParameter.Set(0d);
                        }

                    case StorageType.ElementId:
                        {
                            break;
                        }
                }
            }
            else
            {
                // Non-finite values are turned into a finite number before storage.
                // Convert.ToInt32 rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4 in
                // integer parameters.
                var value = statistics.Value(statistic).FiniteNumber();
                switch (rangeParameter.StorageType)
                {
                    case StorageType.Integer:
                        {
                            return rangeParameter.Set(Convert.ToInt32(value));
                        }

                    case StorageType.String:
                        {
                            break;
                        }

                    case StorageType.Double:
                        {
                            return rangeParameter.Set(value);
                        }

                    case StorageType.ElementId:
                        {
                            break;
                        }
                }
            }

            return false;
        }
    }

    /// <summary>
    /// Localization is switched off while building the summary strings so the stored text does not
    /// depend on the user's language, and switched back on at the end.
    /// </summary>
    private void UpdateModeAndMetricParameters()
    {
        EnumResourceConverterModule.LocalizeResources = false;
        var modes = Enum.GetValues(typeof(CalculationMode)).Cast<CalculationMode>();
        var metrics = Enum.GetValues(typeof(Metric)).Cast<Metric>();
        string calculationModesString = "";
        string metricsString = "";
        foreach (var metric in metrics)
        {
            foreach (var mode in modes)
            {
                var sharedParameter = CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, "Enabled");
                var parameter = Instance.SharedParameter(sharedParameter);
                if (parameter is not null)
                {
                    // A mode and metric pair is enabled only when the definition's metric flags
                    // include the metric and its layers contain the mode name.
                    if (CalcPointsSimpleDefinition.Metrics.HasFlag(metric) && CalcPointsDefinition.Layers.Contains(mode.ToString()))
                    {
                        parameter.Set(true);
                        // Duplicates are avoided by substring checks on the joined text. Example:
                        // Illuminance enabled for Daylighting and Emergency yields a modes list of
                        // those two names and a metrics list holding just Illuminance.
                        if (!calculationModesString.Contains(EnumResourceConverterModule.ToResourceString(mode)))
                        {
                            if (StringExtensions.IsNullOrEmpty(calculationModesString))
                            {
                                calculationModesString += EnumResourceConverterModule.ToResourceString(mode);
                            }
                            else
                            {
                                calculationModesString += ", " + EnumResourceConverterModule.ToResourceString(mode);
                            }
                        }

                        if (!metricsString.Contains(EnumResourceConverterModule.ToResourceString(metric)))
                        {
                            if (StringExtensions.IsNullOrEmpty(metricsString))
                            {
                                metricsString += EnumResourceConverterModule.ToResourceString(metric);
                            }
                            else
                            {
                                metricsString += ", " + EnumResourceConverterModule.ToResourceString(metric);
                            }
                        }
                    }
                    else
                    {
                        // A disabled pair is also marked as not calculated; this Calculated
                        // parameter is used without a null check.
                        var calculatedParameter = Instance.SharedParameter(CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, "Calculated"));
                        calculatedParameter.Set(false);
                        parameter.Set(false);
                    }
                }
            }
        }

        var modesParameter = Instance.SharedParameter(SharedParameter.CalcPointsCalculationModes);
        modesParameter.Set(calculationModesString);

        var metricsParameter = Instance.SharedParameter(SharedParameter.CalcPointsMetrics);
        metricsParameter.Set(metricsString);
        // The exterior daylight flag is stored as text in the calculation parameters and defaults
        // to "False" when absent.
        var isDaylightExterior = Conversions.ToBoolean(CalcPointsSimpleDefinition.CalculationParameters.GetValueOrDefault(CalculationParameter.DaylightExterior, "False"));
        var daylightingExterior = Instance.SharedParameter(SharedParameter.CalcPointsIsDaylightExterior);
        daylightingExterior.Set(isDaylightExterior);
        EnumResourceConverterModule.LocalizeResources = true;
    }

    /// <summary>
    /// AnnualSunlightExposure shares the AnnualDaylightExposure status parameters, so both metrics
    /// report through one set.
    /// </summary>
    private void UpdateCalculationStatusParameters(CalculationMode mode, Metric metric, Statistics statistics)
    {
        if (metric == Metric.AnnualSunlightExposure)
        {
            metric = Metric.AnnualDaylightExposure;
        }

        var calculatedSharedParameter = CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, "Calculated");
        var updatedSharedParameter = CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, "Updated");
        // Null or empty statistics clear the status. Otherwise the local time is written with its
        // UTC offset in parentheses, using the pattern given below.
        if (statistics is null || statistics.IsEmpty())
        {
            var calculatedParameter = Instance.SharedParameter(calculatedSharedParameter);
            calculatedParameter?.Set(false);
            var updateParameter = Instance.SharedParameter(updatedSharedParameter);
            updateParameter?.Set("");
        }
        else
        {
            var calculatedParameter = Instance.SharedParameter(calculatedSharedParameter);
            calculatedParameter?.Set(true);
            var updateParameter = Instance.SharedParameter(updatedSharedParameter);
            updateParameter?.Set(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss (zzz UTC)"));
        }
    }

    /// <summary>
    /// Uses the same sunlight-to-daylight mapping as the status update; a missing parameter reads
    /// as false.
    /// </summary>
    public bool get_Enabled(CalculationMode mode, Metric metric)
    {
        if (metric == Metric.AnnualSunlightExposure)
        {
            metric = Metric.AnnualDaylightExposure;
        }

        var sharedParameter = CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, "Enabled");
        var parameter = Instance.SharedParameter(sharedParameter);
        return parameter?.AsBoolean() ?? false;
    }

    /// <summary>
    /// Reads the flag written by UpdateCalculationStatusParameters; a missing parameter reads as
    /// false.
    /// </summary>
    public bool get_Calculated(CalculationMode mode, Metric metric)
    {
        if (metric == Metric.AnnualSunlightExposure)
        {
            metric = Metric.AnnualDaylightExposure;
        }

        var sharedParameter = CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, "Calculated");
        var parameter = Instance.SharedParameter(sharedParameter);
        return parameter?.AsBoolean() ?? false;
    }

    /// <summary>
    /// Returns null when the parameter is missing, and an empty string after statistics were
    /// cleared.
    /// </summary>
    public string get_Updated(CalculationMode mode, Metric metric)
    {
        if (metric == Metric.AnnualSunlightExposure)
        {
            metric = Metric.AnnualDaylightExposure;
        }

        var sharedParameter = CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, "Updated");
        var parameter = Instance.SharedParameter(sharedParameter);
        return parameter?.AsString();
    }

    /// <summary>
    /// Read and written directly on the instance parameter with no caching; setting needs an open
    /// transaction.
    /// </summary>
    public string DaylightingSite
    {
        get
        {
            return Instance.SharedParameter(SharedParameter.CalcPointsDaylightingSite).AsString();
        }

        set { Instance.SharedParameter(SharedParameter.CalcPointsDaylightingSite).Set(value); }
    }

    /// <summary>
    /// Same direct parameter access as DaylightingSite.
    /// </summary>
    public string DaylightingCondition
    {
        get
        {
            return Instance.SharedParameter(SharedParameter.CalcPointsDaylightingCondition).AsString();
        }

        set { Instance.SharedParameter(SharedParameter.CalcPointsDaylightingCondition).Set(value); }
    }

    /// <summary>
    /// Converts from the metric's value units into Revit's database units, which is the form the
    /// result parameters store.
    /// </summary>
    public Statistics Statistics(CalculationMode mode, Metric metric)
    {
        return Statistics(mode, metric, metric.ValueUnits(), metric.RevitDatabaseUnits());
    }

    public Statistics Statistics(
      CalculationMode mode,
      Metric metric,
      Units fromUnits,
      Units toUnits)
    {
        // No results at all gives empty statistics carrying only the point count, and an
        // unsupported metric gives null.
        if (CalcPointsResults is null)
            return GetEmptyStatistics(mode, metric);
        if (!SupportedMetric(metric))
            return null;
        // The query is deferred, so the unit conversion runs again each time the results are
        // enumerated.
        var results = CalcPointsResults.FindResults(mode.ToString(), metric).Select(r => r.ConvertUnits(fromUnits, toUnits));
        if (results.Count() == 0)
            return GetEmptyStatistics(mode, metric);
        // Only the series that the found results refer to feed the statistics, together with the
        // range options of the mode and metric.
        var series = CalcPointsSeries.FindSeries(results);
        var options = StatisticsOptions(mode, metric);
        return new Statistics(results, series, options);
    }

    /// <summary>
    /// Value-free statistics whose point count is the sum over the series matching the definition.
    /// Example: series of 120 and 80 points give a count of 200, and with no definition or no
    /// series the count is 0.
    /// </summary>
    private Statistics GetEmptyStatistics(CalculationMode mode, Metric metric)
    {
        var options = StatisticsOptions(mode, metric);
        if (CalcPointsDefinition is null)
            return new Statistics(0, options);
        var series = CalcPointsSeries?.FindSeries(CalcPointsDefinition);
        // Sum over an empty sequence is 0, so the null test only catches a missing series
        // collection.
        return series?.Sum((x => x.CalcPointsCount)) is null ? new Statistics(0, options) : new Statistics(series.Sum((x => x.CalcPointsCount)), options);
    }

    /// <summary>
    /// Returns null when the mode and metric pair has no RangeMinimum parameter, which the manager
    /// reports as 0; the minimum point spacing comes from the simple definition.
    /// </summary>
    private StatisticsOptions StatisticsOptions(CalculationMode mode, Metric metric)
    {
        var parameter = CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, "RangeMinimum");
        if (parameter == 0)
            return null;
        var value1 = Instance.SharedParameter(parameter).AsDouble();
        parameter = CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, "RangeMaximum");
        var value2 = Instance.SharedParameter(parameter).AsDouble();
        double minimumCalcPointsSpacing = CalcPointsSimpleDefinition.MinimumCalcPointsSpacing;
        return new StatisticsOptions(value1, value2, minimumCalcPointsSpacing);
    }

    /// <summary>
    /// Two transactions in order: the range limits are written first, so the recomputation that
    /// reads them through StatisticsOptions sees the new values.
    /// </summary>
    public void SetPointsInRangeParameters(
      CalculationMode mode,
      Metric metric,
      StatisticsOptions options)
    {
        RevitTransactionWrapper.InvokeTransaction(
          Instance.Document,
          () => SetPointsInRangeParametersInternal(mode, metric, options),
          "Set points in range family parameters",
          "Could not set points in range family parameters");
        RevitTransactionWrapper.InvokeTransaction(
          Instance.Document,
          () => UpdateResultsParameters(false),
          "Update results parameters to reflect changes to range min and range max.",
          "Could not update results parameters to reflect changed to range min and range max");
    }

    /// <summary>
    /// Expects non-null options and both range parameters present on the family.
    /// </summary>
    private void SetPointsInRangeParametersInternal(
      CalculationMode mode,
      Metric metric,
      StatisticsOptions options)
    {
        var sharedParameter1 = CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, "RangeMinimum");
        var sharedParameter2 = CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(mode, metric, "RangeMaximum");
        var parameter1 = Instance.SharedParameter(sharedParameter1);
        var parameter2 = Instance.SharedParameter(sharedParameter2);
        parameter1.Set(options.PointsInRangeMinimum);
        parameter2.Set(options.PointsInRangeMaximum);
    }

    /// <summary>
    /// Instances whose UniqueId differs from their stored definition id are reported and deleted.
    /// Example: 10 instances with 2 copies show a message for 2 of 10, delete 2 and return the
    /// other 8.
    /// </summary>
    public static IEnumerable<CalcPointsDefinitionInstance> RemoveInstancesWithInvalidIds(Autodesk.Revit.DB.Document doc, List<CalcPointsDefinitionInstance> instances)
    {
        var validInstances = instances.Where(i => i.HasConsistentIds).ToList();
        var invalidInstances = instances.Where(i => !i.HasConsistentIds).ToList();
        if (invalidInstances.Count > 0)
        {
            RevitMessages.InvalidCalcPointFamilyMessage(invalidInstances.Count, instances.Count);
        }

        var invalidIds = invalidInstances.Select(e => e.Instance.Id).Distinct().ToList();
        // The delete transaction is opened even when there is nothing invalid to delete.
        RevitTransactionWrapper.InvokeTransaction(doc, () => doc.SafeDelete(invalidIds), "Delete invalid calc point instances.");
        return validInstances;
    }

    /// <summary>
    /// Glare and any value not listed are unsupported, so no result parameters are written for
    /// them.
    /// </summary>
    private bool SupportedMode(CalculationMode mode)
    {
        switch (mode)
        {
            case CalculationMode.Daylighting:
            case CalculationMode.Equivalent:
            case CalculationMode.Emergency:
            case CalculationMode.Horticulture:
                {
                    return true;
                }

            case CalculationMode.Glare:
                {
                    return false;
                }

            default:
                {
                    return false;
                }
        }
    }

    /// <summary>
    /// Metrics outside this list get null statistics and are skipped when parameters are written.
    /// </summary>
    private bool SupportedMetric(Metric metric)
    {
        switch (metric)
        {
            case Metric.Illuminance or Metric.LuminanceDiffuse or Metric.MaximumIntensity or Metric.AnnualDaylightExposure or Metric.AnnualSunlightExposure or Metric.BasicDaylightAutonomy or Metric.ContinuousDaylightAutonomy or Metric.DaylightFactor:
                {
                    return true;
                }

            default:
                {
                    return false;
                }
        }
    }

    public bool IsProjectedPoints => CalcPointsDefinition is ProjectedDefinition;

    /// <summary>
    /// <para>Sync the CalcPoints Definition name to match the name of the boundary elements.</para>
    /// </summary>
    public void SyncName()
    {
        // Only simple definitions that have at least one boundary element are renamed, and only
        // when the name really differs, because the setter writes storage and parameters.
        if (CalcPointsDefinition is not SimpleDefinition)
            return;
        if (AssociatedBoundaryElements.IsNullOrEmptyValrefen())
            return;
        var defaultName = GetDefaultName();
        if ((CalcPointsDefinition.Name ?? "") != (defaultName ?? ""))
        {
            var simpleDefinition = (SimpleDefinition)CalcPointsDefinition;
            simpleDefinition = simpleDefinition.WithName(defaultName);
            CalcPointsDefinition = simpleDefinition;
        }
    }

    /// <summary>
    /// Boundary names are joined with "; " and a trailing "Lines" is added when line elements
    /// exist. Example: boundaries Office and Lobby plus lines give "Office; Lobby; Lines".
    /// </summary>
    public string GetDefaultName()
    {
        var boundaryNames = AssociatedBoundaryElements.EmptyIfNullValrefen().Select(e => e.Name);
        if (!AssociatedLineElements.IsNullOrEmptyValrefen())
        {
            boundaryNames = boundaryNames.Concat(new[] { "Lines" });
        }

        return string.Join("; ", boundaryNames);
    }

    /// <summary>
    /// Returns null when there are no regions or when the regions do not all share one normal,
    /// because every footprint is projected onto the first region's plane.
    /// </summary>
    private Region3 GetMaskingRegion(IEnumerable<Region3> regions, bool showProgress)
    {
        if (regions.IsNullOrEmptyValrefen())
        {
            return null;
        }
        else if (!regions.All(r => r.UnitNormal == regions.First().UnitNormal))
        {
            return null;
        }

        var maskElements = GetMaskElements(regions);
        // Splits mask elements into family instances (key true) and everything else (key false);
        // at most two groups exist.
        var instanceInfos = maskElements.GroupBy(x => x.Element is FamilyInstance);
        // Records the mask elements for viewer use and stores their UniqueIds on the definition
        // before any footprint work is done.
        ViewerElementCache = instanceInfos.SelectMany(x => x);
        CalcPointsDefinition = CalcPointsSimpleDefinition.WithMaskElementIdCache(instanceInfos.SelectMany(x => x).Select(e => e.Element.UniqueId).ToImmutableArray());
        if (instanceInfos.IsNullOrEmptyValrefen())
        {
            return null;
        }

        var footprints = new List<Region3>();
        // SingleOrDefault picks the one group for its key, or null when none exists, and null
        // becomes an empty sequence.
        var familyInstanceInfos = instanceInfos.SingleOrDefault(g => g.Key).EmptyIfNullValrefen().Select(x => new FamilyInstanceInfo((FamilyInstance)x.Element, x.Link, x.LinkInstance));
        var boundingBoxInfos = instanceInfos.SingleOrDefault(g => !g.Key).EmptyIfNullValrefen().ToList();
        // Both counters are reset here so percentages cover exactly this run's family instances
        // and other elements.
        MaskCounter = 0;
        MaskTotal = familyInstanceInfos.Count() + boundingBoxInfos.Count();
        var footprintsFromFamilyInstances = GetFamilyInstanceMaskingRegion(familyInstanceInfos, regions.First().Plane, showProgress);
        // A null list means the user cancelled during family instance footprints, which abandons
        // the whole region.
        if (footprintsFromFamilyInstances is not null)
        {
            footprints.AddRange(footprintsFromFamilyInstances);
        }
        else
        {
            return null;
        }

        // Non-family elements contribute a footprint projected onto the first region's plane; the
        // counter advances only when progress is shown.
        foreach (var info in boundingBoxInfos)
        {
            if (showProgress)
            {
                MaskCounter += 1;
                if (!UpdateProgress())
                {
                    return null;
                }
            }

            footprints.Add(info.GetFootprint(regions.First().Plane));
        }

        // All footprints are merged into a single masking region.
        return Region3.Aggregate(footprints);
    }

    /// <summary>
    /// Returns null on cancellation. Instances whose BaseFootprintInfo compare equal reuse the
    /// first stored one, so its base footprint is built once and shared.
    /// </summary>
    private List<Region3> GetFamilyInstanceMaskingRegion(IEnumerable<FamilyInstanceInfo> instances, Plane3 plane, bool showProgress)
    {
        var aggregates = new HashSet<BaseFootprintInfo>();
        List<Region3> footprints = new List<Region3>();
        foreach (var instance in instances)
        {
            if (showProgress)
            {
                this.MaskCounter += 1;
                if (!this.UpdateProgress())
                {
                    return null;
                }
            }

            var aggInfo = new BaseFootprintInfo(instance, plane);
            // TryGetValue hands back the stored equal element, not the new one, which is what
            // allows reuse.
            aggregates.TryGetValue(aggInfo, out var aggFound);
            if (aggFound is null)
            {
                aggregates.Add(aggInfo);
                footprints.Add(new FootprintInfo(instance, aggInfo).FootPrint);
            }
            else
            {
                footprints.Add(new FootprintInfo(instance, aggFound).FootPrint);
            }
        }

        return footprints;
    }

    /// <summary>
    /// Combines explicitly listed mask elements with elements of the mask categories that intersect
    /// each region swept by the search distance on both sides.
    /// </summary>
    private IEnumerable<ElementInfo> GetMaskElements(IEnumerable<Region3> regions)
    {
        var options = ((SimpleDefinition)CalcPointsDefinition).Options;
        var ids = options.GetMaskElementIds().EmptyIfNullValrefen();
        var maskIds = Instance.Document.GetElements(ids).WhereNotNullValrefen().Select(e => new ElementInfo(e));
        // Category ids are stored as numeric strings; long.Parse throws on anything else.
        var categoryIds = options.GetMaskCategoryIds().Select(s => long.Parse(s)).Select(x => new ElementId(x)).ToList();
        if (!categoryIds.IsNullOrEmptyValrefen())
        {
            var extrusions = regions.Select(r => new ExtrusionDefinition(r.Id, r, -options.MaskSearchDistance, options.MaskSearchDistance));
            var solidCreator = new ExtrusionCalculationSolidCreator(Instance.Document, extrusions);
            var linkedDocumentInfos = Instance.Document.GetLoadedLinkedDoumentInfos().ToList();
            // The active view's phase limits which elements are found, and loaded linked documents
            // are searched as well.
            var phase = Instance.Document.ActiveView.GetPhase();
            var categoryElements = solidCreator.GetElementsIntersectingSolid(linkedDocumentInfos, phase, categoryIds, null, null);
            // Calc points elements are excluded from category matches, and duplicates are
            // collapsed by UniqueId.
            return maskIds.Concat(categoryElements.Where(e => !IsCalcPoints(e))).DistinctBy(x => x.Element.UniqueId);
        }
        else
        {
            return maskIds;
        }
    }

    private Series RemovePointsIntersectingSolids(Series series, IEnumerable<Autodesk.Revit.DB.Solid> solids)
    {
        // When neither the region nor the line option asks for removal, the series is returned
        // unchanged; otherwise every position of the series is tested.
        if (!CalcPointsSimpleDefinition.Options.RegionOptions.RemovePointsFromSolids && !CalcPointsSimpleDefinition.Options.LineOptions.RemovePointsFromSolids)
        {
            return series;
        }

        // A point is dropped if it lies within any solid's bounding box buffered by five times the
        // application's short curve tolerance.
        var positions = series.Positions.Where(p => !solids.Any(s => s.SolidContainsBufferedBoundingBox(p, 5 * Instance.Document.Application.ShortCurveTolerance, Instance.Document.Application.ShortCurveTolerance)));
        return series.WithPositions(positions.ToImmutableArray());
    }

    private static void InitializeAndShowMaskingProgressForm()
    {
        // Shown non-modally with Show, and Refresh forces it to paint before the long masking loop
        // continues.
        ProgressForm = new ElumToolsProgressForm(true);
        ProgressForm.Icon = System.Drawing.Icon.FromHandle(Images.AboutElumToolsCommand_Large.GetHicon());
        ProgressForm.Text = ApplicationData.ProductNameFullVersion;
        ProgressForm.SetProgress(1, "Masking Points...");
        ProgressForm.SetMainMessage("Masking points...", "", Images.AboutElumToolsCommand_Large);
        ProgressForm.Show();
        ProgressForm.Refresh();
    }

    /// <summary>
    /// Returns false only on cancel. The form appears only after two seconds, so short runs never
    /// show it.
    /// </summary>
    private bool UpdateProgress()
    {
        if (StopWatch is null)
        {
            StopWatch = new Stopwatch();
            StopWatch.Start();
        }

        if (ProgressForm is not null && ProgressForm.CancledByUser)
        {
            ProgressForm.Close();
            return false;
        }

        // The stopwatch is stopped when the form is created, so elapsed time stays above the
        // threshold and every later call updates the form.
        if (StopWatch.ElapsedMilliseconds > 2000)
        {
            if (ProgressForm is null)
            {
                StopWatch.Stop();
                InitializeAndShowMaskingProgressForm();
            }

            if (MaskCounter < MaskTotal)
            {
                // Example: element 3 of 12 shows 25 percent, and 1 of 3 rounds to 33.
                ProgressForm.SetProgress((int)Math.Round(100d * ((double)MaskCounter / (double)MaskTotal)), $"Masking points for element {MaskCounter} of {MaskTotal}");
            }
            else
            {
                ProgressForm.SetProgress("Updating calculation points, please wait...");
            }
        }

        return true;
    }

    /// <summary>
    /// Clearing the stopwatch makes the next masking run wait two seconds again before any form is
    /// shown.
    /// </summary>
    private void CloseProgressForm()
    {
        StopWatch = null;
        if (ProgressForm is not null)
        {
            ProgressForm.Close();
            ProgressForm.Dispose();
            ProgressForm = null;
        }
    }
}
