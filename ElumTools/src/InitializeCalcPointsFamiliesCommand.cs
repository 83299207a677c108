using System;
using System.Linq;
using System.Windows.Forms;

using Autodesk.Revit;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Analysis;
using Autodesk.Revit.UI;

using Autodesk.Revit.DB.ExtensibleStorage;

using Valrefen.Core;
using Valrefen.Core.CalcPoints;

using Valrefen.Licensing;

using Valrefen.Revit;
using System.IO;
using RevitApplication = global::Autodesk.Revit.ApplicationServices.Application;

namespace ElumTools
{
	/// <summary>
	/// Command to quickly run a test of an operation.
	/// </summary>
	[global::Autodesk.Revit.Attributes.Transaction(global::Autodesk.Revit.Attributes.TransactionMode.Manual)]
	[global::System.Runtime.Versioning.SupportedOSPlatform("windows")]
	public class InitializeCalcPointsFamiliesCommand
		: ElumToolsTestCommand
	{
		/// <summary>
		/// Upgrades the calculation-points family pair first, then the results family pair. A
		/// cancel or failure on the first pair stops the command before the second pair's dialogs
		/// are shown.
		/// </summary>
		public override Result Execute()
		{
			if (UIApp is null)
				return Result.Failed;

			if (!AddParametersToFamily(CalcPointsFamilyKind.CalcPointsCalculationPointsFamily, CalcPointsFamilyKind.HiddenCalcPointsCalculationPointsFamily))
				return Result.Cancelled;

			if (!AddParametersToFamily(CalcPointsFamilyKind.CalcPointsResultsFamily, CalcPointsFamilyKind.HiddenCalcPointsResultsFamily))
				return Result.Cancelled;

			return Result.Succeeded;
		}

		/// <summary>
		/// Returns false when either dialog is cancelled or the upgrade fails. The caller turns
		/// that into Cancelled, so a failure is reported the same way as a user cancel.
		/// </summary>
		private bool AddParametersToFamily(CalcPointsFamilyKind openKind, CalcPointsFamilyKind saveKind)
		{
			MessageBox.Show("The title of the open/save dialogs" +
				Environment.NewLine + "will tell you which family to select.");

			string? openFile;
			using (OpenFileDialog openFileDialog = new OpenFileDialog())
			{
				// The enum name is the only cue that tells the user which family file to pick, as
				// the preceding message box explains.
				openFileDialog.Title = openKind.ToString();
				openFileDialog.Filter = "Revit Family (*.rfa)|*.rfa";
				if (openFileDialog.ShowDialog() == DialogResult.OK)
				{
					openFile = openFileDialog.FileName;
				}
				else
				{
					return false;
				}
			}

			string? saveFile;
			using (SaveFileDialog saveFileDialog = new SaveFileDialog())
			{
				saveFileDialog.Title = saveKind.ToString();
				saveFileDialog.Filter = "Revit Family (*.rfa)|*.rfa";
				if (saveFileDialog.ShowDialog() == DialogResult.OK)
				{
					saveFile = saveFileDialog.FileName;
				}
				else
				{
					return false;
				}
			}

			// The save target may not exist yet. Setting Attributes on a FileInfo for a missing
			// file throws FileNotFoundException, so the flag is only touched for an existing file.
			FileInfo f = new FileInfo(saveFile);
			// Clears only the read-only flag so the SaveAs overwrite below is not refused. All
			// other attributes are kept.
			if (f.Exists)
				f.Attributes = f.Attributes.SetEnumFlag(FileAttributes.ReadOnly, false);

			var success = AddParametersToParentCalcPointsFamily(
				openFile,
				saveFile,
				saveKind);

			if (success)
				MessageBox.Show("¡¡¡ SUCCESS !!!" +
					Environment.NewLine +
					Environment.NewLine +
					saveKind.ToString() + Environment.NewLine +
					"Opened:  " + Path.GetFileName(openFile) +
				   Environment.NewLine +
				   "Saved:   " + Path.GetFileName(saveFile) +
					Environment.NewLine +
					Environment.NewLine +
					"The family has been updated and saved.  " +
					Environment.NewLine +
					"The family document must be closed manually.");
			else
			{
				MessageBox.Show("¡¡¡ FAILED !!!" +
				   Environment.NewLine +
					Environment.NewLine +
					saveKind.ToString() + Environment.NewLine +
						Path.GetFileName(openFile) +
					Environment.NewLine +
						Path.GetFileName(saveFile));
			}

			return success;
		}

		/// <summary>
		/// Adds the calc points shared parameters to the parent family and its 
		/// nested families, associates the nested results parameters and saves 
		/// the family.
		/// </summary>
		/// <param name="openFilePath"></param>
		/// <param name="saveFilePath"></param>
		/// <returns></returns>
		private bool AddParametersToParentCalcPointsFamily(
			string openFilePath,
			string saveFilePath,
			CalcPointsFamilyKind kind)
		{
			// The parent document is activated and left open. Nothing here closes it, which is why
			// the success message tells the user to close it by hand.
			var parentFamilyDoc = UIApp!.OpenAndActivateDocument(openFilePath).Document;

			// The parent gets its parameters before any nested family is edited. Later association
			// steps look up parent parameters by name and need them to exist.
			if (!AddSharedParametersToCalcPointsFamily(kind, parentFamilyDoc))
				return false;

			// Each nested kind is edited, extended and reloaded into the parent one at a time. The
			// first failure abandons the rest, leaving the parent open, modified and unsaved.
			if (!AddSharedParametersToNestedCalcPointsFamily(
				CalcPointsFamilyKind.CalculationPointsCountFamily,
				parentFamilyDoc))
				return false;

			if (!AddSharedParametersToNestedCalcPointsFamily(
				CalcPointsFamilyKind.CalcPointsMinimumResultsFamily,
				parentFamilyDoc))
				return false;

			if (!AddSharedParametersToNestedCalcPointsFamily(
				CalcPointsFamilyKind.CalcPointsAverageResultsFamily,
				parentFamilyDoc))
				return false;

			if (!AddSharedParametersToNestedCalcPointsFamily(
				CalcPointsFamilyKind.CalcPointsMaximumResultsFamily,
				parentFamilyDoc))
				return false;

			if (!AddSharedParametersToNestedCalcPointsFamily(
				CalcPointsFamilyKind.CalcPointsUniformityResultsFamily,
				parentFamilyDoc))
				return false;

			if (!AddSharedParametersToNestedCalcPointsFamily(
				CalcPointsFamilyKind.MergeMinimumResultsFamily,
				parentFamilyDoc))
				return false;

			if (!AddSharedParametersToNestedCalcPointsFamily(
				CalcPointsFamilyKind.MergeAverageResultsFamily,
				parentFamilyDoc))
				return false;

			if (!AddSharedParametersToNestedCalcPointsFamily(
				CalcPointsFamilyKind.MergeMaximumResultsFamily,
				parentFamilyDoc))
				return false;

			// A failed association stops here, before the version is stamped and the family saved.
			if (!AssociateNestedResultsParameters(parentFamilyDoc))
				return false;

			// Update the version parameter.
			RevitTransactionWrapper.InvokeTransaction(
				parentFamilyDoc,
				() => UpdateVersionParameter(parentFamilyDoc),
				"Update Version Parameter");

			// Save under the chosen path with overwrite on. The opened file itself is left
			// unchanged unless the same path was picked.
			parentFamilyDoc!.SaveAs(
					saveFilePath,
					new SaveAsOptions { OverwriteExistingFile = true });

			return true;
		}

		/// <summary>
		/// Adds the <paramref name="kind"/> shared parameters to the nested 
		/// "<paramref name="kind"/>.rfa" calc points family.
		/// </summary>
		/// <param name="kind"></param>
		/// <param name="parentFamilyDoc"></param>
		/// <returns></returns>
		/// <remarks>
		/// This function edits the nested "<paramref name="kind"/>.rfa" family to add the 
		/// shared parameters and then loads the family back into the parent family 
		/// over-writing the familiy that was previously loaded into the parent.
		/// </remarks>
		private bool AddSharedParametersToNestedCalcPointsFamily(
			CalcPointsFamilyKind kind,
			Document parentFamilyDoc)
		{
			// The returned symbol's Family is what EditFamily needs to open the nested definition
			// as its own document.
			var nestedFamilyInstance = parentFamilyDoc.GetOrLoadCalcPointsSymbol(kind);

			var nestedFamilyDoc = parentFamilyDoc.EditFamily(nestedFamilyInstance.Family);
			if (!AddSharedParametersToCalcPointsFamily(kind, nestedFamilyDoc))
				return false;

			if (parentFamilyDoc is not null)
			{
				// Reloading pushes the edited definition back into the parent over the old one.
				// The load options decide how the conflict is resolved.
				nestedFamilyDoc.LoadFamily(parentFamilyDoc, new UpgradeCalcPointsFamilyLoadOptions());
			}

			// Closes without saving. The changes now live only in the copy loaded into the parent.
			nestedFamilyDoc.Close(false);

			return true;
		}

		/// <summary>
		/// Adds the <paramref name="kind"/> shared parameters to the calc 
		/// points family document.
		/// </summary>
		/// <param name="kind"></param>
		/// <returns></returns>
		private bool AddSharedParametersToCalcPointsFamily(
			CalcPointsFamilyKind kind,
			Document calcPointsDoc)
		{
			try
			{
				using var spManager = new SharedParameterManager(calcPointsDoc);
				var extraParamManager = new SharedParametersEnhancer(calcPointsDoc, spManager);
				var extraParamHandler = new FamilyExtraSharedParameterUploader(extraParamManager);
				var success = RevitTransactionWrapper.InvokeTransaction(
					calcPointsDoc,
					() => extraParamHandler.AddCalcPointsFamilyParameters(calcPointsDoc, kind),
					"Add calc points family shared parameters.",
					"Could not add shared parameters to calc points family document.");
				return success;
			}
			catch (Exception ex)
			{
				ex.Log($"Could not add shared parameters to family:  {kind}");
				return false;
			}
		}

		private bool AddNestedFormulas(
			Document parentFamily,
			FamilyInstance nestedInstance)
		{
			// The nested family is edited as a separate document and always closed in finally,
			// even when the transaction fails or throws.
			var nestedFamily = parentFamily.EditFamily(nestedInstance.Symbol.Family);
			try
			{
				var success = RevitTransactionWrapper.InvokeTransaction(
					nestedFamily,
					() => AddNestedFormulas(parentFamily, nestedFamily, nestedInstance),
					"Add family formulas",
					"Could not add family formulas.");

				// Reloads only on success, so a half-updated nested family never replaces the
				// parent's copy.
				if (success)
					nestedFamily.LoadFamily(parentFamily, new UpgradeCalcPointsFamilyLoadOptions());
				return success;
			}
			finally
			{
				nestedFamily?.Close(false);
			}
		}

		private bool AddNestedFormulas(
			Document parentDocument,
			Document nestedDocument,
			FamilyInstance nestedInstance)
		{
			var values = Enum.GetValues(typeof(StatisticType)).Cast<StatisticType>();
			foreach (var value in values)
			{
				// Only non-ratio statistics are linked here. Ratio statistics are skipped.
				if (!isNonRatioStatisticType(value))
					continue;

				if (!AssociateStatisticParameter(parentDocument, nestedInstance, value))
					return false;
			}

			// Links the parent's "Name" parameter to the nested "NameNested" parameter. The result
			// of that association is not checked.
			var p1 = parentDocument.FamilyManager.get_Parameter(CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter("Name").ResourceDescription().ToAscii());
			var p2 = nestedInstance.SharedParameter(CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter("NameNested"), false);
			AssoicateParameters(parentDocument, nestedInstance.Document, p1, p2);

			return true;
		}

		/// <summary>
		/// Works through the calc point calculation status parameters assocating those 
		/// parameters of <paramref name="nestedInstance"/> with corresponding parameters 
		/// of <paramref name="parentFamily"/>.
		/// </summary>
		/// <param name="parentFamily"></param>
		/// <param name="nestedInstance"></param>
		/// <returns></returns>
		private bool AssoicateCalculationStatusFormulas(Document parentFamily, FamilyInstance nestedInstance)
		{
			var mode = CalcPointsFamilyParameterManager.ModeStringToEnum(nestedInstance.SharedParameter(SharedParameter.CalcPointsCalculationMode, false).AsString());

			var metric = CalcPointsFamilyParameterManager.MetricStringToEnum(nestedInstance.SharedParameter(SharedParameter.CalcPointsMetric, false).AsString());

			// Enabled, Calculated and Updated are each linked in turn. The first failure stops the
			// loop.
			var parameterTypes = Enum.GetValues(typeof(CalculationStatusParameter));
			foreach (CalculationStatusParameter parameterType in parameterTypes)
			{
				if (!AssociateCalculationStatusFormula(
					parentFamily, nestedInstance, mode, metric, parameterType))
					return false;
			}

			return true;
		}

		private bool AssociateCalculationStatusFormula(
			Document parentFamily,
			FamilyInstance nestedInstance,
			CalculationMode mode,
			Metric metric,
			CalculationStatusParameter parameterType)
		{
			var manager = parentFamily.FamilyManager;
			// First() throws if the instance has no parameter with this exact name.
			var instanceParameter = nestedInstance.GetParameters(parameterType.ToString()).First();
			var parentParamName = CalcPointsFamilyParameterManager
				.GetCalcPointsSharedParameter(mode, metric, parameterType.ToString())
				.ResourceDescription().ToAscii();
			var parentParameter = manager.get_Parameter(parentParamName);

			// The parent status flag is reset to 0, that is No, before it is linked. Non Yes/No
			// parameters are left untouched.
			SetYesNoFamilyParameterValue(parentFamily, parentParameter, 0);
			return AssoicateParameters(parentFamily, nestedInstance.Document, parentParameter, instanceParameter);
		}

		private bool AssociateStatisticParameter(
			Document parentDocument,
			FamilyInstance nestedInstance,
			StatisticType statistic)
		{
			var manager = parentDocument.FamilyManager;
			var metric = CalcPointsFamilyParameterManager.MetricStringToEnum(nestedInstance.SharedParameter(SharedParameter.CalcPointsMetric, false).AsString());
			var mode = CalcPointsFamilyParameterManager.ModeStringToEnum(nestedInstance.SharedParameter(SharedParameter.CalcPointsCalculationMode, false).AsString());
			var instanceParameter = nestedInstance.SharedParameter(GetResultsParameter(metric, statistic), false);
			var parentParamName = CalcPointsFamilyParameterManager
				.GetCalcPointsSharedParameter(mode, metric, statistic.ToString())
				.ResourceDescription().ToAscii();
			var parentParameter = manager.get_Parameter(parentParamName);

			var result = AssoicateParameters(parentDocument, nestedInstance.Document, parentParameter, instanceParameter);

			return result;
		}

		private bool AssoicateParameters(Document parentFamily, Document nestedFamily, FamilyParameter parentParameter, Parameter nestedParameter)
		{
			var nestedManager = nestedFamily.FamilyManager;
			// The transaction is opened on the parent document, while the association call goes
			// through the nested document's FamilyManager.
			return RevitTransactionWrapper.InvokeTransaction(
						parentFamily,
						() => nestedManager.AssociateElementParameterToFamilyParameter(
								nestedParameter,
								parentParameter),
							"Adding parameter formulas",
							string.Format(
									"Could not associated {0} with {1}",
								   parentParameter,
								 nestedParameter));
		}

		private bool AssociateNestedResultsParameters(Document parentFamily)
		{
			using (var collector = new FilteredElementCollector(parentFamily))
			{
				collector.OfClass(typeof(FamilyInstance));
				collector.OfCategory(BuiltInCategory.OST_GenericModel);
				// Only generic-model family instances that are recognised as calc points results
				// instances are processed. All other instances are ignored.
				foreach (FamilyInstance ele in collector.ToElements())
				{
					if (CalcPointsResultsInstance.IsInstance(ele))
					{
						if (!AddNestedFormulas(parentFamily, ele))
							return false;

						if (!AssoicateCalculationStatusFormulas(parentFamily, ele))
							return false;
					}
				}
			}

			return true;
		}

		private void UpdateVersionParameter(Document parentFamily)
		{
			var versionParameter = parentFamily.FamilyManager.get_Parameter("Version");
			// The date is formatted with the current culture, so the month abbreviation varies by
			// locale, for example "2024-Mar-05" in English.
			parentFamily.FamilyManager.Set(versionParameter, DateTime.Now.ToString("yyyy-MMM-dd"));
		}

		/// <summary>
		/// Sets a Yes/No parameter value.
		/// </summary>
		/// <param name="family">The family that <paramref name="parameter"/>
		/// belongs to (or will belong to).</param>
		/// <param name="parameter"></param>
		/// <param name="value"></param>
		/// <remarks>
		/// If the <paramref name="parameter"/> is not a Yes/No type nothing 
		/// happens; <paramref name="parameter"/>'s value will not change.
		/// </remarks>
		private void SetYesNoFamilyParameterValue(Document family, FamilyParameter parameter, int value)
		{
			// Setting a Yes/No parameter to 0 or 1 is only valid for that data type, so other
			// types are skipped silently.
			if (parameter.Definition.GetDataType() == SpecTypeId.Boolean.YesNo)
			{
				RevitTransactionWrapper.InvokeTransaction(
					family,
					() => family.FamilyManager.Set(parameter, value),
					"Set parameter value.");
			}
		}

		private enum CalculationStatusParameter
		{
			Enabled,
			Calculated,
			Updated
		}

		/// <summary>
		/// Gets the corresponding shared parameter given a resuults metric, statistic 
		/// pair.
		/// </summary>
		/// <param name="metric"></param>
		/// <param name="statistic"></param>
		/// <returns></returns>
		private static SharedParameter GetResultsParameter(Metric metric, StatisticType statistic)
		{
			switch (statistic)
			{
				case StatisticType.Minimum:
				case StatisticType.Average:
				case StatisticType.Maximum:
				case StatisticType.StandardDeviation:
					return CalcPointsFamilyParameterManager.GetCalcPointsSharedParameter(
						metric, statistic.ToString());
				default:
					// Statistics without a results parameter return the SharedParameter value 0.
					// Callers only reach this for non-ratio types, all of which are handled by the
					// cases above.
					return 0;
			}
		}

		/// <summary>
		/// Returns true if the <paramref name="type"/> is a statistic that is 
		/// displayed as a non-ratio value.
		/// </summary>
		/// <param name="type"></param>
		/// <returns></returns>
		private bool isNonRatioStatisticType(StatisticType type)
		{
			switch (type)
			{
				case StatisticType.Minimum:
				case StatisticType.Average:
				case StatisticType.Maximum:
				case StatisticType.StandardDeviation:
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// Returns true if the <paramref name="type"/> is a statistic that is 
		/// displayed as a ratio value.
		/// </summary>
		/// <param name="type"></param>
		/// <returns></returns>
		private bool isRatioStatisticType(StatisticType type)
		{
			switch (type)
			{
				case StatisticType.MinimumToAverageRatio:
				case StatisticType.MinimumToMaximumRatio:
				case StatisticType.MaximumToMinimumRatio:
				case StatisticType.CoefficientOfVariation:
					return true;
				default:
					return false;
			}
		}
	}
}
