/*
 * Stores, finds, deletes and invalidates calculation records in a Revit document. Each record is
 * kept in extensible storage on a DataStorage element, and separate DataStorage elements hold a
 * rendering (radiosity solution) file and a calc points results file. A record links to those
 * files through file-info members that carry each element's UniqueId and checksum, and every later
 * lookup and delete follows those ids. Viewing a rendering writes the stored files and settings
 * into the folder of a new environment file, writes and registers a task, and opens the viewer.
 * Invalidation matches changed dependencies to calculations, clears calc point results and deletes
 * the matching renderings.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using System.Runtime.Versioning;
using Definition = Valrefen.Core.CalcPoints.Definition;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public class CalculationManager
{
    /// <summary>
    /// Assigned once in the constructor and never null after it. Every lookup, transaction and
    /// element creation in this class targets this document.
    /// </summary>
    private Document Doc;

    /// <summary>
    /// Static, so it is shared by every manager in the process. When true, InvalidateDependencies
    /// returns before reading any calculation.
    /// </summary>
    public static bool SuppressInvalidation { get; set; } = false;
    /// <summary>
    /// When true, Invalidate skips the confirmation prompt for calc point results and uses the
    /// ResultsInvalidation.Enabled setting as the answer.
    /// </summary>
    public static bool SuppressInvalidationAlerts { get; set; } = false;

    public CalculationManager(Document doc)
    {
        // The error is logged before the throw, so the failure also reaches the log when a caller
        // catches the exception.
        if (doc is null)
        {
            "CalculationManager constructor: doc is null".Log();
            throw new ArgumentNullException("doc", "Document cannot be null");
        }

        this.Doc = doc;
    }

	#region Save

	/// <summary>
	/// Saves and overwrites an existing calculation using the specified <see cref="CalculationInfo"/>.
	/// Additionally saves the calculation rendering if it exists.
	/// </summary>
	/// <param name="info">
	/// The <see cref="CalculationInfo"/> containing the data to be saved.
	/// If the rendering file exists, the path will be specified in the <see cref="CalculationInfo"/> instance.
	/// </param>
	public void SaveCalculation(CalculationInfo info, bool preserveExistingRendering)
        => this.SaveCalculation(info, preserveExistingRendering, null);

    /// <summary>
    /// Stores the given rendering file. preserveExistingRendering is passed as false, so the
    /// rendering and points elements of the old record with the same Id are deleted before the new
    /// ones are created.
    /// </summary>
    public void SaveCalculation(CalculationInfo info, string renderingFilePath)
        => this.SaveCalculation(info, false, renderingFilePath);
    /// <summary>
    /// The order matters. The old record is removed first, the rendering and points elements are
    /// created next, and the record element is written last, so the stored info already holds the
    /// new file-info ids. With a null renderingFilePath no file step runs, and info keeps the
    /// RadiositySolutionFileInfo it already carries.
    /// </summary>
    private void SaveCalculation(CalculationInfo info, bool preserveExistingRendering, string renderingFilePath)
    {
        if (info is null)
        {
            "CalculationManager.SaveCalculation: info is null, cannot save".Log();
            throw new ArgumentNullException("info", "CalculationInfo cannot be null");
        }

        if (this.Doc is null)
        {
            "CalculationManager.SaveCalculation: Doc is null, cannot save".Log();
            throw new InvalidOperationException("Document is null");
        }

        // Errors reaching this block are logged with the calculation Id and rethrown. Rendering
        // errors are caught further in and never arrive here.
        try
        {
            // Removing the record with the same Id makes this an overwrite rather than a second
            // copy. A false return (no such record) is ignored, so a first save takes the same
            // path. DeleteCalculation opens its own transaction.
            this.DeleteCalculation(info.Id, preserveExistingRendering);

            // Only the Never setting turns rendering storage off. Always and any other value store
            // it.
            if (SaveRendering() is true)
            {
                if (string.IsNullOrEmpty(renderingFilePath) is false)
                {
                    // A missing file is only logged. The calculation record is still written
                    // below, just without a rendering reference.
                    if (File.Exists(renderingFilePath))
                    {
                        // Any failure while storing the rendering or the points file is logged and
                        // swallowed, so the record write below still happens.
                        try
                        {
                            // DataStorage.Create changes the document, so Revit needs a
                            // transaction open at this point. This method opens none itself.
                            DataStorage rsf = DataStorage.Create(Doc);
                            if (rsf is null)
                            {
                                "CalculationManager.SaveCalculation: Failed to create DataStorage for rendering, skipping RSF save".Log();
                            }
                            else
                            {
                                // The returned checksum is kept, together with the element's
                                // UniqueId, in info. GetRenderingElement later uses that UniqueId,
                                // and DeleteCalculation removes the element through it.
                                var schemaChecksum = rsf.SetRadiositySolutionFile(renderingFilePath);
                                info.RadiositySolutionFileInfo = new RadiositySolutionFileInfo(rsf.UniqueId, schemaChecksum);

                                // The points results file is looked for under a fixed name in the
                                // rendering file's folder. It is stored only after the rendering
                                // element was created successfully.
                                var excPointsFile = Path.Combine(Path.GetDirectoryName(renderingFilePath), "CalcPointsResults.pts");
                                if (File.Exists(excPointsFile))
                                {
                                    DataStorage cpr = DataStorage.Create(Doc);
                                    if (cpr is null)
                                    {
                                        "CalculationManager.SaveCalculation: Failed to create DataStorage for calc points".Log();
                                    }
                                    else
                                    {
                                        var cprChecksum = cpr.SetCalculationPointsFile(excPointsFile);
                                        info.CalculationPointsFileInfo = new CalculationPointsFileInfo(cpr.UniqueId, cprChecksum);
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            ex.Log("CalculationManager.SaveCalculation: Exception saving rendering file " + renderingFilePath);
                        }
                    }
                    else
                    {
                        ("CalculationManager.SaveCalculation: Rendering file does not exist: " + renderingFilePath).Log();
                    }
                }
            }

            // Unlike the rendering steps, a failure to create the record element throws. A save
            // that cannot write the record is therefore reported to the caller.
            DataStorage ds = DataStorage.Create(Doc);
            if (ds is null)
            {
                "CalculationManager.SaveCalculation: Failed to create DataStorage for calculation info".Log();
                throw new InvalidOperationException("Could not create DataStorage element for calculation info");
            }

            // Assigning through this property writes info into the element's calculation schema
            // entity. From then on FindAllCalculationInfoElements returns this element.
            ds.CalculationInfo = info;
        }
        catch (Exception ex)
        {
            ex.Log("CalculationManager.SaveCalculation: Fatal error saving calculation " + info?.Id);
            throw;
        }
    }

    /// <summary>
    /// Determine if saving a Calculation or CalculationViewer session should also save the
    /// calculated rendering for future viewing within Revit.
    /// </summary>
    private static bool SaveRendering() => ApplicationData.Settings.Calculation.Renderings.SaveRenderings switch
    {
        SaveRenderingsSetting.Always => true,
        SaveRenderingsSetting.Never => false,
        _ => true,
    };

    #endregion

    #region Find

    /// <summary>
    /// Each call runs a fresh collector over the whole document. The result reflects current
    /// storage, including elements created or deleted earlier in the same session.
    /// </summary>
    public List<Element> FindAllCalculationInfoElements()
    {
        using (FilteredElementCollector filter = new FilteredElementCollector(Doc))
        {
            filter.OfClass(typeof(DataStorage));
            filter.WherePasses(new ExtensibleStorageFilter(ExtensibleStorage.CalculationInfoSchema.GUID));
            return filter.ToList();
        }
    }

    /// <summary>
    /// Returns every element carrying the rendering schema, whether or not a calculation record
    /// still points at it. Orphan cleanup relies on this to find stranded renderings.
    /// </summary>
    public List<Element> FindAllRadiositySolutionFileElements()
    {
        using (FilteredElementCollector filter = new FilteredElementCollector(Doc))
        {
            filter.OfClass(typeof(DataStorage));
            filter.WherePasses(new ExtensibleStorageFilter(ExtensibleStorage.RadiositySolutionFileSchema.GUID));
            return filter.ToList();
        }
    }

    /// <summary>
    /// Uses the same collector pattern with the originating-element schema. The result contains
    /// only DataStorage elements that carry that entity.
    /// </summary>
    public List<Element> FindAllCalculationOriginatingElementInfoElements()
    {
        using (FilteredElementCollector filter = new FilteredElementCollector(Doc))
        {
            filter.OfClass(typeof(DataStorage));
            filter.WherePasses(new ExtensibleStorageFilter(ExtensibleStorage.CalculationOriginatingElementInfoSchema.GUID));
            return filter.ToList();
        }
    }

    /// <summary>
    /// Finds all calculation info ExtensibleStorage elements.
    /// </summary>
    /// <returns></returns>
    public Dictionary<string, CalculationInfo> FindAllCalculations()
    {
        var elements = this.FindAllCalculationInfoElements();
        return this.FindAllCalculations(elements);
    }

    /// <summary>
    /// Keys are element UniqueIds, not calculation Ids. A value can be null when an element yields
    /// no info: callers read it with ?. and orphan cleanup treats such entries as invalid.
    /// </summary>
    public Dictionary<string, CalculationInfo> FindAllCalculations(IEnumerable<Element> elements)
    {
        return elements.ToDictionary(e => e.UniqueId, e => e.CalculationInfo);
    }

    /// <summary>
    /// Keeps records that reference a rendering. It does not check that the referenced element
    /// still exists.
    /// </summary>
    public List<CalculationInfo> FindAllCalculationsWithRendering()
    {
        return this.FindAllCalculations().Values.Where(q => q?.RadiositySolutionFileInfo is not null).ToList();
    }

    /// <summary>
    /// Finds an individual calculation info ExtensibleStorage element.
    /// </summary>
    /// <returns></returns>
    public Element FindCalculationInfoElement(string calculationId)
    {
        // Linear scan over all records, reading each stored info. Returns the first element whose
        // info Id equals calculationId, or null when none does.
        foreach (Element element in this.FindAllCalculationInfoElements())
        {
            if (element.CalculationInfo is { } info && info.Id == calculationId)
            {
                return element;
            }
        }
        return null;
    }

    /// <summary>
    /// Same scan as FindCalculationInfoElement, but it returns the info itself. Callers such as
    /// DeleteRendering and ViewRendering treat a null result as not found.
    /// </summary>
    public CalculationInfo FindCalculationInfo(string calculationId)
    {
        foreach (var info in this.FindAllCalculationInfoElements().Select(e => e.CalculationInfo))
        {
            if (info?.Id == calculationId)
            {
                return info;
            }
        }
        return null;
    }

    /// <summary>
    /// Find Calculation that was created using this <see cref="Element"/> as a dependency in the <see cref="CalculationMode"/>.
    /// </summary>
    /// <param name="dependency"></param>
    /// <param name="mode"></param>
    /// <returns></returns>
    public List<KeyValuePair<string, CalculationInfo>> FindCalculationInfo(Element dependency, CalculationMode mode)
    {
        // Can return several matches. The ViewRendering overload reduces them to one calculation.
        return this.FindAllCalculations().Where(c => c.Value?.Mode == mode && this.CalculationContainsDependency(c.Value, dependency)).ToList();
    }

    private bool CalculationContainsDependency(CalculationInfo calculation, Element dependency)
    {
        // A dependency counts when its UniqueId is among the originating ids, when its UniqueId is
        // among the calc point instance ids, or when an ElumToolsElementId built from it is in the
        // included ids, using that type's equality.
        if (calculation.DependencyInfo.OriginatingElementIds.Contains(dependency.UniqueId))
            return true;

        if (calculation.DependencyInfo.CalcPointsInstanceIds.Contains(dependency.UniqueId))
            return true;

        if (calculation.DependencyInfo.IncludedElementIds.Contains(new ElumToolsElementId(dependency)))
            return true;

        return false;
    }

    #endregion

    #region Delete

    /// <summary>
    /// Returns false without a transaction when no record has this Id. With preserveRendering true
    /// only the record is removed, and the rendering and points elements stay for a rewritten
    /// record to reuse.
    /// </summary>
    public bool DeleteCalculation(string calculationId, bool preserveRendering)
    {
        var ids = new List<ElementId>();
        var storageBearer = this.FindCalculationInfoElement(calculationId);
        if (storageBearer is null)
            return false;

        // All ids are collected first so the record and its file elements are removed in one
        // transaction and are kept or dropped together.
        ids.Add(storageBearer.Id);

        // The rendering and the point-results element referenced by CalculationPointsFileInfo are
        // removed together with the record in the same transaction.
        if (preserveRendering == false)
        {
            var calculation = storageBearer.CalculationInfo;
            var renderingElement = this.GetRenderingElement(calculation);
            if (renderingElement is not null)
            {
                ids.Add(renderingElement.Id);
            }

            var pointsElement = this.GetCalculationPointsElement(calculation);
            if (pointsElement is not null)
            {
                ids.Add(pointsElement.Id);
            }
        }

        // Returns true only when the transaction result is a collection with at least one id. Any
        // other result yields false.
        if (RevitTransactionWrapper.InvokeTransaction(Doc, () => Doc.SafeDelete(ids), "Delete calculation and rendering.")
            is ICollection<ElementId> deleted && deleted.Count > 0)
        {
            return true;
        }
        return false;
    }

    public bool DeleteRendering(string calculationId)
    {
        return DeleteRendering(FindCalculationInfo(calculationId));
    }

    /// <summary>
    /// Deletes only the rendering element. On success it clears RadiositySolutionFileInfo and
    /// writes the info back, so later lookups don't follow a removed id. The points element and its
    /// reference stay.
    /// </summary>
    private bool DeleteRendering(CalculationInfo info)
    {
        if (info == null)
            return false;

        var element = GetRenderingElement(info);
        if (element is null)
            return false;

        if (RevitTransactionWrapper.InvokeTransaction(Doc, () => Doc.Delete(element.Id), "Delete rendering.")
            is ICollection<ElementId> deleted && deleted.Count > 0)
        {
            info.RadiositySolutionFileInfo = null;
            // The record is found again by calculation Id after the delete transaction has
            // finished, and the updated info is written through it.
            FindCalculationInfoElement(info.Id).CalculationInfo = info;
            return true;
        }
        return false;
    }

    /// <summary>
    /// Deletes all Calculations and Renderings that contain an OriginatingElementId not found on the <see cref="Document"/>.
    /// </summary>
    public void DeleteOrphanedCalculationsAndRenderings()
    {
        // get calculations that are valid (ie contains an originating element reference)
        var groups = this.FindAllCalculations().GroupBy(x => x.Value is null, x => x);
        // The rendering elements are collected before anything is deleted. Both the orphaned and
        // the stranded rendering lists below are filtered from this one snapshot.
        var renderings = this.FindAllRadiositySolutionFileElements();

        // The group with key false holds the records that could be read. When that group is
        // absent, EmptyIfNullValrefen gives an empty sequence and valid is empty.
        var valid = groups.FirstOrDefault(g => g.Key is false).EmptyIfNullValrefen().ToDictionary(x => x.Key, y => y.Value);

        // get invalid calculations and delete
        var invalid = groups.FirstOrDefault(g => g.Key is true).EmptyIfNullValrefen().Select(x => x.Key).ToList();
        // Records that yield no info are deleted by their UniqueId key in their own transaction,
        // before any orphan check runs.
        RevitTransactionWrapper.InvokeTransaction(Doc, () => Doc.SafeDelete(invalid), "Delete elements with no live corresponding schema");

        // get all CalcPoint results
        var results = Doc.CalcPointsDefinitionInstances
            .Select(i => i.CalcPointsResults)
            .WhereNotNullValrefen()
            .SelectMany(r => r.Results);

        // search for calculations that are not saved in any of the calculations results or that are not stored in the projectInfo
        var calculationResultIds = results.Select(r => r.CalculationId).ToHashSet();
        // A readable calculation is orphaned only when three things hold. No calc point result
        // names its Id, no calculation set has it as the active id, and a newer calculation of the
        // same mode shares an originating id. Example: A at 10:00 and B at 11:00 both originate
        // from room R. If nothing references A, A is orphaned; B never is, since nothing is newer
        // than B.
        var orphaned = valid.Where(q =>
         {
             var inCalcPointsResult = calculationResultIds.Contains(q.Value.Id);
             // Project information's calculation sets are read again for each record. The ?. skips
             // null set entries.
             var inProjectInfo = Doc.ProjectInformation.CalculationSets.Select(x => x?.ActiveCalculationId).Contains(q.Value.Id);

             return inCalcPointsResult == false && inProjectInfo == false;
         }).Where(c => this.CalculationIsOrphanedByOriginatingIds(c.Value, valid.Values));

        // get invalid calculations as list of element ids
        var invalidElements = orphaned.Select(q => Doc.GetElement(q.Key)).WhereNotNullValrefen().ToList();

        // get renderings attached to invalid calculations
        var invalidRenderingIds = orphaned.Select(q => q.Value.RadiositySolutionFileInfo?.Id).WhereNotNullValrefen().ToHashSet();
        // Renderings referenced by orphaned records are matched against the snapshot by UniqueId.
        var invalidRenderingElements = renderings.Where(e => invalidRenderingIds.Contains(e.UniqueId)).ToList();

        // get renderings not attached an existing calculation
        var renderingsIds = valid.Values.Select(c => c.RadiositySolutionFileInfo?.Id).WhereNotNullValrefen().ToHashSet();
        // Stranded renderings are those referenced by no readable record at all. A rendering
        // referenced by an orphaned record is in valid, so it lands only in the list above, and
        // the two lists never overlap.
        var strandedRenderingElements = renderings.Where(e => renderingsIds.Contains(e.UniqueId) is false).ToList();

        // get all elements to delete
        var elements = invalidElements.Concat(invalidRenderingElements).Concat(strandedRenderingElements).ToList();
        // All orphaned records and renderings are removed in one transaction, separate from the
        // one that removed the unreadable records.
        var elementIds = elements.Select(e => e.Id).ToList();

        // delete elements
        RevitTransactionWrapper.InvokeTransaction(Doc, () => Doc.SafeDelete(elementIds), "Delete orphaned calculations and renderings.");
    }

    /// <summary>
    /// Checks if a previous calculations exists and will complete earlier for newer calcuation that contains one of the calculations originating element ids.
    /// </summary>
    /// <param name="calculation"></param>
    /// <param name="calculations"></param>
    /// <returns></returns>
    private bool CalculationIsOrphanedByOriginatingIds(CalculationInfo calculation, IEnumerable<CalculationInfo> calculations)
    {
        // get a list of all originating Ids that were included in newer calculations
        var newerCalculations = calculations.Where(q => q.Mode == calculation.Mode && q.CalculatedUtc > calculation.CalculatedUtc);
        // Newer means the same mode and a strictly later CalculatedUtc. Two records with equal
        // timestamps do not orphan each other.
        var newerOriginatingIds = newerCalculations.SelectMany(q => q.DependencyInfo.OriginatingElementIds).ToHashSet();

        // get if the calculation is orphaned as one of the orientating ids was included in newer calculations
        return calculation.DependencyInfo.OriginatingElementIds.Any(id => newerOriginatingIds.Contains(id));
    }

    /// <summary>
    /// Find the previous <see cref="CalculationInfo"/> according to the Originating Element Ids inside.
    /// </summary>
    /// <param name="calculation"></param>
    /// <returns></returns>
    public CalculationInfo FindPerviousCalculationByOriginatingId(CalculationInfo calculation)
    {
        // get all similar calculations
        var similar = this.FindAllCalculations().Select(x => x.Value)
            .Where(y => y?.Mode == calculation.Mode)
            .Where(x => x.DependencyInfo.OriginatingElementIds.Count == calculation.DependencyInfo.OriginatingElementIds.Count
            && x.DependencyInfo.OriginatingElementIds.All(y => calculation.DependencyInfo.OriginatingElementIds.Contains(y)));

        // get the most recent similar calcualtion
        return similar.MaxBy(x => x.CalculatedUtc);
    }

    /// <summary>
    /// Removes only the calculation records. Rendering elements stay and become stranded unless
    /// DeleteAllRadiositySolutionFileElements is also called.
    /// </summary>
    public void DeleteAllCalculationInfoElements()
    {
        var elementIds = this.FindAllCalculationInfoElements().Select(element => element.Id).ToList();
        RevitTransactionWrapper.InvokeTransaction(Doc, () => Doc.SafeDelete(elementIds), "Delete all calculations.");
    }

    /// <summary>
    /// Removes every rendering element. Records that still hold RadiositySolutionFileInfo keep
    /// pointing at ids that no longer resolve.
    /// </summary>
    public void DeleteAllRadiositySolutionFileElements()
    {
        var elementIds = this.FindAllRadiositySolutionFileElements().Select(element => element.Id).ToList();
        RevitTransactionWrapper.InvokeTransaction(Doc, () => Doc.SafeDelete(elementIds), "Delete all radiosity renderings.");
    }

    #endregion

    #region Get

    /// <summary>
    /// Looks up the element by the UniqueId stored in the info. Returns null when the info holds no
    /// reference or the document has no element with that id.
    /// </summary>
    private Element GetRenderingElement(CalculationInfo info)
    {
        if (info.RadiositySolutionFileInfo is not null)
        {
            return this.Doc.GetElement(info.RadiositySolutionFileInfo.Id);
        }
        return null;
    }

    /// <summary>
    /// Works like GetRenderingElement, but follows the points file reference.
    /// </summary>
    private Element GetCalculationPointsElement(CalculationInfo info)
    {
        if (info.CalculationPointsFileInfo is not null)
        {
            return this.Doc.GetElement(info.CalculationPointsFileInfo.Id);
        }
        return null;
    }

    #endregion

    #region Sync

    /// <summary>
    /// Finds every calculation whose originating ids contain this element's UniqueId and syncs each
    /// one. Each changed calculation is saved on its own.
    /// </summary>
    public void SyncName(ElementId originatingElementId)
    {
        var originatingElement = this.Doc.GetElement(originatingElementId);
        var calcs = this.FindAllCalculations().Values.Where(x => x.DependencyInfo.OriginatingElementIds.Contains(originatingElement.UniqueId));

        foreach (var calc in calcs)
        {
            SyncName(calc);
        }
    }

    /// <summary>
    /// Single-origin records take the name of their first originating element and copy it into the
    /// environment description. Records named "Combined" keep their name, and their description
    /// becomes the names of all originating elements joined with "; ", e.g. Kitchen and Hall give
    /// "Kitchen; Hall". Nothing is saved when the name is unchanged.
    /// </summary>
    public void SyncName(CalculationInfo info)
    {
        if (info.DependencyInfo.OriginatingElementIds.IsNullOrEmptyValrefen())
            return;

        if (info.Name != "Combined")
        {
            var element = this.Doc.GetElement(info.DependencyInfo.OriginatingElementIds.First());
            if (element == null) return;

            // An element that is not a boundary element is read as a View for its name.
            var name = BoundaryElement.IsInstance(new ElementInfo(element))
                ? element.GetBoundaryElementName()
                : element.As<View>().Name;

            if (info.Name == name) return;

            info.Name = name;
            if (info.CalculationSettings?.Environment?.Description != null)
                info.CalculationSettings.Environment.Description = name;
        }
        else
        {
            var elements = this.Doc.GetElementsFromIds(info.DependencyInfo.OriginatingElementIds).WhereNotNullValrefen();

            if (elements.IsNullOrEmptyValrefen()) return;

            // The first element decides whether all names are taken as boundary element names or
            // as view names.
            var name = BoundaryElement.IsInstance(new ElementInfo(elements.First()))
                ? string.Join("; ", elements.Select(q => q.GetBoundaryElementName()))
                : string.Join("; ", elements.Cast<View>().Select(q => q.Name));

            // Returns early when the joined description already matches, so no save happens.
            if (info.CalculationSettings.Environment.Description == name) return;

            info.CalculationSettings.Environment.Description = name;
        }

        // Saves with preserveExistingRendering true. The record is deleted and rewritten, but its
        // rendering and points elements and the ids in info stay valid.
        this.SaveCalculation(info, true);
    }

    #endregion

    /// <summary>
    /// Fills a missing settings CalculationId from the record's Id. ViewRendering calls this before
    /// building the task, which reads the settings id.
    /// </summary>
    public void ValidateId(CalculationInfo info)
    {
        if (info.CalculationSettings.CalculationId.IsNullOrEmpty())
            info.CalculationSettings.CalculationId = info.Id;
    }

    /// <summary>
    /// Initiate calcluation viewer using existing calculation.
    /// </summary>
    /// <param name="dependency"></param>
    /// <param name="mode"></param>
    /// <returns></returns>
    public bool ViewRendering(Element dependency, CalculationMode mode)
    {
        if (dependency is null)
            return false;

        // The matches are reduced to one calculation. A null result makes the private overload
        // return false.
        var calculation = this.FindCalculationInfo(dependency, mode).Select(q => q.Value).SingleOrDefaultIfMultiple();
        return this.ViewRendering(calculation);
    }

    public bool ViewRendering(string calculationId)
    {
        if (string.IsNullOrEmpty(calculationId)) return false;

        return this.ViewRendering(this.FindCalculationInfo(calculationId));
    }

    /// <summary>
    /// Returns false, writing nothing, when the calculation or its rendering element is missing.
    /// Otherwise it fills one folder with the .rsf file, settings, display info, calc point files
    /// and a .task file, then registers the task and opens the viewer.
    /// </summary>
    private bool ViewRendering(CalculationInfo calculation)
    {
        if (calculation is null)
            return false;

        var renderingElement = this.GetRenderingElement(calculation);
        if (renderingElement is null)
            return false;

        // The unique environment path gets an .rsf extension, and the stored rendering is written
        // there. The returned path becomes environmentFile, and its folder holds every file
        // written afterwards.
        var environmentFile = HeliosExport.CreateUniqueCalculationEnvironmentFilePath(Doc, calculation.Name);
        environmentFile = renderingElement.GetRadiositySolutionFile(Path.ChangeExtension(environmentFile, ".rsf"));

        // Save the calculation settings if availible
        if (calculation.CalculationSettings is not null)
        {
            var serializer = new ValrefenDataContractSerializer<HeliosCalculationSettings>();
            // Changing the extension to that of the same file name leaves the path as
            // CalculationSettings.settings in the environment folder.
            var calcSettingPath = Path.ChangeExtension(
                Path.Combine(Path.GetDirectoryName(environmentFile), "CalculationSettings.settings"),
                Path.GetExtension("CalculationSettings.settings"));
            // The save result is discarded, so a failed write does not stop the viewer from
            // opening.
            _ = serializer.SaveFile(AssemblyData.AssemblyVersion, calculation.CalculationSettings, calcSettingPath);
        }

        // Serialize the display info
        if (calculation.DisplayInfo is not null)
        {
            calculation.DisplayInfo.Save(Path.Combine(Path.GetDirectoryName(environmentFile), "DisplayInfo.settings"));
        }

        // Serialize calculation points if present
        var calcPointsElement = GetCalculationPointsElement(calculation);
        // The files stored with the calculation are copied when they are still there; otherwise
        // the calc points of the calculation are serialized from the document.
        var existingCalcPoints = calcPointsElement.GetCalculationPointsFile();
        _ = calcPointsElement.CalcPointsSeriesGroup;
        _ = calcPointsElement.CalcPointsDefinition;
        // The package is always built from the document's calc point instances, but it is used
        // only when no stored points file is found.
        var calcPointsPackage = GetCalcPoints(calculation);

        // The stored copy is preferred when the file written from the points element exists. Each
        // of the three sibling files is copied with overwrite, and a missing one is skipped.
        if (existingCalcPoints is not null && File.Exists(existingCalcPoints))
        {
            // Existing calc points from ElumRevit!
            // Copy over existing calc points files
            var series = Path.Combine(Path.GetDirectoryName(existingCalcPoints), "CalcPointsSeries.pts");
            var definitions = Path.Combine(Path.GetDirectoryName(existingCalcPoints), "CalcPointsDefinitions.pts");
            var results = Path.Combine(Path.GetDirectoryName(existingCalcPoints), "CalcPointsResults.pts");

            if (File.Exists(series))
            {
                File.Copy(series, Path.Combine(Path.GetDirectoryName(environmentFile), "CalcPointsSeries.pts"), true);
            }

            if (File.Exists(definitions))
            {
                File.Copy(definitions, Path.Combine(Path.GetDirectoryName(environmentFile), "CalcPointsDefinitions.pts"), true);
            }

            if (File.Exists(results))
            {
                File.Copy(results, Path.Combine(Path.GetDirectoryName(environmentFile), "CalcPointsResults.pts"), true);
            }
        }
        else
        {
            // Or use new calc points handling
            SerializeCalcPoints(calcPointsPackage.Definitions, Path.Combine(Path.GetDirectoryName(environmentFile), "CalcPointsDefinitions.pts"));
            SerializeCalcPoints(calcPointsPackage.Series, Path.Combine(Path.GetDirectoryName(environmentFile), "CalcPointsSeries.pts"));
            SerializeCalcPoints(calcPointsPackage.Results, Path.Combine(Path.GetDirectoryName(environmentFile), "CalcPointsResults.pts"));
        }

        // Add task
        this.ValidateId(calculation);
        // The task carries the settings CalculationId filled in by ValidateId, the layer id, the
        // document name id, the environment file and the temporary tasks folder.
        var task = new CalculationTask(calculation.CalculationSettings.CalculationId, calculation.CalculationSettings.CalcPointsLayerId, Doc.ElumToolsInfo().ElumToolsDocumentNameId, environmentFile, ApplicationData.FileSystem.UserLocalTemporaryCalculationTasksFolder.FullName);
        var taskSerializer = new ValrefenDataContractSerializer<CalculationTask>();
        var taskpath = Path.ChangeExtension(environmentFile, ".task");
        // The task file is saved beside the environment file with a .task extension before the
        // task is registered and the viewer opened.
        _ = taskSerializer.SaveFile(AssemblyData.AssemblyVersion, task, taskpath);

        ElumToolsCalculationManager.TaskManager.AddTask(task);
        // The layer id is parsed as a CalculationMode and falls back to None when it doesn't
        // parse.
        var mode = calculation.CalculationSettings.CalcPointsLayerId.ParseEnumOrDefault(CalculationMode.None);
        HeliosExport.OpenCalculationViewerExistingCalculation(Doc, environmentFile, mode);
        return true;
    }

    /// <summary>
    /// The calculation's mode name is the variant key for looking up results. Instances that have
    /// no results for that variant add nothing, neither series nor definition.
    /// </summary>
    private CalcPointsPackage GetCalcPoints(CalculationInfo info)
    {
        var variant = info.Mode.ToString();

        List<Definition> definitions = new();
        List<Series> series = new();
        List<SeriesResult> results = new();

        // Load all calc point families
        var cpfamilies = info.DependencyInfo.CalcPointsInstanceIds.Select(id => CalcPointsDefinitionInstance.Create(Doc.GetElement(id))).WhereNotNullValrefen().ToList();
        foreach (var cp in cpfamilies)
        {
            var calcresults = cp.CalcPointsResults?.FindResults(variant);
            if (calcresults is null)
                continue;

            // The series is looked up from the results just found, so it belongs to the same
            // variant.
            var calcseries = cp.CalcPointsSeries.FindSeries(calcresults);
            var calcdefinitions = cp.CalcPointsDefinition;

            results.AddValrefen(calcresults);
            series.AddValrefen(calcseries);
            definitions.Add(calcdefinitions);
        }

        return new(definitions, series, results);
    }

    /// <summary>
    /// Writes data as Json.NET JSON under the assembly version and returns SaveFile's success
    /// value.
    /// </summary>
    private bool SerializeCalcPoints<T>(T data, string filepath)
    {
        var serializer = new ValrefenDataContractSerializer<T>
        {
            SerializationMode = Valrefen.Core.Serialization.Mode.JsonDotNetJson
        };

        return serializer.SaveFile(AssemblyData.AssemblyVersion, data, filepath);
    }

    #region Invalidation

    /// <summary>
    /// Stops at once when suppressed or when results invalidation is not enabled. This also means
    /// Invalidate only runs with the Enabled setting true.
    /// </summary>
    public void InvalidateDependencies(List<ElumToolsElementId> invalidDependencies)
    {
        // Exit if invalidation is suppressed or the invalidations setting is disabled
        if (SuppressInvalidation) return;
        if (ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.Enabled is not true)
            return;

        // all dependencies
        var calculations = this.FindAllCalculations();
        // The loaded linked documents are read once and passed to each refresh below.
        var links = Doc.GetLoadedLinkedDocuments();

        // update all dependencies
        calculations.Values.ForEachValrefen(c => c?.DependencyInfo.UpdateIncludedElementIds(Doc, links));

        // get invalidcalcualtions
        var invalidCalculations = this.GetInvalidCalculations(invalidDependencies, calculations);

        // get invalid calc points families
        var invalicCalcPoints = this.GetInvalidCalcPointsInstances(invalidCalculations);

        // invalidate
        this.Invalidate(invalidCalculations, invalicCalcPoints);
    }

    /// <summary>
    /// A calculation is invalid when any changed dependency's non-empty UniqueId is among its
    /// originating ids, or the dependency equals one of its included ids. The break adds each
    /// calculation at most once.
    /// </summary>
    private List<KeyValuePair<string, CalculationInfo>> GetInvalidCalculations(List<ElumToolsElementId> invalidDependencies, Dictionary<string, CalculationInfo> calculations)
    {
        List<KeyValuePair<string, CalculationInfo>> invalidCalculations = new();
        foreach (var calc in calculations)
        {
            foreach (var dependency in invalidDependencies)
            {
                // Check using element ids
                if (dependency.UniqueId.IsNullOrEmpty() is false && calc.Value?.DependencyInfo.OriginatingElementIds.Contains(dependency.UniqueId) is true)
                {
                    invalidCalculations.Add(calc);
                    break;
                }

                // Check using the included element dependencies
                if (calc.Value?.DependencyInfo.IncludedElementIds.Contains(dependency) is true)
                {
                    invalidCalculations.Add(calc);
                    break;
                }
            }
        }
        return invalidCalculations;
    }

    /// <summary>
    /// Keyed by the instance's UniqueId, so an instance shared by several invalid calculations is
    /// processed once.
    /// </summary>
    private Dictionary<string, CalcPointsDefinitionInstance> GetInvalidCalcPointsInstances(List<KeyValuePair<string, CalculationInfo>> invalidCalculations)
    {
        Dictionary<string, CalcPointsDefinitionInstance> invalicCalcPoints = new();
        foreach (var calc in invalidCalculations)
        {
            // Load all calc point families
            foreach (var dependency in calc.Value.DependencyInfo.CalcPointsInstanceIds)
            {
                var cp = CalcPointsDefinitionInstance.Create(Doc.GetElement(dependency));
                if (cp is not null)
                {
                    invalicCalcPoints[cp.Instance.UniqueId] = cp;
                }
            }
        }

        return invalicCalcPoints;
    }

    /// <summary>
    /// Handles two independent parts. Calculation sets whose active calculation became invalid
    /// raise a batch prompt, and calc point instances that hold results can have them cleared along
    /// with the renderings. The return value is overwritten by the results part when that part
    /// runs.
    /// </summary>
    private bool Invalidate(List<KeyValuePair<string, CalculationInfo>> invalidCalculations, Dictionary<string, CalcPointsDefinitionInstance> invalicCalcPoints)
    {
        bool showAlerts = false;
        // Count() > 0 on a null result is false, so only instances with at least one stored result
        // are kept.
        var withInavlidCalcPointsResults = invalicCalcPoints.Values.WhereNullable(i => i.CalcPointsResults?.Results.Count() > 0).ToList();
        if (invalidCalculations.Any())
        {
            // Get the current calculation id of caller
            var callerCalc = FindCalculationInfoElement(invalidCalculations.FirstOrDefault().Value.Id).CalculationInfo;

            // Invalidate all calculation sets
            var roomGroups = Doc.ProjectInformation.CalculationSets.ToList();

            // Get the ids of the invalid calculations
            var invalidCalcs = invalidCalculations.Select(i => i.Value.Id).ToList();
            // Keeps the calculation sets whose ActiveCalculationId is one of the invalid
            // calculation Ids.
            var invalidGroups = roomGroups.Where(g => invalidCalcs.Contains(g.ActiveCalculationId)).ToList();

            if (invalidGroups.Any())
            {
                // When the prompt returns true, each affected set is reported as blocked, its
                // active id is cleared, and the set list is written back to project information.
                // Otherwise the sets are only reported as changed.
                showAlerts = RevitMessages.BatchCalculationStartedWithModifiedObjects(invalidGroups);
                if (showAlerts)
                {
                    invalidGroups.ForEach(x =>
                    {
                        _ = ModelChangeNotificationService.NotifyModelChangedBlockedAsync(Doc.ElumToolsInfo().ElumToolsDocumentNameId, x.ActiveCalculationId);
                        roomGroups.ForEach(xx =>
                        {
                            x.ActiveCalculationId = string.Empty;
                        });
                    });
                    Doc.ProjectInformation.CalculationSets = roomGroups;
                }
                else
                {
                    // Suppress updating the calculation settings, as they have changed
                    invalidGroups.ForEach(x => ModelChangeNotificationService.NotifyModelChanged(Doc.ElumToolsInfo().ElumToolsDocumentNameId, x.ActiveCalculationId));
                }
            }
        }

        if (withInavlidCalcPointsResults.Count > 0)
        {
            // Query user/ settings to see if we should invalid
            // SHOULD ONLY NEED TO DO THIS FOR ONE - if it invalidates, then they will all invalidate
            bool invalidateResults = ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.Enabled;
            if (SuppressInvalidationAlerts is false && ApplicationData.Settings.Calculation.CalcPoints.ResultsInvalidation.ShowAlerts)
            {
                // The user's answer replaces the setting when prompts are neither suppressed nor
                // turned off in settings.
                invalidateResults = RevitMessages.ConfirmCalcPointInvalidation(withInavlidCalcPointsResults, invalidCalculations.Select(c => c.Value).ToList());
            }
            showAlerts = invalidateResults;

            if (invalidateResults)
            {
                // Remove existing parameters
                withInavlidCalcPointsResults.ForEach(i => i.CalcPointsResults = null);

                // The results parameters are updated inside a transaction on the first affected
                // instance's document.
                RevitTransactionWrapper.InvokeTransaction(
                    withInavlidCalcPointsResults.First().Instance.Document,
                    () => withInavlidCalcPointsResults.ForEach(i => i.UpdateResultsParameters(true)),
                    "Update calc point family results parameters",
                    "Could not update calc point family results parameters");

                // Set new parameters
                withInavlidCalcPointsResults.ForEach(i => i.UpdateResultsParameters(true));
                // Each invalid calculation loses its rendering element, and its record's rendering
                // reference is cleared. The points element stays.
                invalidCalculations.ForEach(x => this.DeleteRendering(x.Value));

                // Refresh the view
                ViewResults.UpdateResultsAllViewsWithResults(Doc);
            }
        }

        return showAlerts;
    }

    #endregion

    /// <summary>
    /// Update calculations to use another calc point family with different LayerId.
    /// </summary>
    /// <param name="oldId"></param>
    /// <param name="newId"></param>
    /// <returns></returns>
    public int UpdateCalcPointsInstanceId(string oldId, string newId)
    {
        // Moves each calculation's reference from oldId to newId and writes the record back
        // through the element found by its UniqueId key. Returns the number of records changed,
        // e.g. 2 when two of three records referenced oldId.
        int count = 0;

        foreach (var cInfo in this.FindAllCalculations())
        {
            if (cInfo.Value?.DependencyInfo.CalcPointsInstanceIds.Remove(oldId) is true)
            {
                cInfo.Value.DependencyInfo.CalcPointsInstanceIds.Add(newId);
                Doc.GetElement(cInfo.Key).CalculationInfo = cInfo.Value;
                count++;
            }
        }

        return count;
    }

    /// <summary>
    /// Resolves the instance from the element with this id string in the document.
    /// </summary>
    private CalcPointsDefinitionInstance GetCalcPointsDefinitionInstance(string id) => CalcPointsDefinitionInstance.Create(this.Doc.GetElement(id));
}
