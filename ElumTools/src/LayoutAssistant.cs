/*
 * Runs an interactive luminaire layout job in Revit: a selection form collects boundary rooms or
 * spaces, calc points, one sample luminaire, masks and an optional ceiling grid or rotation, and
 * it is reopened after each pick until the user confirms or cancels. On confirmation, Launch
 * exports the scene to a Helios environment, builds layout info and a RegionLayout, writes both as
 * a JSON job file beside the environment and opens the calculation viewer. The selections live in
 * instance fields that the form reads and the pick handlers overwrite. Export deletes existing
 * layout luminaires inside a transaction group that is always rolled back, so the model is left
 * unchanged.
 */
using System;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Photometry;
using Valrefen.Core.Serialization;
using Valrefen.Helios;
using Valrefen.Revit;
using Valrefen.UI;
using Autodesk.Revit.DB.Electrical;
using Autodesk.Revit.DB.Architecture;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.Versioning;
using TaskDialog = Autodesk.Revit.UI.TaskDialog;
using TaskDialogResult = Autodesk.Revit.UI.TaskDialogResult;


namespace ElumTools
{
    /// <summary>
    /// Holds one session's selections; each instance is built per run with the document, links,
    /// phase and settings it exports against.
    /// </summary>
    [SupportedOSPlatform("windows")]
	public class LayoutAssistant
	{
		/// <summary>
		/// Elements picked as masks; their footprints are excluded from placement, and matching
		/// luminaires are spared from the temporary deletion.
		/// </summary>
		List<Autodesk.Revit.DB.Element> MaskElements = new List<Autodesk.Revit.DB.Element>();
		List<BoundaryElement> MaskRegions = new List<Valrefen.Revit.BoundaryElement>();
		/// <summary>
		/// Last result of the selection form; Launch proceeds only when it ends as OK.
		/// </summary>
		DialogResult FormResult;

		List<BoundaryElement> BoundaryElements;
		List<CalcPointsDefinitionInstance> CalcPointInstances;
		LuminaireFamilyInstance LayoutLuminaire;
		List<LuminaireFamilyInstance> ExistingLayoutLuminaires = new List<LuminaireFamilyInstance>();
		List<LuminaireFamilyInstance> ExistingOtherLuminaires = new List<LuminaireFamilyInstance>();

		/// <summary>
		/// Three or more picked grid points after ValidateCeilingGrid; points 0→1 and 1→2 give the
		/// two grid spacings. It is cleared whenever Rotation is picked.
		/// </summary>
		List<Valrefen.Core.Vector3> CeilingGrid;
		/// <summary>
		/// Two picked points whose direction sets the grid angle; used only when no ceiling grid is
		/// set.
		/// </summary>
		List<Valrefen.Core.Vector3> Rotation;

		Autodesk.Revit.DB.Document Doc;
		UIDocument UIDoc;
		List<LinkedDocumentInfo> Links;
		Phase Phase;
		CalculationSettings Settings;

		public LayoutAssistant(Autodesk.Revit.DB.Document doc, UIDocument uidoc, List<LinkedDocumentInfo> links, Phase phase, CalculationSettings settings)
		{
			Doc = doc;
			UIDoc = uidoc;
			Links = links;
			Phase = phase;
			Settings = settings;
		}

		/// <summary>
		/// Returns true only when the form ends with OK, calc points exist, the environment exports
		/// and the viewer opens; any earlier failure returns false.
		/// </summary>
		public bool Launch()
		{
			LaunchForm();
			if (FormResult == DialogResult.OK)
			{
				if (!ValidateAllCalcPoints())
				{
					using (var task = new TaskDialog(string.Format("{0} Layout Assistant", ApplicationData.ProductFullName)))
					{
						task.MainInstruction = "At least one room/space must have calc points enabled to use Layout Assitant.";
						task.MainContent = "The calculation will be canceled.";
						task.Show();
					}
					return false;
				}
				// The calc point definitions are passed as explicitly included elements so they
				// are exported even outside the boundaries.
				var export = ExtractEnvironment(Doc.GetElements(CalcPointInstances.Select(x => x.CalcPointsDefinition.Id)));
				if (export == null) return false;
				var layoutInfo = CreateInfo(export);
				var layout = CreateLayout();
				var criteria = new LuminaireLayoutAssistantCriteria(Doc.ActiveView.GetCalcPointsMetric());

				var assistant = new LuminaireLayoutAssistant(layoutInfo, criteria, layout);
				var serializer = new ValrefenDataContractSerializer<LuminaireLayoutAssistant>();
				serializer.SerializationMode = Mode.JsonDotNetJson;
				// The job file is written beside the environment file, with the same name and the
				// extension ".layoutassistant", as JSON.
				serializer.SaveFile(AssemblyData.AssemblyVersion, assistant, System.IO.Path.ChangeExtension(export.EnvironmentFilePath, ".layoutassistant"), null);
				return HeliosExport.OpenCalculationViewerNewCalculation(export, true);
			}
			return false;
		}

