/*
 * Wraps a Revit lighting FamilySymbol and keeps two groups of values in step: the family's
 * built-in light parameters (photometric file path and cache, light loss factors, color, emit
 * shape) and shared parameters holding lamp data, derived photometric totals and emergency or
 * horticulture settings. The photometric file is parsed lazily into Photometry. That result, the
 * light loss factors and the shared parameters combine into a cached SourceDefinition, which in
 * turn feeds a cached LuminaireInstance proxy. Public update methods open a Revit transaction and
 * call their Internal counterparts. Most property setters write directly and hand
 * UpdateSourceDefinition to the Set extension as a callback; the UpdatingPhotometry flag silences
 * those callbacks during a bulk photometry refresh.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Diagnostics;
using System.Text;
using System.Runtime.Versioning;
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Core.Photometry;

namespace Valrefen.Revit
{
	/// <summary>
	/// Apart from the lazy caches _Photometry, _SourceDefinition, _LuminaireInstanceProxy and
	/// _Instances, every property reads or writes the symbol's parameters on each access. Those
	/// caches must be cleared whenever their inputs change, as UpdatePhotometryInternal and
	/// UpdateSourceDefinitionInternal do.
	/// </summary>
	[SupportedOSPlatform("windows")]
	public class LuminaireFamilySymbol
	{
		private bool SHOWDEBUG_UI = false;

		private Autodesk.Revit.DB.FamilySymbol _Symbol;
		public Autodesk.Revit.DB.FamilySymbol Symbol { get { return _Symbol; } }
		/// <summary>
		/// The cast is direct, so an element that is not a FamilySymbol throws InvalidCastException
		/// here. IsLuminaireFamilySymbol checks both the type and the lighting fixtures category
		/// without throwing.
		/// </summary>
		public LuminaireFamilySymbol(Autodesk.Revit.DB.Element element)
		{
			_Symbol = (Autodesk.Revit.DB.FamilySymbol)element;
		}

		#region Photometry, Source Definition


		private Valrefen.Core.Photometry.PhotometricFile _Photometry;

		/// <summary>
		/// Parsed once from the family's file name and the text of its photometric web cache, then
		/// reused. UpdatePhotometryInternal sets _Photometry to null to force a fresh parse after
		/// the file changes. Callers test HasParseErrors before touching Data.
		/// </summary>
		public Valrefen.Core.Photometry.PhotometricFile Photometry
		{
			get
			{
				if (_Photometry == null)
				{
					_Photometry = Valrefen.Core.Photometry.PhotometricFile.Parse(PhotometricFileName, PhotometricFileData);
				}
				return _Photometry;
			}
		}
		public void UpdatePhotometry()
		{
			// The guard flag is cleared after the transaction returns, so later
			// UpdateSourceDefinition calls on this wrapper run normally.
			RevitTransactionWrapper.InvokeTransaction(Symbol.Document, () =>
			{
				UpdatePhotometryInternal();
			}, "LuminaireFamilySymbol_UpdatePhotometry");
			UpdatingPhotometry = false;
		}

		/// <summary>
		/// Set only while UpdatePhotometryInternal writes its parameters. While it is true, both
		/// UpdateSourceDefinition and UpdateSourceDefinitionInternal do nothing.
		/// </summary>
		private bool UpdatingPhotometry = false;

		/// <summary>
		/// Copies the family's current file name and data into the shared-parameter copies and
		/// re-parses. When parsing succeeds it overwrites lamp count, lamp lumens, input watts,
		/// luminous size and ballast factor with the file's values and resets ProrationFactor to 1.
		/// Each of those setters would normally ask for a recalculation, so the definition is
		/// instead rebuilt once at the end.
		/// </summary>
		private void UpdatePhotometryInternal()
		{
			// Reset flag to avoid StackOverflow bug when updating light loss factors.
			UpdatingPhotometry = true;

			// Storing the external name and data here makes PhotometricFileChanged report false
			// until the family's file changes again.
			PhotometricFileNameInternal = PhotometricFileName;
			PhotometricFileDataInternal = PhotometricFileData;

			// Clearing the cache makes the next Photometry read parse the name and data that were
			// just copied.
			_Photometry = null;
			if (!Photometry.HasParseErrors)
			{
				LampCount = Photometry.Data.LampCount;
				LampLumens = Photometry.Data.LampLumens;
				ProrationFactor = 1;
				LuminaireInputWatts = Photometry.Data.InputWatts;
				// LuminousShapeSize maps X to length, Y to width and Z to height.
				// CalculateSourceDefinition rebuilds the vector in that same order.
				LuminousLength = Photometry.Data.LuminousShapeSize.X;
				LuminousWidth = Photometry.Data.LuminousShapeSize.Y;
				LuminousHeight = Photometry.Data.LuminousShapeSize.Z;
				BallastFactor = Photometry.Data.BallastFactor;
			}

			// Set flag to indicate that the stuff is done with updating.
			UpdatingPhotometry = false;

			// Force the source definition to recalculate.
			UpdateSourceDefinition();

		}

		#endregion Photometry

		#region Source Definition

		/// <summary>
		/// Lazily built and cached, and replaced by UpdateSourceDefinitionInternal. When the
		/// photometry has parse errors the result is null, and because a null field is recomputed,
		/// every read runs the calculation again.
		/// </summary>
		public Valrefen.Core.Photometry.SourceDefinition SourceDefinition
		{
			get
			{
				if (_SourceDefinition == null)
				{
					_SourceDefinition = CalculateSourceDefinition();
				}
				return _SourceDefinition;
			}
		}

		private Valrefen.Core.Photometry.SourceDefinition _SourceDefinition;

		/// <summary>
		/// Chooses between two constructors. When all eleven shared parameters checked by
		/// SharedParametersInitialized exist, the lamp, power, luminous size and color values
		/// stored on the symbol are passed in alongside the file data. Otherwise only the parsed
		/// data and light loss factors are used. LightLossFactors is null for a family without a
		/// light source, and that null is passed through as it is.
		/// </summary>
		private Valrefen.Core.Photometry.SourceDefinition CalculateSourceDefinition()
		{
			Valrefen.Core.Photometry.SourceDefinition sourceDefinition = null;
			if (Photometry.HasParseErrors == false)
			{
				if (SharedParametersInitialized())
				{
					sourceDefinition = new Core.Photometry.SourceDefinition(
						Photometry.Data,
						LightLossFactors,
						LampCount,
						LampLumens,
						ProrationFactor,
						LuminaireInputWatts,
						new Vector3(LuminousLength, LuminousWidth, LuminousHeight),
						Color,
						ColorFactor,
						ColorTemperature);
				}
				else
				{
					sourceDefinition = new Core.Photometry.SourceDefinition(
						Photometry.Data,
						LightLossFactors);
				}
			}

			return sourceDefinition;

		}
		/// <summary>
		/// Skipped entirely while UpdatingPhotometry is set. This stops the many setter callbacks
		/// fired during UpdatePhotometryInternal from each opening a transaction and rebuilding the
		/// definition.
		/// </summary>
		public void UpdateSourceDefinition()
		{
			if (UpdatingPhotometry == false)
			{
				RevitTransactionWrapper.InvokeTransaction(Symbol.Document, () =>
				{
					UpdateSourceDefinitionInternal();
				}, "LuminaireFamilySymbol_UpdateSourceDefinition");
			}
		}
		/// <summary>
		/// Order matters here. ValidateSharedParametersInternal runs first and fills any missing
		/// shared parameters, reading the existing or a freshly computed definition, so the
		/// recalculation can take the full-parameter branch. The derived totals are then written
		/// back, and the proxy is dropped so the next LuminaireInstanceProxy read rebuilds it from
		/// the new definition.
		/// </summary>
		private void UpdateSourceDefinitionInternal()
		{
			if (UpdatingPhotometry == false)
			{
				ValidateSharedParametersInternal();
				_SourceDefinition = CalculateSourceDefinition();
				if (SourceDefinition != null)
				{
					// These five setters have no callback, so writing the derived totals does not
					// trigger another recalculation.
					TotalLampLumens = SourceDefinition.ModifiedPhotometry.TotalLampLumens;
					LuminaireLumens = SourceDefinition.ModifiedPhotometry.LuminaireLumens;
					Efficiency = SourceDefinition.ModifiedPhotometry.Efficiency;
					LuminaireEfficacyRating = SourceDefinition.ModifiedPhotometry.LuminaireEfficacyRating;
					CieType = SourceDefinition.ModifiedPhotometry.CieType;
				}

				_LuminaireInstanceProxy = null;
			}
		}

		/// <summary>
		/// Applies every value from the photometric viewer's view model inside a single named
		/// transaction.
		/// </summary>
		public void Update(PhotometricDataViewerViewModel viewModel)
		{
			var stopwatch = Stopwatch.StartNew();
			RevitTransactionWrapper.InvokeTransaction(Symbol.Document, () =>
			{
				UpdateInternal(viewModel);
			}, "LuminaireFamilySymbol_Update");

			stopwatch.Stop();
		}
		/// <summary>
		/// Setters with a callback may request recalculation as each value lands. The explicit call
		/// at the end still runs after every value has been written, including values whose setters
		/// have no callback, such as Emergency or Notes. LightLossFactors is written through its
		/// own transaction-or-subtransaction wrapper.
		/// </summary>
		private void UpdateInternal(PhotometricDataViewerViewModel viewModel)
		{
			// Set all shared parameters
			// First specific ones
			LampCount = viewModel.LampCount;
			LampLumens = viewModel.LampLumens;
			ProrationFactor = viewModel.ProrationFactor;
			LuminaireInputWatts = viewModel.InputWatts;
			LuminousLength = viewModel.LuminousLength;
			LuminousWidth = viewModel.LuminousWidth;
			LuminousHeight = viewModel.LuminousHeight;
			LightLossFactors = viewModel.LightLossFactors;
			Emergency = viewModel.Emergency;
			EmergencyOnly = viewModel.EmergencyOnly;
			EmergencyOutputFactor = viewModel.EmergencyOutputFactor;
			EmergencyPhotometricFileName = viewModel.EmergencyPhotometricFileName;
			EmergencyPhotometricFileData = viewModel.EmergencyPhotometricFileData;
			// LuminousAreaDisplayMode has a private setter, so this is the only place in the class
			// that writes it.
			LuminousAreaDisplayMode = viewModel.LuminousAreaDisplayMode;
			Color = viewModel.Color;
			ColorFactorOverride = viewModel.ColorFactorOverride;
			ColorFactor = viewModel.ColorFactor;
			ColorTemperature = viewModel.ColorTemperature;
			PhotosyntheticPhotonFlux = viewModel.PhotosyntheticPhotonFlux;
			PhotosyntheticPhotonFluxFactor = viewModel.PhotosyntheticPhotonFluxFactor;
			Horticulture = viewModel.Horticulture;
			HorticultureOnly = viewModel.HorticultureOnly;
			Notes = viewModel.LuminaireNotes;

			// Other shared parameter things
			UpdateSourceDefinition();
		}

		#endregion Source Definition

		/// <summary>
		/// Builds a LuminaireInstance at the identity transform from the symbol's own surface
		/// geometry. A SourceInstance is added only when a source definition exists, so a family
		/// whose photometry fails to parse still gets a geometry-only proxy. The proxy stays cached
		/// until UpdateSourceDefinitionInternal clears it.
		/// </summary>
		public Valrefen.Core.LuminaireInstance LuminaireInstanceProxy
		{
			get
			{
				if (_LuminaireInstanceProxy == null)
				{
					var surfaceGeometry = GeometryParser.CreateSurfacesFromElement(this.Symbol, null, true, false, true, false);
					LuminaireDefinition luminaireDefinition = null;
					if (SourceDefinition == null)
					{
						luminaireDefinition =
							new LuminaireDefinition(surfaceGeometry);
					}
					else
					{
						luminaireDefinition =
							new LuminaireDefinition(
								new Valrefen.Core.Photometry.SourceInstance(this.SourceDefinition),
								surfaceGeometry);
					}

					_LuminaireInstanceProxy = new LuminaireInstance(luminaireDefinition, Transform3.Identity);
				}
				return _LuminaireInstanceProxy;
			}
		}

		private Valrefen.Core.LuminaireInstance _LuminaireInstanceProxy;

		/// <summary>
		/// Returns true iff all shared parameters excluding Luminous Area parameters are present.
		/// </summary>
		private bool SharedParametersInitialized()
		{
			// Checks eleven parameters in turn and returns false at the first missing one: lamp
			// count, lamp lumens, total lamp lumens, luminaire lumens, efficiency, rated input
			// power, efficacy rating, CIE type, and the length, width and height of the luminous
			// area. These are the same parameters that the first block of
			// ValidateSharedParametersInternal fills.
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireLampCount).HasValue == false)
			{
				return false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireLampLumens).HasValue == false)
			{
				return false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireTotalLampLumens).HasValue == false)
			{
				return false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireLumens).HasValue == false)
			{
				return false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireEfficiency).HasValue == false)
			{
				return false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.RatedInputPower).HasValue == false)
			{
				return false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireEfficacyRating).HasValue == false)
			{
				return false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireCieType).HasValue == false)
			{
				return false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LengthofLuminousArea).HasValue == false)
			{
				return false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.WidthofLuminousArea).HasValue == false)
			{
				return false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.HeightofLuminousArea).HasValue == false)
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Runs the same filling and bounding as the internal version, inside a transaction of its
		/// own, for callers not already in one.
		/// </summary>
		public void ValidateSharedParameters()
		{
			RevitTransactionWrapper.InvokeTransaction(Symbol.Document, () =>
			{
				ValidateSharedParametersInternal();
			}, "LuminaireFamilySymbol_ValidateSharedParameters");
		}

		/// <summary>
		/// Only parameters whose HasValue is false are filled, so values already stored are kept.
		/// The first block needs a light source with a file that parses, and takes its values from
		/// SourceDefinition.ModifiedPhotometry. The second block applies neutral defaults (factors
		/// of 1, flags false) whether or not there is photometry.
		/// </summary>
		private void ValidateSharedParametersInternal()
		{
			// Populate the shared parameters derived from a photometry file, as needed.
			// If its a predefined element with a valid Photometric file, populate these
			// parameters from the file
			if (ContainsValidPhotometricLightSource && (Photometry.HasParseErrors == false))
			{
				if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireLampCount).HasValue == false)
				{
					LampCount = SourceDefinition.ModifiedPhotometry.LampCount;
				}
				if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireLampLumens).HasValue == false)
				{
					LampLumens = SourceDefinition.ModifiedPhotometry.LampLumens;
				}
				if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireTotalLampLumens).HasValue == false)
				{
					TotalLampLumens = SourceDefinition.ModifiedPhotometry.TotalLampLumens;
				}
				if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireLumens).HasValue == false)
				{
					LuminaireLumens = SourceDefinition.ModifiedPhotometry.LuminaireLumens;
				}
				if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireEfficiency).HasValue == false)
				{
					Efficiency = SourceDefinition.ModifiedPhotometry.Efficiency;
				}
				if (this.Symbol.SharedParameter(Revit.SharedParameter.RatedInputPower).HasValue == false)
				{
					LuminaireInputWatts = SourceDefinition.ModifiedPhotometry.InputWatts;
				}
				if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireEfficacyRating).HasValue == false)
				{
					LuminaireEfficacyRating = SourceDefinition.ModifiedPhotometry.LuminaireEfficacyRating;
				}
				if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireCieType).HasValue == false)
				{
					CieType = SourceDefinition.ModifiedPhotometry.CieType;
				}
				if (this.Symbol.SharedParameter(Revit.SharedParameter.LengthofLuminousArea).HasValue == false)
				{
					LuminousLength = SourceDefinition.ModifiedPhotometry.LuminousLength;
				}
				if (this.Symbol.SharedParameter(Revit.SharedParameter.WidthofLuminousArea).HasValue == false)
				{
					LuminousWidth = SourceDefinition.ModifiedPhotometry.LuminousWidth;
				}
				if (this.Symbol.SharedParameter(Revit.SharedParameter.HeightofLuminousArea).HasValue == false)
				{
					LuminousHeight = SourceDefinition.ModifiedPhotometry.LuminousHeight;
				}
			}



			// Populate the alternate shared parameters
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireProrationFactor).HasValue == false)
			{
				ProrationFactor = 1;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireEmergency).HasValue == false)
			{
				Emergency = false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireEmergencyOnly).HasValue == false)
			{
				EmergencyOnly = false;
			}
			// An existing value is replaced by its Bound(0, 1) result only when the two differ, so
			// an in-range value is not rewritten. A missing value becomes 1.
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireEmergencyOutputFactor).HasValue)
			{
				if (EmergencyOutputFactor != EmergencyOutputFactor.Bound(0, 1))
				{
					EmergencyOutputFactor = EmergencyOutputFactor.Bound(0, 1);
				}
			}
			else
			{
				EmergencyOutputFactor = 1;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireColorOutputFactorOverride).HasValue == false)
			{
				ColorFactorOverride = false;
			}
			// Unless the override flag is set, ColorFactor follows the emittance of the family's
			// light color, so a changed Color is picked up on the next validation. This check runs
			// whether or not the parameter existed before.
			if ((ColorFactorOverride == false) && (ColorFactor != Color.Emittance))
			{
				ColorFactor = Color.Emittance;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireUserApproved).HasValue == false)
			{
				UserApproved = false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminairePhotosyntheticPhotonFluxFactor).HasValue == false)
			{
				PhotosyntheticPhotonFluxFactor = 1;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireHorticulture).HasValue == false)
			{
				Horticulture = false;
			}
			if (this.Symbol.SharedParameter(Revit.SharedParameter.LuminaireHorticultureOnly).HasValue == false)
			{
				HorticultureOnly = false;
			}
		}

		#region Properties

		/// <summary>
		/// The setter opens its own transaction with a failure message, so it can be used outside
		/// one.
		/// </summary>
		public string SymbolName
		{
			get
			{
				return this.Symbol.Name;
			}
			set
			{
				RevitTransactionWrapper.InvokeTransaction(Symbol.Document, () =>
				{
					return this.Symbol.Name = value;
				}, "Set Luminaire Type Name", "Could not set luminaire type name");
			}
		}

		public string FamilyName
		{
			get
			{
				return this.Symbol.Family.Name;
			}
		}

		/// <summary>
		/// For a family "Downlight" with type "6in", this gives "Downlight -- 6in".
		/// </summary>
		public string CalculationName
		{
			get
			{
				return $"{FamilyName} -- {SymbolName}";
			}
		}

		/// <summary>
		/// True only for a FamilySymbol whose category is Lighting Fixtures. A null element or a
		/// null category gives false rather than throwing.
		/// </summary>
		public static bool IsLuminaireFamilySymbol(Autodesk.Revit.DB.Element element)
		{
			var symbol = element as Autodesk.Revit.DB.FamilySymbol;
			if ((symbol != null) && (symbol.Category != null) && (symbol.Category.Id.Value == (long)BuiltInCategory.OST_LightingFixtures))
			{
				return true;
			}
			return false;
		}

		private List<LuminaireFamilyInstance> _Instances;

		/// <summary>
		/// Looked up from the document once and cached for the lifetime of this wrapper. Instances
		/// placed or deleted afterwards appear only in a new wrapper.
		/// </summary>
		public IReadOnlyList<LuminaireFamilyInstance> Instances
		{
			get
			{
				if (_Instances == null)
				{
					_Instances = Symbol.Document.GetLuminaireFamilyInstances(Symbol);
				}
				return _Instances;
			}
		}

		/// <summary>
		/// Answers as text, based on the first placed instance's FBX source count. No instance or
		/// zero sources gives "Maybe", and two or more gives "Yes". Exactly one gives "Yes" when
		/// the family has no light source of its own, and "Maybe" otherwise.
		/// </summary>
		public string ContainsNestedLightSources
		{
			get
			{
				var instance = Instances.FirstOrDefault();
				if (instance != null)
				{
					switch (instance.FbxSources.Count)
					{
						case 0:
							return "Maybe";
						case 1:
							{
								if (ContainsLightSource == true)
								{
									return "Maybe";
								}
								else
								{
									return "Yes";
								}
							}
						default:
							return "Yes";
					}
				}
				else
				{
					return "Maybe";
				}
			}
		}

		/// <summary>
		/// Stored as an integer flag. Unlike most setters here, this one opens its own transaction.
		/// </summary>
		public bool UserApproved
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireUserApproved).AsInteger().ToBoolean();
			}
			set
			{
				RevitTransactionWrapper.InvokeTransaction(Symbol.Document, () =>
				{
					this.Symbol.SharedParameter(SharedParameter.LuminaireUserApproved).Set(value.ToInteger());
				}, "LuminaireFamilySymbol_UserApproved");
			}
		}

		/// <summary>
		/// Returns the photometric file name defined in the Family.  This may be
		/// different from the photometric data stored internally in the shared parameters.
		/// The shared parameters are populated from this on export / import.
		/// </summary>
		public string PhotometricFileName
		{
			get
			{
				try
				{
					// A missing parameter, an unset value, a name whose extension is not .ies, or
					// any exception while reading all give null. A non-null result is therefore
					// always a .ies name.
					var photometricWebFile = this.Symbol.get_Parameter(BuiltInParameter.FILE_PATH_PARAM);
					if (photometricWebFile == null)
					{
						return null;
					}
					if (photometricWebFile.HasValue)
					{
						var photometricWebFileName = photometricWebFile.AsString() as string;
						if (ValidPhotometricFileExtension(photometricWebFileName))
						{
							return photometricWebFileName;
						}
						else
						{
							return null;
						}
					}
					else
					{
						return null;
					}
				}
				catch (Exception)
				{
					return null;
				}
			}

		}

		private string PhotometricFileCache
		{
			get
			{
				try
				{
					// Raw text of the family's photometric web cache parameter. It is null when
					// the parameter is absent or reading it throws.
					var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_PHOTOMETRIC_WEB_CACHE);
					if (parameter == null)
					{
						return null;
					}
					else
					{
						return parameter.AsString();
					}
				}
				catch (Exception)
				{
					return null;
				}
			}
		}

		public string PhotometricFileData
		{
			get
			{
				// Returns null when there is no cache. Otherwise the cache string is turned into
				// UTF-16 bytes and decoded with the ASCII encoding before being returned.
				if (this.PhotometricFileCache == null)
				{
					return null;
				}
				else
				{
					var byteData = Encoding.Unicode.GetBytes(this.PhotometricFileCache);
					var ascii = Encoding.ASCII.GetString(byteData);
					return ascii;
				}
			}
		}

		/// <summary>
		/// Parses the file from disk and applies it to the family only when it parsed cleanly and
		/// is Type C. The parsed file is returned in every case, so the caller can report parse
		/// errors or an unsupported type.
		/// </summary>
		public PhotometricFile LoadPhotometricFile(string filepath)
		{
			var photometricFile = PhotometricFile.Parse(filepath);

			if ((photometricFile.HasParseErrors == false) && (photometricFile.Data.PhotometricType == PhotometricType.TypeC))
			{
				RevitTransactionWrapper.InvokeTransaction(Symbol.Document, () =>
				{
					LoadPhotometricFileInternal(photometricFile);
				}, "Load Photometric File", "Could not load photometric file.");
			}
			return photometricFile;
		}

		/// <summary>
		/// LM-63 files are pointed to directly. Any other format is first written out as IES text
		/// beside the source, so fixture.ldt becomes fixture.ies. If that name is already taken,
		/// PathUtilities supplies a unique one and the user is asked whether to use it. When
		/// accepted, FILE_PATH_PARAM is set and UpdatePhotometry refreshes everything. Any
		/// generated file is deleted afterwards whether or not it was accepted, while an LM-63
		/// source file is left in place.
		/// </summary>
		private void LoadPhotometricFileInternal(PhotometricFile f)
		{
			var filePath = "";

			string tempIesFilePath = null;
			string customIesFilePath = null;
			string tempIesFilePathName = null;
			// Starts true, so the file is applied without a prompt when there was no name
			// conflict, which includes every LM-63 file.
			bool useCustomIesFile = true;

			if (f.GetKind() == PhotometricFile.Kind.LM63)
			{
				filePath = f.FilePath;
			}
			else
			{
				// Make this a real, actual file.
				var fileContents = f.Data.BuildIesFile();
				var tempFilePath = Path.ChangeExtension(f.FilePath, ".ies");
				tempIesFilePath = tempFilePath;

				if (File.Exists(tempFilePath))
				{
					tempIesFilePathName = tempFilePath;
					tempFilePath = PathUtilities.GetUniqueSavePath(f.FilePath, ".ies");
					tempIesFilePath = tempFilePath;
					customIesFilePath = tempFilePath;
				}

				// File.WriteAllText overwrites an existing file. The existence check above is what
				// keeps an existing .ies file beside the source from being replaced.
				File.WriteAllText(tempFilePath, fileContents);
				filePath = tempFilePath;
			}

			if (customIesFilePath.IsNullOrEmpty() == false && tempIesFilePathName.IsNullOrEmpty() == false)
			{
				useCustomIesFile = RevitMessages.OverrideConflictingPhotometricFileNameMessage(Path.GetFileName(f.FilePath), Path.GetFileName(tempIesFilePathName), Path.GetFileName(customIesFilePath));
			}

			if (useCustomIesFile == true)
			{
				string errorMessage = string.Join
				(
					Environment.NewLine,
					"Could not complete photometric file transaction.",
					$"Photometric File:  {filePath}",
					$"Luminaire Family Symbol:  {SymbolName}"
				);

				RevitTransactionWrapper.InvokeTransaction(Symbol.Document, () =>
				{
					// Setting the family's file path here is what UpdatePhotometry then reads back
					// through PhotometricFileName and PhotometricFileData.
					return this.Symbol.get_Parameter(BuiltInParameter.FILE_PATH_PARAM).Set(filePath);
				}, "Load Photometric File", errorMessage);

				// Now that the external file has been updated, need to update a bunch of stuff.
				UpdatePhotometry();
			}

			// Delete the temp file, if it exists.
			if (tempIesFilePath.IsNullOrEmpty() == false)
			{
				// Whenever this runs, filePath equals tempIesFilePath, so only the generated .ies
				// file is removed.
				File.Delete(filePath);
			}
		}


		/// <summary>
		/// Adds a Type C requirement to ContainsValidPhotometricLightSource. The &amp;&amp;
		/// short-circuits, so Photometry is parsed only for a family with a light source, both
		/// parameters present, and a non-empty file name and data.
		/// </summary>
		public bool ContainsSupportedPhotometricLightSource
		{
			get
			{
				return ContainsValidPhotometricLightSource && Photometry.Data.PhotometricType == PhotometricType.TypeC;
			}
		}
		public bool ContainsValidPhotometricLightSource
		{
			get
			{
				return ContainsLightSource && ContainsPhotometricLightSource && ContainsValidPhotometricFile;
			}
		}
		public bool ContainsLightSource
		{
			get
			{
				// Read from the Family rather than the symbol, so all types of one family share
				// the answer. Most light parameter accessors below check it, reading 1 or false
				// and ignoring writes when it is false.
				return this.Symbol.Family.get_Parameter(BuiltInParameter.ELEM_LIGHT_SOURCE_INFO).AsInteger().ToBoolean();
			}
		}
		public bool ContainsPhotometricLightSource
		{
			get
			{
				if (ContainsLightSource == false)
				{
					return false;
				}

				// Only checks that both parameters exist, not that they hold values.
				// ContainsValidPhotometricFile checks their content.
				if (this.Symbol.get_Parameter(BuiltInParameter.FILE_PATH_PARAM) == null)
				{
					return false;
				}

				if (this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_PHOTOMETRIC_WEB_CACHE) == null)
				{
					return false;
				}

				return true;
			}
		}
		public bool ContainsValidPhotometricFile
		{
			get
			{
				if (string.IsNullOrEmpty(PhotometricFileName))
				{
					return false;
				}
				if (string.IsNullOrEmpty(PhotometricFileData))
				{
					return false;
				}

				return true;
			}
		}

		/// <summary>
		/// Case-insensitive: "Fixture.IES" passes, while "fixture.ldt" and a name with no extension
		/// fail.
		/// </summary>
		public static bool ValidPhotometricFileExtension(string fileName)
		{
			if (string.IsNullOrEmpty(fileName))
			{
				return false;
			}

			var extension = Path.GetExtension(fileName).ToLower();

			switch (extension)
			{
				case ".ies":
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// Covers three cases. A supported Type C source reports its file name, and a valid file of
		/// another photometric type reports a fixed message. Otherwise the text after the last '+'
		/// in the description is returned, so "Sphere+Uniform" gives "Uniform", and "No Source" is
		/// returned whole.
		/// </summary>
		public string LightSourceDistribution
		{
			get
			{
				if (ContainsSupportedPhotometricLightSource)
				{
					return PhotometricFileName;
				}
				else if (ContainsValidPhotometricFile)
				{
					return "Unsupported Photometric Type";
				}
				else
				{
					return Regex.Match(LightSourceDescription, @"[^\+]*$").Value.ToString();
				}
			}
		}

		public string LightSourceShape
		{
			get
			{
				// Takes the text before the first '+', so "Sphere+Uniform" gives "Sphere". A
				// description with no '+' is returned whole.
				return Regex.Match(LightSourceDescription, @"[^\+]*").Value.ToString();
			}
		}

		/// <summary>
		/// Returns the light source description parameter.  This is of the form
		/// [source_geometry_shape]+[file_or_distribution_name]
		/// </summary>
		public string LightSourceDescription
		{
			get
			{
				if (this.ContainsLightSource == true)
				{
					return this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_SOURCE_DESC).AsString();
				}
				else
				{
					return "No Source";
				}
			}
		}


		#region File name and data

		/// <summary>
		/// Returns the photometric file name defined in the FamilySymbol
		/// shared parameters.
		/// This should be the same as Photometry.FilePath.
		/// </summary>
		public string PhotometricFileNameInternal
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminairePhotometricFileName).AsString();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminairePhotometricFileName).Set(value);
			}
		}

		/// <summary>
		/// Returns the photometric file data defined in the FamilySymbol
		/// shared parameters.  This is used to recreate the photometric file.
		/// The file on disk may be removed.
		/// </summary>
		public string PhotometricFileDataInternal
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminairePhotometricFileData).AsString();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminairePhotometricFileData).Set(value);
			}
		}

		/// <summary>
		/// Seeds the internal copies from the family when either copy is empty, writing both
		/// together so name and data stay paired. Returns true only when it wrote. A family without
		/// a photometric light source returns false and writes nothing.
		/// </summary>
		public bool InitializeInternalPhotometricFileAndData()
		{
			if (ContainsPhotometricLightSource == false)
			{
				return false;
			}
			if (string.IsNullOrEmpty(PhotometricFileNameInternal) || (string.IsNullOrEmpty(PhotometricFileDataInternal)))
			{
				PhotometricFileNameInternal = PhotometricFileName;
				PhotometricFileDataInternal = PhotometricFileData;
				return true;
			}

			return false;
		}


		/// <summary>
		/// Returns true iff the external file name or data do not match what is
		/// stored internally in the shared parameters.
		/// </summary>
		public bool PhotometricFileChanged
		{
			get
			{
				// Compares the trimmed name first, then the trimmed data, both case-sensitively,
				// and a difference in either reports a change. A family without a photometric
				// source reports false whatever the stored copies hold.
				if (ContainsPhotometricLightSource == true)
				{
					// Trim spaces
					var outputName = PhotometricFileName.TrimWhiteSpaceAndControlCharacters();
					var internalName = PhotometricFileNameInternal.TrimWhiteSpaceAndControlCharacters();
					if (string.Equals(outputName, internalName, StringComparison.Ordinal) == false)
					{
						return true;
					}

					var outputData = PhotometricFileData.TrimWhiteSpaceAndControlCharacters();
					var internalData = PhotometricFileDataInternal.TrimWhiteSpaceAndControlCharacters();
					if (string.Equals(outputData, internalData, StringComparison.Ordinal) == false)
					{
						return true;
					}
				}

				return false;
			}
		}
		#endregion File name and data

		public int LampCount
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireLampCount).AsInteger();
			}
			set
			{
				// Like the other setters with a callback, this writes without opening a
				// transaction and hands UpdateSourceDefinition to the Set extension.
				// UpdatingPhotometry silences that callback during a photometry refresh.
				this.Symbol.SharedParameter(SharedParameter.LuminaireLampCount).Set(value, () =>
				{
					UpdateSourceDefinition();
				});
			}
		}

		public double LampLumens
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireLampLumens).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireLampLumens).Set(value, () =>
				{
					UpdateSourceDefinition();
				});
			}
		}
		public double ProrationFactor
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireProrationFactor).AsDouble();
			}
			set
			{
				// A read-only parameter is skipped without notice and keeps its old value.
				// LuminaireInputWatts uses the same guard.
				if (this.Symbol.SharedParameter(SharedParameter.LuminaireProrationFactor).IsReadOnly == false)
				{
					this.Symbol.SharedParameter(SharedParameter.LuminaireProrationFactor).Set(value, () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}
		/// <summary>
		/// Derived totals such as this one are written by UpdateSourceDefinitionInternal and
		/// ValidateSharedParametersInternal from ModifiedPhotometry. Their setters have no
		/// callback, so writing them does not trigger a recalculation.
		/// </summary>
		public double TotalLampLumens
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireTotalLampLumens).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireTotalLampLumens).Set(value);
			}
		}
		public double LuminaireLumens
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireLumens).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireLumens).Set(value);
			}
		}
		public double Efficiency	// 0-1
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireEfficiency).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireEfficiency).Set(value);
			}
		}
		public double LuminaireInputWatts	// Use "as double" units for SquareMeters in Core!!!
		{
			get
			{
				// The getter applies ToSquareMeters to the stored value, and the setter applies
				// ToSquareFeet before storing. A change to either side must be mirrored on the
				// other for a value to read back as it was written.
				return (this.Symbol.SharedParameter(SharedParameter.RatedInputPower).AsDouble()).ToSquareMeters();
			}
			set
			{
				if (this.Symbol.SharedParameter(SharedParameter.RatedInputPower).IsReadOnly == false)
				{
					this.Symbol.SharedParameter(SharedParameter.RatedInputPower).Set(value.ToSquareFeet(), () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}
		public double LuminaireEfficacyRating
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireEfficacyRating).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireEfficacyRating).Set(value);
			}
		}
		public IndoorCieType CieType
		{
			get
			{
				// Stored as the enum's name. Text that ParseEnumOrDefault cannot parse reads as
				// IndoorCieType.None.
				return this.Symbol.SharedParameter(SharedParameter.LuminaireCieType).AsString().ParseEnumOrDefault(IndoorCieType.None);
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireCieType).Set(value.ToString());
			}
		}

		public string Notes
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireNotes).AsString();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireNotes).Set(value);
			}
		}

		public LightLossFactors LightLossFactors
		{
			get
			{
				// Starts from the default factor list that LightLossFactors creates and replaces
				// each value with the matching built-in parameter; GetLightLossFactorValue
				// supplies 1 for unmapped types. In simple mode the stored total light loss factor
				// is then applied with WithTotalLightLossFactor. The result is null when the
				// family has no light source.
				if (ContainsLightSource == true)
				{
					// Saved parameters - TLLF - default.
					var lightLossFactors = new LightLossFactors(LightLossFactors.CreateElumToolsLightLossFactors().Select(q =>
					{
						return q.WithValue(GetLightLossFactorValue(q.Type));
					}));
					if (AdvancedLightLossFactorMethod == false)
					{
						lightLossFactors = lightLossFactors.WithTotalLightLossFactor(TotalLightLossFactor);
					}


					return lightLossFactors;


				}
				return null;
			}
			set
			{
				// Uses the NewTransactionOrSubTransaction mode, because this setter is reached
				// both from inside UpdateInternal's transaction and from outside any transaction.
				// Writes are ignored for a family without a light source.
				if (ContainsLightSource == true)
				{
					RevitTransactionWrapper.InvokeTransaction(Symbol.Document, () =>
					{
						SetLightLossFactors(value);
					},
					RevitTransactionWrapper.TransactionWrapper.NewTransactionOrSubTransaction,
					"Update light loss factors.");
				}
			}
		}

		/// <summary>
		/// The advanced flag is written first. In simple mode the total factor is stored too, while
		/// in advanced mode the stored total is left as it was. Each listed factor is then written
		/// to its built-in parameter, and factor types not in the switch are ignored. Each of these
		/// setters passes UpdateSourceDefinition as its callback.
		/// </summary>
		private void SetLightLossFactors(LightLossFactors value)
		{
			AdvancedLightLossFactorMethod = value.AdvancedMode;

			// Saved parameters - TLLF - default.
			if (value.AdvancedMode == false)
			{
				TotalLightLossFactor = value.TotalLightLossFactor.Value;
			}

			foreach (var llf in value.Factors)
			{
				switch (llf.Type)
				{
					case LightLossFactorType.TemperatureFactor:
						TemperatureFactor = llf.Value;
						break;
					case LightLossFactorType.VoltageFactor:
						VoltageFactor = llf.Value;
						break;
					case LightLossFactorType.BallastFactor:
						BallastFactor = llf.Value;
						break;
					case LightLossFactorType.LampTiltFactor:
						LampTiltFactor = llf.Value;
						break;
					case LightLossFactorType.SurfaceDirtDepreciation:
						SurfaceDirtDepreciation = llf.Value;
						break;
					case LightLossFactorType.LampLumenDepreciation:
						LampLumenDepreciation = llf.Value;
						break;
					case LightLossFactorType.LuminaireDirtDepreciation:
						LuminaireDirtDepreciation = llf.Value;
						break;
				}
			}
		}

		/// <summary>
		/// Maps each of the seven factor types to its built-in parameter. Any other type gets 1,
		/// which leaves a product of factors unchanged.
		/// </summary>
		private double GetLightLossFactorValue(LightLossFactorType factorType)
		{
			switch (factorType)
			{
				case LightLossFactorType.TemperatureFactor:
					return TemperatureFactor;
				case LightLossFactorType.VoltageFactor:
					return VoltageFactor;
				case LightLossFactorType.BallastFactor:
					return BallastFactor;
				case LightLossFactorType.LampTiltFactor:
					return LampTiltFactor;
				case LightLossFactorType.SurfaceDirtDepreciation:
					return SurfaceDirtDepreciation;
				case LightLossFactorType.LampLumenDepreciation:
					return LampLumenDepreciation;
				case LightLossFactorType.LuminaireDirtDepreciation:
					return LuminaireDirtDepreciation;
				default:
					return 1;
			}
		}

		public double TotalLightLossFactor
		{
			get
			{
				// ELEM_LIGHT_LLF holds the total. Without a light source it reads as 1 and writes
				// are dropped, the same pattern the individual factors below follow.
				if (ContainsLightSource == true)
				{
					return this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_LLF).AsDouble();
				}
				else
				{
					return 1;
				}
			}
			set
			{
				if (ContainsLightSource == true)
				{
					this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_LLF).Set(value, () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}

		public bool AdvancedLightLossFactorMethod
		{
			get
			{
				if (ContainsLightSource == true)
				{
					return this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_LLF_ADV_FLAG).AsInteger().ToBoolean();
				}
				else
				{
					return false;
				}
			}
			set
			{
				if (ContainsLightSource == true)
				{
					this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_LLF_ADV_FLAG).Set(value.ToInteger(), () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}

		public double TemperatureFactor
		{
			get
			{
				if (ContainsLightSource == true)
				{
					return this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_TEMPERATURE_FACTOR).AsDouble();
				}
				else
				{
					return 1;
				}
			}
			set
			{
				if (ContainsLightSource == true)
				{
					this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_TEMPERATURE_FACTOR).Set(value, () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}

		public double VoltageFactor
		{
			get
			{
				if (ContainsLightSource == true)
				{
					return this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_VOLTAGE_FACTOR).AsDouble();
				}
				else
				{
					return 1;
				}
			}
			set
			{
				if (ContainsLightSource == true)
				{
					this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_VOLTAGE_FACTOR).Set(value, () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}

		public double BallastFactor
		{
			get
			{
				if (ContainsLightSource == true)
				{
					return this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_BF).AsDouble();
				}
				else
				{
					return 1;
				}
			}
			set
			{
				if (ContainsLightSource == true)
				{
					this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_BF).Set(value, () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}

		public double LampTiltFactor
		{
			get
			{
				if (ContainsLightSource == true)
				{
					return this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_LAMP_TILT_FACTOR).AsDouble();
				}
				else
				{
					return 1;
				}
			}
			set
			{
				if (ContainsLightSource == true)
				{
					this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_LAMP_TILT_FACTOR).Set(value, () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}

		public double SurfaceDirtDepreciation
		{
			get
			{
				if (ContainsLightSource == true)
				{
					return this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_SURFACE_DIRT_DEPR).AsDouble();
				}
				else
				{
					return 1;
				}
			}
			set
			{
				if (ContainsLightSource == true)
				{
					this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_SURFACE_DIRT_DEPR).Set(value, () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}

		public double LampLumenDepreciation
		{
			get
			{
				if (ContainsLightSource == true)
				{
					return this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_LUMEN_DEPR).AsDouble();
				}
				else
				{
					return 1;
				}
			}
			set
			{
				if (ContainsLightSource == true)
				{
					this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_LUMEN_DEPR).Set(value, () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}

		public double LuminaireDirtDepreciation
		{
			get
			{
				if (ContainsLightSource == true)
				{
					return this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_LUM_DIRT_DEPR).AsDouble();
				}
				else
				{
					return 1;
				}
			}
			set
			{
				if (ContainsLightSource == true)
				{
					this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_LUM_DIRT_DEPR).Set(value, () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}

		public bool Emergency
		{
			get
			{
				// Booleans in shared parameters are stored as integers through ToInteger and read
				// back with ToBoolean.
				return this.Symbol.SharedParameter(SharedParameter.LuminaireEmergency).AsInteger().ToBoolean();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireEmergency).Set(value.ToInteger());
			}
		}

		public bool EmergencyOnly
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireEmergencyOnly).AsInteger().ToBoolean();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireEmergencyOnly).Set(value.ToInteger());
			}
		}

		public double EmergencyOutputFactor
		{
			// Should have a 0-1 bound validator...
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireEmergencyOutputFactor).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireEmergencyOutputFactor).Set(value);
			}
		}

		public string EmergencyPhotometricFileName
		{
			get
			{
				// Empty text or a name whose extension is not .ies gives null. That also makes
				// HasEmergencyPhotometry false even when file data is stored.
				var outputName = this.Symbol.SharedParameter(SharedParameter.LuminaireEmergencyPhotometricFileName).AsString();
				if (string.IsNullOrEmpty(outputName))
				{
					return null;
				}
				if (ValidPhotometricFileExtension(outputName))
				{
					return outputName;
				}
				else
				{
					return null;
				}
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireEmergencyPhotometricFileName).Set(value);
			}
		}
		public string EmergencyPhotometricFileData
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireEmergencyPhotometricFileData).AsString();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireEmergencyPhotometricFileData).Set(value);
			}
		}

		public bool HasEmergencyPhotometry
		{
			get
			{
				if (string.IsNullOrEmpty(EmergencyPhotometricFileName))
				{
					return false;
				}
				if (string.IsNullOrEmpty(EmergencyPhotometricFileData))
				{
					return false;
				}
				return true;
			}
		}

		public SourceDefinition EmergencySourceDefinition
		{
			get
			{
				// Parsed again on every read rather than cached. It needs a main SourceDefinition
				// plus both an emergency name and data. The result uses the emergency distribution
				// but copies luminous size, color, color factor and temperature from the main
				// definition. It is null when any requirement is missing or the emergency file
				// fails to parse.
				if ((SourceDefinition != null) && (HasEmergencyPhotometry == true))
				{
					var emergencyFile = PhotometricFile.Parse(EmergencyPhotometricFileName, EmergencyPhotometricFileData);
					if (emergencyFile.HasParseErrors == false)
					{
						return new SourceDefinition
						(
							emergencyFile.Data
						)
						.WithLuminousShapeSize(SourceDefinition.LuminousShapeSize)
						.WithColor(SourceDefinition.Color)
						.WithColorFactor(SourceDefinition.ColorFactor)
						.WithColorTemperature(SourceDefinition.ColorTemperature);
					}
				}
				return null;
			}
		}

		public bool Horticulture
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireHorticulture).AsBoolean();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireHorticulture).Set(value.ToInteger());
			}
		}
		public bool HorticultureOnly
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireHorticultureOnly).AsBoolean();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireHorticultureOnly).Set(value.ToInteger());
			}
		}
		public double PhotosyntheticPhotonFlux
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminairePhotosyntheticPhotonFlux).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminairePhotosyntheticPhotonFlux).Set(value);
			}
		}
		public double PhotosyntheticPhotonFluxFactor
		{
			// Should have a 0-1 bound validator...
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminairePhotosyntheticPhotonFluxFactor).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminairePhotosyntheticPhotonFluxFactor).Set(value);
			}
		}
		/// <summary>
		/// The three luminous dimensions are shared parameters, separate from the emit shape
		/// parameters that EmitShape reads. They form the luminous size vector passed to the full
		/// SourceDefinition constructor.
		/// </summary>
		public double LuminousLength
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LengthofLuminousArea).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LengthofLuminousArea).Set(value, () =>
				{
					UpdateSourceDefinition();
				});
			}
		}
		public double LuminousWidth
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.WidthofLuminousArea).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.WidthofLuminousArea).Set(value, () =>
				{
					UpdateSourceDefinition();
				});
			}
		}
		public double LuminousHeight
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.HeightofLuminousArea).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.HeightofLuminousArea).Set(value, () =>
				{
					UpdateSourceDefinition();
				});
			}
		}

		public Color4 Color
		{
			get
			{
				// Stored as an integer in BGR order. An absent or unset parameter reads as
				// Color4(1, 1, 1, 1). Writes are applied only when the family has a light source.
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_COLOR);
				if (parameter != null && parameter.HasValue)
				{
					return new Color4(parameter.AsInteger(), Color4.IntegerMode.Bgr);
				}
				else
				{
					return new Color4(1, 1, 1, 1);
				}
			}
			set
			{
				if (ContainsLightSource == true)
				{
					this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_COLOR).Set(value.ToBgr(), () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}
		public double ColorFactor
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireColorOutputFactor).AsDouble();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireColorOutputFactor).Set(value, () =>
				{
					UpdateSourceDefinition();
				});
			}
		}
		public bool ColorFactorOverride
		{
			get
			{
				return this.Symbol.SharedParameter(SharedParameter.LuminaireColorOutputFactorOverride).AsInteger().ToBoolean();
			}
			set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireColorOutputFactorOverride).Set(value.ToInteger(), () =>
				{
					UpdateSourceDefinition();
				});
			}
		}

		public double ColorTemperature
		{
			get
			{
				// A missing or unset parameter reads as -1. ColorTemperatureColor passes whatever
				// this returns to the default temperature map, with white as its fallback color.
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_TEMPERATURE);
				if (parameter != null && parameter.HasValue)
				{
					return parameter.AsDouble();
				}
				return -1;
			}
			set
			{
				if (ContainsLightSource == true)
				{
					this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_TEMPERATURE).Set(value, () =>
					{
						UpdateSourceDefinition();
					});
				}
			}
		}

		public Color4 ColorTemperatureColor
		{
			get
			{
				return ValueColorMap.DefaultColorTemperatureMap.Color(ColorTemperature, new Color4(1, 1, 1, 1));
			}
		}

		/// <summary>
		/// Jankity Virtual Family Parameter object.  Returns the spot light tilt
		/// angle in degrees.
		/// </summary>
		public double JankityTilt
		{
			get
			{
				// Reads the same spot tilt parameter as SpotTiltAngle, but directly, without the
				// -1 result for a missing value.
				return this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_SPOT_TILT).AsDouble();
			}
		}


		public LuminaireLuminousAreaDisplayMode LuminousAreaDisplayMode
		{
			get
			{
				return (LuminaireLuminousAreaDisplayMode)this.Symbol.SharedParameter(SharedParameter.LuminaireLuminousAreaDisplayMode).AsInteger();
			}
			private set
			{
				this.Symbol.SharedParameter(SharedParameter.LuminaireLuminousAreaDisplayMode).Set((int)value);
			}
		}

		/// <summary>
		/// Returns the output factor for one calculation mode. In emergency mode it is 0 for
		/// horticulture-only fixtures, EmergencyOutputFactor for emergency fixtures, and 1
		/// otherwise. In horticulture mode it is 0 for emergency-only fixtures,
		/// PhotosyntheticPhotonFluxFactor times 0.001 for horticulture fixtures (a factor of 1
		/// gives 0.001), and 0 otherwise. Every other mode gives 0 if either only-flag applies and
		/// 1 otherwise. An only-flag counts only together with its base flag.
		/// </summary>
		public double get_LightOutputFactor(CalculationMode mode)
		{
			switch (mode)
			{
				case CalculationMode.Emergency:
					if ((Horticulture == true) && (HorticultureOnly == true))
					{
						return 0;
					}
					else if (Emergency == true)
					{
						return EmergencyOutputFactor;
					}
					else
					{
						// This seems a little ridiculous, but if output is requested in emergency mode,
						// it should be output...
						return 1;
					}
				case CalculationMode.Horticulture:
					if ((Emergency == true) && (EmergencyOnly == true))
					{
						return 0;
					}
					else if (Horticulture == true)
					{
						return PhotosyntheticPhotonFluxFactor * 0.001;
					}
					else
					{
						return 0;
					}
				default:
				case CalculationMode.All:
					if ((Horticulture == true) && (HorticultureOnly == true))
					{
						return 0;
					}
					if ((Emergency == true) && (EmergencyOnly == true))
					{
						return 0;
					}
					return 1;
			}
		}

		/// <summary>
		/// Contains the full light source definition string, including information
		/// from data ID system (Type A Linear, Flat Panel, etc.)
		/// </summary>
		public string LightSourceDefinition
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_SOURCE_DEF);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsString();
				}
				return null;
			}
		}
		/// <summary>
		/// Contains source family name or photometric file name from
		/// data ID system
		/// </summary>
		public string LightSourceDefinitionFamily
		{
			get
			{
				// ELEM_LIGHT_SOURCE_DESC
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_SOURCE_DESC);
				// Reads the same parameter as LightSourceDescription, but without the
				// ContainsLightSource gate, and returns null instead of "No Source" when the value
				// is unset.
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsString();
				}
				return null;
			}
		}


		/// <summary>
		/// BuiltInParameter.ELEM_LIGHT_EMIT_LINE_LENGTH is in feet.
		/// </summary>
		public double LightSourceLength
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_EMIT_LINE_LENGTH);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				// -1 marks a missing or unset parameter, here and in the other optional light
				// readers below. EmitShape relies on it being below zero.
				return -1;
			}
		}
		public double LightSourceDiameter
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_EMIT_CIRCLE_DIAM);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}

		/// <summary>
		/// Returns additional spot beam angle.
		/// </summary>
		public double SpotBeamAngle
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_SPOT_BEAM_ANGLE);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}
		public double SpotFieldAngle
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_SPOT_FIELD_ANGLE);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}
		/// <summary>
		/// Returns the primary spot tilt angle.
		/// </summary>
		public double SpotTiltAngle
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_SPOT_TILT);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}

		/// <summary>
		/// Intensity method 0Watt, 1lm, 2cd, 3lux, 4lumenm^2				  
		/// </summary>
		public int InitialIntensity
		{
			get
			{
				// ELEM_LIGHT_INTENSITY_UNITS
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_INTENSITY_UNITS);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsInteger();
				}
				return -1;
			}
		}

		/// <summary>
		/// Casts the same integer that InitialIntensity returns to the enum. A missing parameter
		/// reads as WattageEfficacy rather than -1.
		/// </summary>
		public InitialIntensityInputMethod InitialIntensityInputMethod
		{
			get
			{
				//ELEM_LIGHT_INTENSITY_UNITS
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_INTENSITY_UNITS);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return (InitialIntensityInputMethod)parameter.AsInteger();
				}
				return Revit.InitialIntensityInputMethod.WattageEfficacy;
			}
		}
		public double InitialIntensityWattage
		{
			get
			{
				// Careful when converting from internal units!!!
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_INTENSITY_WATTS);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					// Converts from Revit internal units to the parameter's own display unit type.
					// Luminous flux, candela and distance are returned raw, without this
					// conversion.
					return UnitUtils.ConvertFromInternalUnits(parameter.AsDouble(), parameter.GetUnitTypeId());
				}
				return -1;
			}
		}
		public double InitialIntensityEfficacy
		{
			get
			{
				// Careful when converting from internal units!!!
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_INTENSITY_EFFICACY);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return UnitUtils.ConvertFromInternalUnits(parameter.AsDouble(), parameter.GetUnitTypeId());
				}
				return -1;
			}
		}
		public double InitialIntensityLuminousFlux
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_INTENSITY_LUMENS);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}
		public double InitialIntensityLuminousIntensity
		{
			get
			{
				// ELEM_LIGHT_INTENSITY_CANDELA
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_INTENSITY_CANDELA);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}
		public double InitialIntensityIlluminance
		{
			get
			{
				// Careful when converting from internal units!!!
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_INTENSITY_LUX);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return UnitUtils.ConvertFromInternalUnits(parameter.AsDouble(), parameter.GetUnitTypeId());
				}
				return -1;
			}
		}
		public double InitialIntensityDistance
		{
			get
			{
				// ELEM_LIGHT_INTENSITY_LUX_DIST
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_INTENSITY_LUX_DIST);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}
		public double ColorTemperaturePreset
		{
			get
			{
				// ELEM_LIGHT_TEMPERATURE_PRESET
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_TEMPERATURE_PRESET);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}
		public string ColorTemperatureName
		{
			get
			{
				//  ELEM_LIGHT_TEMPERATURE_NAME
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_TEMPERATURE_NAME);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsString();
				}
				return null;
			}
		}
		public int DimmingLampColorTemperatureShift
		{
			// ELEM_LIGHT_DIMMING_LEVEL
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_DIMMING_LEVEL);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsInteger();
				}
				return -1;
			}
		}
		public Autodesk.Revit.DB.Lighting.LightShapeStyle EmitShape
		{
			get
			{
				// Shapes are tested in a fixed order: line, circle, rectangle, point. A family
				// with both a line length and a circle diameter set is reported as a line. A
				// rectangle needs both sides positive, and anything else falls back to Point.
				if (EmitLineLength > 0)
				{
					return Autodesk.Revit.DB.Lighting.LightShapeStyle.Line;
				}
				else if (EmitCircleDiameter > 0)
				{
					return Autodesk.Revit.DB.Lighting.LightShapeStyle.Circle;
				}
				else if ((EmitRectangleLength > 0) && (EmitRectangleWidth > 0))
				{
					return Autodesk.Revit.DB.Lighting.LightShapeStyle.Rectangle;
				}
				else
				{
					return Autodesk.Revit.DB.Lighting.LightShapeStyle.Point;
				}
			}
		}

		public Polygon3 EmitShapePolygon()
		{
			// Polygons are centred at the origin, and the circle radius is half the diameter, so
			// 0.5 gives 0.25. Line and point shapes have no polygon and return null.
			switch (EmitShape)
			{
				case Autodesk.Revit.DB.Lighting.LightShapeStyle.Rectangle:
					return Polygon3.CreateRectangle(EmitRectangleLength, EmitRectangleWidth, Valrefen.Core.Vector3.Origin);
				case Autodesk.Revit.DB.Lighting.LightShapeStyle.Circle:
					return Polygon3.CreateCircle(Valrefen.Core.Vector3.Origin, EmitCircleDiameter / 2);
				case Autodesk.Revit.DB.Lighting.LightShapeStyle.Line:
				case Autodesk.Revit.DB.Lighting.LightShapeStyle.Point:
				default:
					return null;
			}
		}

		public double EmitRectangleLength
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_EMIT_REC_LENGTH);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}
		public double EmitRectangleWidth
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_EMIT_REC_WIDTH);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}
		public double EmitCircleDiameter
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_EMIT_CIRCLE_DIAM);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}
		public double EmitLineLength
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_EMIT_LINE_LENGTH);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					return parameter.AsDouble();
				}
				return -1;
			}
		}
		/// <summary>
		/// Returns true iff the emitting shape should be displayed.
		/// </summary>
		public bool EmitShapeVisible
		{
			get
			{
				var parameter = this.Symbol.get_Parameter(BuiltInParameter.ELEM_LIGHT_EMIT_SHAPE_VISIBLE);
				if ((parameter != null) && (parameter.HasValue == true))
				{
					// Unlike the numeric readers, a missing or unset parameter reads as false
					// rather than -1.
					return parameter.AsInteger().ToBoolean();
				}
				return false;
			}
		}


		public bool IsEqualToFbxLightSource(FbxLightSource source)
		{
			// Checks an FBX-exported light source against this symbol field by field and returns
			// false at the first mismatch. File name and data are compared after trimming,
			// ignoring case. Numbers are cast to float, so differences below single precision do
			// not count.
			if (string.Equals(source.PhotometricFileName.TrimWhiteSpaceAndControlCharacters(), PhotometricFileName.TrimWhiteSpaceAndControlCharacters(), StringComparison.OrdinalIgnoreCase) == false)
			{
				return false;
			}
			if (string.Equals(source.PhotometricFileData.TrimWhiteSpaceAndControlCharacters(), PhotometricFileData.TrimWhiteSpaceAndControlCharacters(), StringComparison.OrdinalIgnoreCase) == false)
			{
				return false;
			}
			// A Line area type on the source has no case here and passes any emit shape. A
			// Rectangle source also matches a Line emit shape when its rectangle length equals the
			// line length.
			switch (source.LightObjectAreaType)
			{
				case Autodesk.Revit.DB.Lighting.LightShapeStyle.Point:
					if (EmitShape != Autodesk.Revit.DB.Lighting.LightShapeStyle.Point)
					{
						return false;
					}
					break;
				case Autodesk.Revit.DB.Lighting.LightShapeStyle.Circle:
					if (EmitShape != Autodesk.Revit.DB.Lighting.LightShapeStyle.Circle)
					{
						return false;
					}
					if ((float)source.CircleDiameter != (float)EmitCircleDiameter)
					{
						return false;
					}
					break;
				case Autodesk.Revit.DB.Lighting.LightShapeStyle.Rectangle:
					switch (EmitShape)
					{
						case Autodesk.Revit.DB.Lighting.LightShapeStyle.Line:
							if ((float)source.RectangleLength != (float)EmitLineLength)
							{
								return false;
							}
							break;
						case Autodesk.Revit.DB.Lighting.LightShapeStyle.Rectangle:
							if ((float)source.RectangleLength != (float)EmitRectangleLength)
							{
								return false;
							}
							if ((float)source.RectangleWidth != (float)EmitRectangleWidth)
							{
								return false;
							}
							break;
						default:
							return false;
					}
					break;
			}
			if (source.FilterColor != Color)
			{
				return false;
			}
			if ((float)source.LightTemperature != (float)ColorTemperature)
			{
				return false;
			}
			if ((float)source.LightLossFactor != (float)TotalLightLossFactor)
			{
				return false;
			}
			// The intensity input method must be the same on both sides, and then only that
			// method's values are compared.
			if (source.IntensityUnits == InitialIntensityInputMethod)
			{
				switch (source.IntensityUnits)
				{
					case Revit.InitialIntensityInputMethod.WattageEfficacy:
						if ((float)source.IntensityValue != (float)InitialIntensityWattage)
						{
							return false;
						}
						if ((float)source.ElectricalEfficiency != (float)InitialIntensityEfficacy)
						{
							return false;
						}
						break;
					case Revit.InitialIntensityInputMethod.LuminousFlux:
						if ((float)source.IntensityValue != (float)InitialIntensityLuminousFlux)
						{
							return false;
						}
						break;
					case Revit.InitialIntensityInputMethod.LuminousIntensity:
						if ((float)source.IntensityValue != (float)InitialIntensityLuminousIntensity)
						{
							return false;
						}
						break;
					case Revit.InitialIntensityInputMethod.IlluminanceAtDistance:
						// The source's intensity value is compared with this illuminance after
						// ToLux, and its distance after ToFeet against the raw distance parameter.
						if ((float)source.IntensityValue != (float)InitialIntensityIlluminance.ToLux())
						{
							return false;
						}
						if ((float)source.IlluminanceAt.ToFeet() != (float)InitialIntensityDistance)
						{
							return false;
						}
						break;
					default:
						return false;
				}
			}
			else
			{
				return false;
			}
			return true;
		}


		#endregion Properties
	}
}
