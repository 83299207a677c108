/*
 * Turns a list of room groups into Helios export records, one per group or one per element of the
 * group. For each group, the boundary element IDs are resolved against the host document. A
 * non-isolated group yields one combined export. An isolated group yields one export per resolved
 * element, named after its matching boundary and the group's calculation mode. Each export's
 * CalculationId is handed to the service under the group name. A first pass counts the expected
 * items for progress reporting. Failures at every level are logged and skipped, so the caller gets
 * whatever exports succeeded.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Valrefen.Core;

namespace Valrefen.Revit
{
	public class CalculationSetsExportHandler
	{
		/// <summary>
		/// Receives the calculation ID of each export produced; the constructor rejects null.
		/// </summary>
		private readonly SpatialElementsService service;

		/// <summary>
		/// Doc and service are required and are logged before the ArgumentNullException is thrown;
		/// phase is not checked and is passed unchanged into the export settings.
		/// </summary>
		public CalculationSetsExportHandler(Document doc, List<LinkedDocumentInfo> links, Phase phase, SpatialElementsService service)
		{
			if (doc == null)
			{
				StringExtensions.Log("CalculationSetsExportHandler constructor: doc is null");
				throw new ArgumentNullException(nameof(doc), "Document cannot be null");
			}
			if (service == null)
			{
				StringExtensions.Log("CalculationSetsExportHandler constructor: service is null");
				throw new ArgumentNullException(nameof(service), "SpatialElementsService cannot be null");
			}
			Doc = doc;
			// A null links list becomes empty, so the export settings always receive a list.
			Links = links ?? new List<LinkedDocumentInfo>();
			Phase = phase;
			this.service = service;
		}

		public Document Doc { get; private set; }

		public List<LinkedDocumentInfo> Links { get; private set; }

		public Phase Phase { get; private set; }

		/// <summary>
		/// Runs the main overload with no progress reporting and no cancellation; any exception
		/// escaping it is logged and turned into an empty list.
		/// </summary>
		public List<HeliosExport> GetHeliosExport(List<RoomGroup> groupElements)
		{
			if (groupElements == null)
			{
				StringExtensions.Log("CalculationSetsExportHandler.GetHeliosExport: groupElements is null, returning empty list");
				return new List<HeliosExport>();
			}

			try
			{
				return this.GetHeliosExport(groupElements, null, null);
			}
			catch (Exception ex)
			{
				ex.Log("CalculationSetsExportHandler.GetHeliosExport: Exception in overload method");
				return new List<HeliosExport>();
			}
		}

		/// <summary>
		/// progressCallback receives (current item, total items, label); cancellationCheck is
		/// polled before each group, and returning true stops the loop and returns the exports
		/// gathered so far. Exceptions thrown by either delegate are logged and processing
		/// continues.
		/// </summary>
		public List<HeliosExport> GetHeliosExport(List<RoomGroup> groupElements, Action<int, int, string> progressCallback, Func<bool> cancellationCheck)
		{
			if (groupElements == null)
			{
				StringExtensions.Log("CalculationSetsExportHandler.GetHeliosExport: groupElements is null, returning empty list");
				return new List<HeliosExport>();
			}

			if (Doc == null)
			{
				StringExtensions.Log("CalculationSetsExportHandler.GetHeliosExport: Doc is null, returning empty list");
				return new List<HeliosExport>();
			}

			if (service == null)
			{
				StringExtensions.Log("CalculationSetsExportHandler.GetHeliosExport: service is null, returning empty list");
				return new List<HeliosExport>();
			}

			try
			{
				var heliosExports = new List<HeliosExport>();
				var totalItems = 0;
				try
				{
					// The total comes from a separate pass with the same counting rules as the
					// loop below; if that pass throws, the callback is given a total of 0.
					totalItems = CalculateTotalItems(groupElements);
				}
				catch (Exception ex)
				{
					ex.Log("CalculationSetsExportHandler.GetHeliosExport: Exception calculating total items, using 0");
					totalItems = 0;
				}
				var currentItem = 0;

				// Null groups are skipped and are not counted, matching CalculateTotalItems.
				foreach (var group in groupElements.Where(g => g != null))
				{
					try
					{
						// Check for cancellation before processing each group
						if (cancellationCheck != null)
						{
							try
							{
								// Cancellation is only checked between groups, so an isolated
								// group with many elements is always finished once started.
								if (cancellationCheck()) break;
							}
							catch (Exception ex)
							{
								ex.Log("CalculationSetsExportHandler.GetHeliosExport: Exception in cancellationCheck");
							}
						}

						List<ElementInfo> viewsRepresentation = null;
						try
						{
							// Each boundary ID is looked up in Doc; IDs that do not resolve or
							// that throw are dropped. For example, IDs [A, B, C] with B absent
							// from the document give two ElementInfo entries.
							viewsRepresentation = group.GetBoundaryElementsId()?.EmptyIfNullValrefen().ToList().WhereNotNullValrefen().ToList().Select(e =>
							{
								try
								{
									var element = Doc.GetElement(e);
									if (element == null)
									{
										StringExtensions.Log($"CalculationSetsExportHandler.GetHeliosExport: GetElement returned null for ID '{e}', skipping");
										return null;
									}
									return new ElementInfo(element);
								}
								catch (Exception ex)
								{
									ex.Log($"CalculationSetsExportHandler.GetHeliosExport: Exception creating ElementInfo for ID '{e}'");
									return null;
								}
							}).Where(ei => ei != null).ToList();
						}
						catch (Exception ex)
						{
							ex.Log($"CalculationSetsExportHandler.GetHeliosExport: Exception getting views representation for group '{group.Name}'");
							// A group whose IDs cannot be resolved is skipped without advancing
							// the progress counter.
							continue;
						}

						if (viewsRepresentation == null || viewsRepresentation.IsNullOrEmptyValrefen())
						{
							StringExtensions.Log($"CalculationSetsExportHandler.GetHeliosExport: No views representation for group '{group.Name}', skipping");
							continue;
						}

						var groupName = group.Name ?? string.Empty;

						// Non-isolated: every resolved element goes into a single export, and the
						// group name serves as both the environment name and the calculation name.
						if (!group.IsIsolated)
						{
							// The counter advances before the export is attempted, so a failed
							// group still moves progress by 1, the same amount CalculateTotalItems
							// counted for it.
							currentItem++;
							if (progressCallback != null)
							{
								try
								{
									progressCallback(currentItem, totalItems, group.Name ?? string.Empty);
								}
								catch (Exception ex)
								{
									ex.Log($"CalculationSetsExportHandler.GetHeliosExport: Exception in progressCallback for group '{group.Name}'");
								}
							}
							string buildingName = group.Name ?? string.Empty;
							HeliosExport heliosExport = null;
							try
							{
								heliosExport = GetExportData(groupName, group, buildingName, viewsRepresentation);
							}
							catch (Exception ex)
							{
								ex.Log($"CalculationSetsExportHandler.GetHeliosExport: Exception getting export data for group '{group.Name}'");
							}
							if (heliosExport == null)
							{
								StringExtensions.Log($"CalculationSetsExportHandler.GetHeliosExport: GetExportData returned null for group '{group.Name}', skipping");
								continue;
							}
							try
							{
								// A failure to record the ID is logged but does not drop the
								// export from the result.
								service.SetGroupCalculationID(group.Name, heliosExport.CalculationId);
							}
							catch (Exception ex)
							{
								ex.Log($"CalculationSetsExportHandler.GetHeliosExport: Exception setting calculation ID for group '{group.Name}'");
							}
							heliosExports.Add(heliosExport);
						}
						else
						{
							// Isolated: each element is exported on its own, with a one-item list,
							// and advances progress by one.
							foreach (var v in viewsRepresentation.Where(vr => vr != null))
							{
								try
								{
									currentItem++;
									var singleRoomList = new List<ElementInfo> { v };
									BoundaryElement boundaryElement = null;
									var buildingName = string.Empty;
									try
									{
										// The group's boundaries are matched to the element by
										// ElementId. SingleOrDefault throws if two boundaries
										// share the ID, and the catch below then leaves the
										// building name empty.
										var boundaryElements = group.GetBoundaryElements(Doc);
										if (boundaryElements != null)
										{
											boundaryElement = v?.Element?.Id != null
												? boundaryElements.SingleOrDefault(x => x != null && x.Element?.Element?.Id != null && x.Element.Element.Id == v.Element.Id)
												: null;
										}
										if (boundaryElement != null)
										{
											buildingName = boundaryElement.Name ?? string.Empty;
										}
										else
										{
											StringExtensions.Log($"CalculationSetsExportHandler.GetHeliosExport: Could not find boundary for element ID '{v?.Element?.Id}' in group '{group.Name}', using empty name");
											buildingName = string.Empty;
										}
									}
									catch (Exception ex)
									{
										ex.Log($"CalculationSetsExportHandler.GetHeliosExport: Exception getting boundary element for group '{group.Name}'");
										buildingName = string.Empty;
									}
									if (progressCallback != null)
									{
										try
										{
											// The progress label reads "building (group)", with a
											// space; the calculation name below has no space.
											progressCallback(currentItem, totalItems, buildingName + " (" + (group?.Name ?? string.Empty) + ")");
										}
										catch (Exception ex)
										{
											ex.Log($"CalculationSetsExportHandler.GetHeliosExport: Exception in progressCallback for boundary '{buildingName}'");
										}
									}
									HeliosExport heliosExport = null;
									try
									{
										// For a building named "B1", the name becomes "B1(" + the
										// mode's ToString() + ")". With no matching boundary, it
										// is just "(" + mode + ")".
										var calculationName = buildingName + "(" + group.CalculationMode.ToString() + ")";
										heliosExport = GetExportData(groupName, group, calculationName, singleRoomList);
									}
									catch (Exception ex)
									{
										ex.Log($"CalculationSetsExportHandler.GetHeliosExport: Exception getting export data for boundary '{buildingName}' in group '{group.Name}'");
									}
									if (heliosExport != null)
									{
										try
										{
											// This is called once per successful element, each
											// time with the same group name.
											service.SetGroupCalculationID(group.Name, heliosExport.CalculationId);
										}
										catch (Exception ex)
										{
											ex.Log($"CalculationSetsExportHandler.GetHeliosExport: Exception setting calculation ID for boundary '{buildingName}' in group '{group.Name}'");
										}
										heliosExports.Add(heliosExport);
									}
									else
									{
										StringExtensions.Log($"CalculationSetsExportHandler.GetHeliosExport: GetExportData returned null for boundary '{buildingName}' in group '{group.Name}', skipping");
									}
								}
								catch (Exception ex)
								{
									// A failure on one element is logged, and the remaining
									// elements of the group are still processed.
									ex.Log($"CalculationSetsExportHandler.GetHeliosExport: Exception processing isolated boundary element in group '{group.Name}'");
								}
							}
						}
					}
					catch (Exception ex)
					{
						ex.Log($"CalculationSetsExportHandler.GetHeliosExport: Exception processing group '{group?.Name}'");
					}
				}

				return heliosExports;
			}
			catch (Exception ex)
			{
				ex.Log("CalculationSetsExportHandler.GetHeliosExport: Unexpected exception in export");
				return new List<HeliosExport>();
			}
		}
		/// <summary>
		/// Uses the same ID resolution as the export loop. An isolated group adds its element
		/// count, any other group adds 1, and a group with no resolvable elements adds 0. For
		/// example, a non-isolated group with 3 elements plus an isolated group with 2 elements
		/// gives 3.
		/// </summary>
		private int CalculateTotalItems(List<RoomGroup> groupElements)
		{
			if (groupElements == null)
			{
				StringExtensions.Log("CalculationSetsExportHandler.CalculateTotalItems: groupElements is null, returning 0");
				return 0;
			}

			if (Doc == null)
			{
				StringExtensions.Log("CalculationSetsExportHandler.CalculateTotalItems: Doc is null, returning 0");
				return 0;
			}

			try
			{
				int total = 0;
				foreach (var group in groupElements.Where(g => g != null))
				{
					try
					{
						var viewsRepresentation = group.GetBoundaryElementsId()?.EmptyIfNullValrefen().ToList().WhereNotNullValrefen().ToList().Select(e =>
						{
							try
							{
								var element = Doc.GetElement(e);
								if (element == null)
								{
									return null;
								}
								return new ElementInfo(element);
							}
							catch (Exception ex)
							{
								ex.Log($"CalculationSetsExportHandler.CalculateTotalItems: Exception creating ElementInfo for ID '{e}'");
								return null;
							}
						}).Where(ei => ei != null).ToList();

						if (!viewsRepresentation.IsNullOrEmptyValrefen())
						{
							if (group.IsIsolated)
							{
								total += viewsRepresentation.Count;
							}
							else
							{
								total += 1;
							}
						}
					}
					catch (Exception ex)
					{
						ex.Log("CalculationSetsExportHandler.CalculateTotalItems: Exception processing group '" + group?.Name + "'");
					}
				}
				return total;
			}
			catch (Exception ex)
			{
				ex.Log("CalculationSetsExportHandler.CalculateTotalItems: Unexpected exception calculating total items");
				return 0;
			}
		}

		/// <summary>
		/// Builds export settings from Doc, Links, Phase, the global calculation settings and the
		/// group's mode and display component. It then creates the extractor, labels it with name
		/// and exports all given elements combined into one record. Any missing input or failure
		/// yields null rather than an exception.
		/// </summary>
		private HeliosExport GetExportData(string environementName, RoomGroup group, string name, List<ElementInfo> singleRoomList)
		{
			if (group == null)
			{
				StringExtensions.Log($"CalculationSetsExportHandler.GetExportData: group is null for name '{name}', returning null");
				return null;
			}

			if (string.IsNullOrEmpty(name))
			{
				StringExtensions.Log($"CalculationSetsExportHandler.GetExportData: name is null or empty for group '{group.Name}', using empty string");
				// An empty name is still exported; only null is normalised to an empty string.
				name = string.Empty;
			}

			if (singleRoomList == null || singleRoomList.IsNullOrEmptyValrefen())
			{
				StringExtensions.Log($"CalculationSetsExportHandler.GetExportData: singleRoomList is null or empty for group '{group.Name}', name '{name}', returning null");
				return null;
			}

			if (Doc == null)
			{
				StringExtensions.Log($"CalculationSetsExportHandler.GetExportData: Doc is null for group '{group.Name}', name '{name}', returning null");
				return null;
			}

			try
			{
				// Without global calculation settings, no export can be built.
				if (ApplicationData.Settings?.Calculation == null)
				{
					StringExtensions.Log($"CalculationSetsExportHandler.GetExportData: ApplicationData.Settings.Calculation is null for group '{group.Name}', name '{name}', returning null");
					return null;
				}

				HeliosGroupExportSettings expSettings = null;
				try
				{
					// environementName fills both of the two name parameters that precede the
					// calculation mode.
					expSettings = new HeliosGroupExportSettings(Doc
					, Links, Phase, ApplicationData.Settings.Calculation
					, environementName ?? string.Empty, environementName ?? string.Empty, group.CalculationMode
					, group.HR_DisplayComponent, name);
				}
				catch (Exception ex)
				{
					ex.Log($"CalculationSetsExportHandler.GetExportData: Exception creating HeliosGroupExportSettings for group '{group.Name}', name '{name}'");
					return null;
				}

				if (expSettings == null)
				{
					StringExtensions.Log($"CalculationSetsExportHandler.GetExportData: expSettings is null for group '{group.Name}', name '{name}', returning null");
					return null;
				}

				ExportBoundaryElements extractor = null;
				try
				{
					extractor = new ExportBoundaryElements(expSettings);
				}
				catch (Exception ex)
				{
					ex.Log($"CalculationSetsExportHandler.GetExportData: Exception creating ExportBoundaryElements for group '{group.Name}', name '{name}'");
					return null;
				}

				if (extractor == null)
				{
					StringExtensions.Log($"CalculationSetsExportHandler.GetExportData: extractor is null for group '{group.Name}', name '{name}', returning null");
					return null;
				}

				// The extractor is labelled with the calculation name, not the environment name.
				extractor.GroupName = name;
				HeliosExport export = null;
				try
				{
					// Combine mode merges every element of the list into a single HeliosExport.
					// For an isolated group the list holds exactly one element.
					export = extractor.Export(singleRoomList, CalculateMultipleElementsMode.Combine);
				}
				catch (Exception ex)
				{
					ex.Log($"CalculationSetsExportHandler.GetExportData: Exception during Export for group '{group.Name}', name '{name}'");
					return null;
				}

				if (export == null)
				{
					StringExtensions.Log($"CalculationSetsExportHandler.GetExportData: Export returned null for group '{group.Name}', name '{name}'");
				}
				return export;
			}
			catch (Exception ex)
			{
				ex.Log($"CalculationSetsExportHandler.GetExportData: Unexpected exception for group '{group?.Name}', name '{name}'");
				return null;
			}
		}
	}
}