		/// <summary>
		/// Gathers what the layout job needs besides geometry. Element references are stored as
		/// unique id strings so they can be resolved again in the model.
		/// </summary>
		LuminaireLayoutAssistantInfo CreateInfo(HeliosExport export)
		{
			// Create common info
			var helios = export.EnvironmentFilePath;
			// ExtractEnvironment exports the layout luminaire before any other entity is added, so
			// entity 0 is read as its photometry file.
			var luminaire = export.World.Entities[0].FileName;
			var luminaireUniqueId = LayoutLuminaire.Instance.UniqueId;
			// Input watts are summed over all light sources; two sources of 20 W give 40 W per
			// luminaire.
			var inputWattsPerLuminaire = LayoutLuminaire.LuminaireDefinition.Sources.Sum(s => s.Definition.InputWatts);
			var luminaireColors = LayoutLuminaire.LuminaireDefinition.Sources.Select(s => s.Definition.CalculateSourceColor(Settings.Luminaires.EnableColorFilters, Settings.Luminaires.EnableColorTemperature)).ToList();
			var layoutLuminaireDefinition = new LuminaireLayoutAssistantLuminaireDefinition(inputWattsPerLuminaire, luminaireColors, true);

			var calcPointIds = new HashSet<string>(CalcPointInstances.Select(d => d.CalcPointsDefinition.Id));
			var dataDictionary = new Dictionary<string, string>();
			dataDictionary["BoundaryElementIds"] = string.Join(",", BoundaryElements.Select(x => x.Element.Element.UniqueId));
			dataDictionary["PhaseId"] = Phase.UniqueId;
			dataDictionary["MaskElementIds"] = string.Join(",", MaskElements.Select(x => x.UniqueId));

			// An octree is needed when other light emitters are present: another luminaire entity
			// after the first, daylight, or a material with luminance above zero that is not a
			// luminaire's own luminous surface. The non-short-circuit | evaluates all three terms.
			var needsOctree = export.World.Entities.Skip(1).Any(x => x.IsLuminaire) | export.Daylighting.DaylightEnabled | export.ExportMaterials.Values.Any(x => x.Luminance > 0 && !x.LuminaireLuminous);
			return new LuminaireLayoutAssistantInfo(helios, luminaire, luminaireUniqueId, layoutLuminaireDefinition, calcPointIds, dataDictionary, needsOctree);
		}

		/// <summary>
		/// Builds the placement problem: the flattened boundary region, an exclusion mask, the
		/// luminaire footprint and a rectangular grid pattern.
		/// </summary>
		RegionLayout CreateLayout()
		{
			var boundary = GetCompositeRegion();

			var exclusion = GetExclusionMask(boundary);

			// The luminaire geometry is taken with its orientation removed, so the footprint is
			// unrotated and layoutRotation supplies the angle.
			var surfaces = GeometryParser.CreateSurfacesFromElement(LayoutLuminaire.Instance, GetOrientationTransform().ToTransform(), true, false, true, false);
			var luminaire = Surface3.Flatten(surfaces.Surfaces);

			// Create RectangularLayout
			var position = LayoutLuminaire.Instance.GetTransform().ToTransform3().Translation;
			var isCeilingGrid = CeilingGrid != null;
			var shiftAlternate = false;
			// Spacing comes from the grid points; for (0,0), (2,0), (2,4) the spacing is (2, 4).
			// Without a grid it stays null.
			var spacing = CeilingGrid == null ? null : new Vector2((CeilingGrid[1] - CeilingGrid[0]).Magnitude(), (CeilingGrid[2] - CeilingGrid[1]).Magnitude());
			// The grid is anchored at the first grid point, or otherwise at the first node of the
			// boundary's largest surface.
			var alignment = CeilingGrid?[0].ToVector2() ?? boundary.LargestSurface.Boundary.Nodes.FirstOrDefault()?.ToVector2();
			// The direction vector is taken from the grid's first edge, else from the rotation
			// points, else it is null.
			var ceilingRotation = CeilingGrid == null ? Rotation == null ? null : Rotation[1] - Rotation[0] : CeilingGrid[1] - CeilingGrid[0];
			// Atan2 of the direction gives the grid angle; a direction of (1, 1) yields 45
			// degrees, and no direction yields 0.
			double gridRotation = ceilingRotation == null ? 0 : Math.Atan2(ceilingRotation.Y, ceilingRotation.X).ToDegrees();
			double layoutRotation = LayoutLuminaire.Orient.ToDegrees();

			var rectLayout = new RectangularLayout(Vector2.Origin, Vector2.Origin, isCeilingGrid, shiftAlternate, spacing, Vector2.Origin, alignment, false, false, 0, CriterionMode.MaximumInclusive, null);
			var regionLayout = new RegionLayout(boundary, luminaire, position, layoutRotation, exclusion, null, rectLayout, 0, 0, gridRotation, null, StaggerSpacing.None, RegionLayoutCalculationDepth.High);
			return regionLayout;
		}

		/// <summary>
		/// Shows the modal selection form. Any result other than OK or Cancel means a pick button
		/// was pressed: the matching pick runs in the model and the form is reopened by recursion
		/// with the updated fields.
		/// </summary>
		void LaunchForm()
		{
			var helpTopicProvider = ApplicationData.GetHelpTopicProvider(ElumToolsHelpId.LayoutAssistant);
			var settings = ApplicationData.GetSettingsProviderInfo(ElumToolsSettingsType.FalseColor);
			using (var form = new LayoutAssistantSelectionForm(Doc, BoundaryElements, CalcPointInstances, LayoutLuminaire, MaskElements, MaskRegions, CeilingGrid, Rotation, ProjectUnits.Length(Doc), helpTopicProvider, settings))
			{
				FormResult = form.ShowDialog();
				switch (FormResult)
				{
					case DialogResult.OK:
						// Before host validation, existing luminaires inside the boundaries are
						// sorted into those of the chosen type and all others; the others become
						// exclusions in GetExclusionMask.
						Doc.FindExistingLuminaires(BoundaryElements, Phase, null, LayoutLuminaire.Symbol, ExistingLayoutLuminaires, ExistingOtherLuminaires);
						// A rejected host reopens the form so a different luminaire can be chosen.
						if (!this.ValidateLuminaireHost())
						{
							LaunchForm();
						}
						break;
					case DialogResult.Cancel:
						FormResult = DialogResult.Cancel;
						break;
					default:
						var mode = form.Mode ?? "";
						// Mode holds the name of the pressed button, and each branch compares
						// against one button name.
						if (mode == (form.btnSelectBoundary.Name ?? ""))
						{
							BoundaryElements = new[] { UIDoc.SelectBoundaryElement() }.WhereNotNullValrefen().ToList();
							// Picking boundaries replaces the calc points with those attached to
							// the new boundaries, without alerts.
							CalcPointInstances = ValidateCalcPoints(UIDoc, GetAssociatedCalcPointsInstances(BoundaryElements), false)?.ToList();
						}
						else if (mode == (form.btnSelectBoundaries.Name ?? ""))
						{
							BoundaryElements = UIDoc.SelectBoundaryElements().EmptyIfNullValrefen().ToList();
							CalcPointInstances = ValidateCalcPoints(UIDoc, GetAssociatedCalcPointsInstances(BoundaryElements), false)?.ToList();
						}
						else if (mode == (form.btnSelectLuminaire.Name ?? ""))
						{
							LayoutLuminaire = UIDoc.SelectLuminaireInstance();
							ValidateLuminaire();
						}
						else if (mode == (form.btnSelectMaskElements.Name ?? ""))
						{
							var maskElements = UIDoc.SelectElements().EmptyIfNullValrefen();
							// Mask picks accumulate over repeated selections instead of replacing
							// earlier ones.
							MaskElements.AddValrefen(maskElements);
						}
						else if (mode == (form.btnSelectMaskRegions.Name ?? ""))
						{
							var filledRegions = UIDoc.SelectFilledRegions().EmptyIfNullValrefen();
							var regions = BoundaryElement.Create(filledRegions.Select(e => new Valrefen.Revit.ElementInfo(e)), false);
							MaskRegions.AddValrefen(regions);
						}
						else if (mode == (form.btnSelectGrid.Name ?? ""))
						{
							CeilingGrid = UIDoc.SelectCeilingGrid();
							// Grid and rotation exclude each other, so picking one clears the
							// other.
							Rotation = null;
							ValidateCeilingGrid();
						}
						else if (mode == (form.btnRotation.Name ?? ""))
						{
							Rotation = UIDoc.SelectRotationAngle();
							CeilingGrid = null;
							ValidateRotation();
						}
						else if (mode == (form.btnSelectSingleCalcPointsGrid.Name ?? ""))
						{
							var calcPointsInstance = new Autodesk.Revit.DB.Element[] { UIDoc.SelectCalcPointsElement() }.WhereNotNullValrefen();
							// Calc points picked directly replace those taken from boundaries, and
							// filtering shows alerts here.
							CalcPointInstances = ValidateCalcPoints(UIDoc, ElumToolsCommandCache.GetCalcPointsDefinitionInstances(calcPointsInstance), true)?.ToList();
						}
						else if (mode == (form.btnSelectMultipleCalcPointsGrid.Name ?? ""))
						{
							var calcPointsInstance = UIDoc.SelectCalcPointsElements().EmptyIfNullValrefen().ToList();
							CalcPointInstances = ValidateCalcPoints(UIDoc, ElumToolsCommandCache.GetCalcPointsDefinitionInstances(calcPointsInstance), true)?.ToList();
						}
						LaunchForm();
						break;
				}
			}
		}

		/// <summary>
		/// Collects calc point definitions from all boundaries, dropping duplicates and nulls.
		/// </summary>
		IEnumerable<CalcPointsDefinitionInstance> GetAssociatedCalcPointsInstances(IEnumerable<BoundaryElement> boundaries)
		{
			var instances = new List<CalcPointsDefinitionInstance>();
			foreach (var instance in boundaries)
				instances.AddValrefen(instance.CalcPointsDefinitions);
			var result = instances.Distinct().WhereNotNullValrefen();
			return result;
		}

		/// <summary>
		/// Clears LayoutLuminaire when it has no valid photometric source or is in a group, after
		/// telling the user why; the form then shows no luminaire.
		/// </summary>
		void ValidateLuminaire()
		{
			if (LayoutLuminaire != null)
			{
				if (!LayoutLuminaire.ContainsAtLeastOneValidPhotometricLightSource)
				{
					using (var task = new TaskDialog("Invalid Luminaire".LocalizeOrDefault()))
					{
						task.MainInstruction = "The selected luminaire does not have valid photometry.".LocalizeOrDefault();
						task.MainContent = "Please select a different luminaire.".LocalizeOrDefault();
						task.Show();
					}
					LayoutLuminaire = null;
				}
				else if (LayoutLuminaire.Instance.GroupId != ElementId.InvalidElementId)
				{
					using (var task = new TaskDialog("Invalid Luminaire".LocalizeOrDefault()))
					{
						task.MainInstruction = "Luminaires in groups cannot be used for Layout Assistant".LocalizeOrDefault();
						task.MainContent = "Please select a different luminaire or use the ungroup command.".LocalizeOrDefault();
						task.Show();
					}
					LayoutLuminaire = null;
				}
			}
		}

		/// <summary>
		/// A grid needs at least three distinct points, compared at single precision, since two
		/// edges are read from it; otherwise it is discarded.
		/// </summary>
		void ValidateCeilingGrid()
		{
			if (CeilingGrid != null)
			{
				var distinctCeilingGrid = CeilingGrid.Distinct(new Vector3SinglePrecisionEqualityComparer());
				if (distinctCeilingGrid.Count() < 3)
				{
					CeilingGrid = null;
				}
			}
		}

		/// <summary>
		/// A rotation needs two distinct points to define a direction; coincident points would give
		/// a zero vector.
		/// </summary>
		void ValidateRotation()
		{
			if (Rotation != null)
			{
				var distinctRotation = Rotation.Distinct(new Vector3SinglePrecisionEqualityComparer());
				if (distinctRotation.Count() < 2)
				{
					Rotation = null;
				}
			}
		}

		IEnumerable<CalcPointsDefinitionInstance> ValidateCalcPoints(UIDocument doc, IEnumerable<CalcPointsDefinitionInstance> calcPointInstances, bool showAlert)
		{
			var viewMetric = doc.ActiveView.GetCalcPointsMetric();
			// Calc points are accepted only when the view shows a metric. With none, null is
			// returned, which later makes ValidateAllCalcPoints fail.
			if (viewMetric != Metric.None)
			{
				// Only instances enabled for the active view's calculation mode and metric are
				// kept; a null input becomes empty.
				var result = calcPointInstances?.Distinct().Where(x => x.get_Enabled(doc.ActiveGraphicalView.GetCalculationMode(), viewMetric)).WhereNotNullValrefen().EmptyIfNullValrefen();
				result = CalcPointsDefinitionInstance.FilterByWorkingViewVisibility(result, showAlert);
				return result;
			}
			return null;
		}

		/// <summary>
		/// Fails when no boundary pick has happened or no calc points survived filtering.
		/// </summary>
		bool ValidateAllCalcPoints()
		{
			if (BoundaryElements == null || CalcPointInstances == null) return false;
			return CalcPointInstances.Count() > 0;
		}

		/// <summary>
		/// Returns true when the luminaire is acceptable. A luminaire already found inside the
		/// selected boundaries passes at once.
		/// </summary>
		bool ValidateLuminaireHost()
		{
			if (ExistingLayoutLuminaires.Any(x => x.Instance.Id == LayoutLuminaire.Instance.Id)) return true;

			FamilyInstanceHostInfo hostInfo = FamilyInstanceHostInfo.Create(LayoutLuminaire.Instance);

			// Face-hosted or unhosted luminaires may continue if the user chooses Continue; other
			// hosting kinds always fail, which forces reselection.
			if (hostInfo.HostingBehavior == FamilyHostingBehavior.Face || hostInfo.HostingBehavior == FamilyHostingBehavior.None)
			{
				var task = new TaskDialog("Layout Assistant -- Selection".LocalizeOrDefault());
				task.MainInstruction = "Layout Assistant works best when the selected luminaire is placed (hosted) in one of the selected rooms/spaces.".LocalizeOrDefault();
				task.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Continue".LocalizeOrDefault(), "The luminaires generated by the Layout Assistant may not be placed (hosted) correctly.".LocalizeOrDefault());
				task.AddCommandLink(TaskDialogCommandLinkId.CommandLink2, "Select a different luminaire".LocalizeOrDefault());
				task.DefaultButton = TaskDialogResult.CommandLink1;
				return task.Show() == TaskDialogResult.CommandLink1;
			}
			else
			{
				var task = new TaskDialog("Layout Assistant -- Selection".LocalizeOrDefault());
				task.MainInstruction = "Non-face-hosted luminaires must be placed (hosted) in one of the selected rooms/spaces.".LocalizeOrDefault();
				task.AddCommandLink(TaskDialogCommandLinkId.CommandLink1, "Select a different luminaire".LocalizeOrDefault());
				task.DefaultButton = TaskDialogResult.CommandLink1;
				task.Show();
				return false;
			}
		}

		/// <summary>
		/// Builds the Helios environment. Its name is "Combined" for several boundaries, else the
		/// single boundary's name, and null is returned when initialisation, boundary export or
		/// finalisation fails.
		/// </summary>
		HeliosExport ExtractEnvironment(IEnumerable<Autodesk.Revit.DB.Element> explicitlyIncludedElements)
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			var name = BoundaryElements.Count() > 1 ? "Combined".LocalizeOrDefault() : BoundaryElements[0].Name;
			var description = string.Join("; ", BoundaryElements.Select(q => q.Name));
			HeliosExportSettings settings = new HeliosExportSettings(Doc, Links, Phase, Settings, name, description, Doc.ActiveGraphicalView().GetCalculationMode(), Doc.ActiveGraphicalView().GetLightComponent());
			var export = HeliosExport.Create(settings);
			if (!export.InitializeEnvironment()) return null;

			// The layout luminaire is exported on its own first, with its orientation removed as
			// in CreateLayout.
			HeliosEntity entity = export.ExportElement(LayoutLuminaire.Instance, GetOrientationTransform().ToTransform());
			// The sample entity is enabled only when it is both one of the existing layout
			// luminaires and a mask element, the one case where it survives the deletion below.
			entity.Enabled = ExistingLayoutLuminaires.Select(x => x.Instance.UniqueId).Contains(LayoutLuminaire.Instance.UniqueId) && MaskElements.Select(x => x.UniqueId).Contains(LayoutLuminaire.Instance.UniqueId);

			var operation = "Temporary Luminaire Deletion";
			// Existing layout luminaires are deleted inside a transaction group so the export does
			// not see them. The finally block rolls the group back on success, early return or
			// exception, restoring them.
			using (var t = new TransactionGroup(Doc, operation))
			{
				try
				{
					if (t.Start() == TransactionStatus.Started)
					{
						// Invalidation is suppressed only around the deletion, so the temporary
						// change does not invalidate calculations.
						CalculationManager.SuppressInvalidation = true;
						RevitTransactionWrapper.InvokeTransaction(Doc, () => DeleteExistingLuminaires(ExistingLayoutLuminaires, MaskElements), "Delete existing luminaires for layout assistant.".LocalizeOrDefault(), "Could not delete existing luminaires.".LocalizeOrDefault());
						CalculationManager.SuppressInvalidation = false;

						export.SuppressNoValidLuminairesMessage = true;
						HeliosEntity boundaryEntity = export.AddEntities(BoundaryElements);
						if (explicitlyIncludedElements != null)
						{
							export.AddEntities(explicitlyIncludedElements.Select(e => new ElementInfo(e)));
						}

						if (boundaryEntity == null) return null;
					}
				}
				catch (Exception ex)
				{
					ex.Log("Could not complete transaction:  " + operation);
				}
				finally
				{
					try
					{
						t.RollBack();
					}
					catch (Exception ex)
					{
						ex.Log(ExceptionMode.Log, "Error occured while rolling back transaction:  " + operation);
					}
				}
			}

			if (!export.FinalizeEnvironment()) return null;
			System.Windows.Forms.Cursor.Current = Cursors.Default;
			return export;
		}

		/// <summary>
		/// Rotation about the vertical axis through the luminaire's insertion point by the negative
		/// of its Orient angle.
		/// </summary>
		Transform3 GetOrientationTransform()
		{
			var point = LayoutLuminaire.Instance.GetTransform().ToTransform3().Translation;
			return Transform3.CreateRotation(point, Vector3.UnitZ, -LayoutLuminaire.Orient);
		}

		/// <summary>
		/// Deletes the given luminaires except those whose unique id matches a mask element.
		/// </summary>
		void DeleteExistingLuminaires(List<LuminaireFamilyInstance> luminaires, IEnumerable<Autodesk.Revit.DB.Element> excludeElements)
		{
			var ids = excludeElements.Select(x => x.UniqueId);
			var instances = luminaires.ToList();
			instances.RemoveAll(x => ids.Contains(x.Instance.UniqueId));
			Doc.SafeDelete(instances.Select(x => x.Instance.Id).ToList());
		}

		/// <summary>
		/// All boundary surfaces are flattened together into one region, so several rooms act as
		/// one layout area.
		/// </summary>
		Region3 GetCompositeRegion()
		{
			var boundaryInstanceSurfaces = BoundaryElements.SelectMany(b => b.Boundary.Surfaces);
			var boundary = Surface3.Flatten(boundaryInstanceSurfaces);

			return boundary;
		}

		/// <summary>
		/// The exclusion mask joins the footprints of other existing luminaires, mask elements and
		/// mask regions; elements that flatten to no region are skipped.
		/// </summary>
		Region3 GetExclusionMask(Region3 boundary)
		{
			var regions = new List<Region3>();
			foreach (var luminaire in ExistingOtherLuminaires)
			{
				var region = Surface3.Flatten(GeometryParser.CreateSurfacesFromElement(luminaire.Instance, null, true, false, true, false).Surfaces);
				if (region != null) regions.Add(region);
			}

			if (MaskElements != null)
			{
				foreach (var element in MaskElements)
				{
					var region = Surface3.Flatten(GeometryParser.CreateSurfacesFromElement(element, null, true, false, true, false).Surfaces);
					if (region != null) regions.Add(region);
				}
			}

			regions.AddRange(MaskRegions.Select(r => r.Boundary));

			var aggregate = Region3.Aggregate(regions);
			aggregate.RemoveInvalidOpenings();

			var compositeBuffer = aggregate.Buffer2D(0);
			compositeBuffer?.RemoveInvalidOpenings();
			// The normalised mask is clipped to the composite boundary region (their intersection)
			// before it is handed to RegionLayout, which takes it out of the boundary.
			var combined = compositeBuffer == null ? null : Region3.Merge(compositeBuffer, boundary, GeometryBooleanOperation.And);
			return combined;
		}

	}
}
