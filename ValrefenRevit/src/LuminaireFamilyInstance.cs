/*
 * Wraps Revit lighting-fixture family instances and their FBX light-source records as the
 * photometric sources, housing and placed luminaire used by the lighting calculations.
 * FbxLightSource holds one light's settings, compares and hashes them field by field, and on
 * demand parses its photometric data into a SourceInstance. LuminaireFamilyInstance builds and
 * caches its light sources (taken from the constructor or looked up through the document), its
 * housing geometry, a LuminaireDefinition and a placed LuminaireInstance.
 * ClearLuminaireInstanceAndLightSourceData drops those caches so they rebuild on the next read. It
 * also reads and normalizes shared parameters for switching, dimming and emergency output, and
 * walks nested luminaires up and down the component tree.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Core.Photometry;
using Valrefen;

using Autodesk.Revit.UI;
using Autodesk.Revit.DB.Lighting;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.DB.ExtensibleStorage;
using System.Collections;
using Autodesk.Revit.DB.Structure;

namespace Valrefen.Revit;

[System.Runtime.Versioning.SupportedOSPlatform("windows")]
public class FbxLightSource : IEquatable<FbxLightSource> {
	Transform3 _Transform;
	bool _LightOn;
	bool _ShadowOn;
	int _LightColorUnits;
	double _LightTemperature;
	ColorPreset _LightTempPresets;
	Color4 _FilterColor;
	double _ElectricalEfficiency;
	double _IlluminanceAt;
	InitialIntensityInputMethod _IntensityUnits;
	double _IntensityValue;
	double _LightLossFactor;
	LightDimmingColor _ColorShifting;
	bool _LightObjectVisible;
	LightShapeStyle _LightObjectAreaType;
	double _RectangleWidth;
	double _RectangleLength;
	double _CircleDiameter;
	double _LineLength;
	LightDistributionStyle _Distribution;
	/// <summary>
	/// Raw name as given; readers go through PhotometricFileName, which hides names whose extension
	/// fails the check.
	/// </summary>
	string? _PhotometricFileName;
	string? _LightProfileCacheData;
	/// <summary>
	/// Decoded form of _LightProfileCacheData, computed once by PhotometricFileData.
	/// </summary>
	string? _PhotometricFileData;
	/// <summary>
	/// Zero means "not yet computed", so a combined hash that happens to be 0 is recomputed on
	/// every call.
	/// </summary>
	int _HashCode;
	string? _Key;
	PhotometricFile? _Photometry;
	SourceInstance? _Source;

	public FbxLightSource(Transform3 transform, bool lightOn, bool shadowOn, int lightColorUnits, double lightTemperature, ColorPreset lightTempPresets, Color4 filterColor, double electricalEfficiency, double illuminanceAt, InitialIntensityInputMethod intensityUnits, double intensityValue, double lightLossFactor, LightDimmingColor colorShifting, bool lightObjectVisible, LightShapeStyle lightObjectAreaType, double rectangleWidth, double rectangleLength, double circleDiameter, double lineLength, LightDistributionStyle distribution, string? lightProfileFileName, string? lightProfileCacheData) {
		this._Transform = transform;
		this._LightOn = lightOn;
		this._ShadowOn = shadowOn;
		this._LightColorUnits = lightColorUnits;
		this._LightTemperature = lightTemperature;
		this._LightTempPresets = lightTempPresets;
		this._FilterColor = filterColor;
		this._ElectricalEfficiency = electricalEfficiency;
		this._IlluminanceAt = illuminanceAt;
		this._IntensityUnits = intensityUnits;
		this._IntensityValue = intensityValue;
		this._LightLossFactor = lightLossFactor;
		this._ColorShifting = colorShifting;
		this._LightObjectVisible = lightObjectVisible;
		this._LightObjectAreaType = lightObjectAreaType;
		this._RectangleWidth = rectangleWidth;
		this._RectangleLength = rectangleLength;
		this._CircleDiameter = circleDiameter;
		this._LineLength = lineLength;
		this._Distribution = distribution;
		this._PhotometricFileName = lightProfileFileName;
		this._LightProfileCacheData = lightProfileCacheData;
	}

	public Transform3 Transform {
		get {
			return _Transform;
		}
	}
	public bool LightOn {
		get {
			return _LightOn;
		}
	}
	public bool ShadowOn {
		get {
			return _ShadowOn;
		}
	}
	public int LightColorUnits {
		get {
			return _LightColorUnits;
		}
	}
	public double LightTemperature {
		get {
			return _LightTemperature;
		}
	}
	public ColorPreset LightTempPresets {
		get {
			return _LightTempPresets;
		}
	}
	public Color4 FilterColor {
		get {
			return _FilterColor;
		}
	}
	public double ElectricalEfficiency {
		get {
			return _ElectricalEfficiency;
		}
	}
	public double IlluminanceAt {
		get {
			return _IlluminanceAt;
		}
	}
	public InitialIntensityInputMethod IntensityUnits {
		get {
			return _IntensityUnits;
		}
	}
	public double IntensityValue {
		get {
			return _IntensityValue;
		}
	}
	public double LightLossFactor {
		get {
			return _LightLossFactor;
		}
	}
	public LightDimmingColor ColorShifting {
		get {
			return _ColorShifting;
		}
	}
	public bool LightObjectVisible {
		get {
			return _LightObjectVisible;
		}
	}
	public LightShapeStyle LightObjectAreaType {
		get {
			return _LightObjectAreaType;
		}
	}
	public double RectangleWidth {
		get {
			return _RectangleWidth;
		}
	}
	public double RectangleLength {
		get {
			return _RectangleLength;
		}
	}
	public double CircleDiameter {
		get {
			return _CircleDiameter;
		}
	}
	public double LineLength {
		get {
			return _LineLength;
		}
	}
	public LightDistributionStyle Distribution {
		get {
			return _Distribution;
		}
	}
	/// <summary>
	/// Returns null when LuminaireFamilySymbol.ValidPhotometricFileExtension rejects the name, so
	/// hashing, Equals and Key treat a rejected name the same as a missing one.
	/// </summary>
	public string PhotometricFileName {
		get {
			if (LuminaireFamilySymbol.ValidPhotometricFileExtension(_PhotometricFileName)) {
				return (_PhotometricFileName);
			}
			return (null);
		}
	}
	string LightProfileCacheData {
		get {
			return (_LightProfileCacheData);
		}
	}
	public string PhotometricFileData {
		get {
			if ((_PhotometricFileData == null) && (LightProfileCacheData != null)) {
				// Each UTF-16 code unit of the cache string becomes two bytes, each byte is
				// decoded as one ASCII character (bytes above 127 become '?'), and surrounding
				// whitespace is trimmed; the result is cached, so later reads skip the conversion.
				_PhotometricFileData = System.Text.Encoding.ASCII.GetString(System.Text.Encoding.Unicode.GetBytes(LightProfileCacheData)).Trim();
			}
			return (_PhotometricFileData);
		}
	}
	/// <summary>
	/// Feeds every setting into HashCodeCreator in a fixed order, skipping Transform, FilterColor,
	/// PhotometricFileName and LightProfileCacheData when they are null, then caches the result in
	/// _HashCode.
	/// </summary>
	public override int GetHashCode() {
		if (_HashCode == 0) {
			HashCodeCreator hashCodeCreator = new HashCodeCreator();
			if (Transform != null) {
				hashCodeCreator.Update(Transform.GetHashCode());
			}
			hashCodeCreator.Update(LightOn.GetHashCode());
			hashCodeCreator.Update(ShadowOn.GetHashCode());
			hashCodeCreator.Update(LightColorUnits.GetHashCode());
			hashCodeCreator.Update(LightTemperature.GetHashCode());
			hashCodeCreator.Update(LightTempPresets.GetHashCode());
			if (FilterColor != null) {
				hashCodeCreator.Update(FilterColor.GetHashCode());
			}
			hashCodeCreator.Update(ElectricalEfficiency.GetHashCode());
			hashCodeCreator.Update(IlluminanceAt.GetHashCode());
			hashCodeCreator.Update(IntensityUnits.GetHashCode());
			hashCodeCreator.Update(IntensityValue.GetHashCode());
			hashCodeCreator.Update(LightLossFactor.GetHashCode());
			hashCodeCreator.Update(ColorShifting.GetHashCode());
			hashCodeCreator.Update(LightObjectVisible.GetHashCode());
			hashCodeCreator.Update(LightObjectAreaType.GetHashCode());
			hashCodeCreator.Update(RectangleWidth.GetHashCode());
			hashCodeCreator.Update(RectangleLength.GetHashCode());
			hashCodeCreator.Update(CircleDiameter.GetHashCode());
			hashCodeCreator.Update(LineLength.GetHashCode());
			hashCodeCreator.Update(Distribution.GetHashCode());
			if (PhotometricFileName != null) {
				hashCodeCreator.Update(PhotometricFileName.GetHashCode());
			}
			if (LightProfileCacheData != null) {
				hashCodeCreator.Update(LightProfileCacheData.GetHashCode());
			}
			this._HashCode = hashCodeCreator.HashCode;
		}
		return (_HashCode);
	}
	/// <summary>
	/// Any object that is not an FbxLightSource, including null, is unequal; otherwise compares
	/// settings with the typed overload.
	/// </summary>
	public override bool Equals(object? other) {
		FbxLightSource? fbxLightSource = (other as FbxLightSource);
		if (fbxLightSource == null) {
			return (false);
		}
		return (Equals(fbxLightSource));
	}
	/// <summary>
	/// Compares the same settings that GetHashCode hashes, stopping at the first difference;
	/// Transform and FilterColor use their types' != operators.
	/// </summary>
	public bool Equals(FbxLightSource? other) {
		if (other is null) {
			return (false);
		}
		if (this.Transform != other.Transform) {
			return (false);
		}
		if (this.LightOn != other.LightOn) {
			return (false);
		}
		if (this.ShadowOn != other.ShadowOn) {
			return (false);
		}
		if (this.LightColorUnits != other.LightColorUnits) {
			return (false);
		}
		if (this.LightTemperature != other.LightTemperature) {
			return (false);
		}
		if (this.LightTempPresets != other.LightTempPresets) {
			return (false);
		}
		if (this.FilterColor != other.FilterColor) {
			return (false);
		}
		if (this.ElectricalEfficiency != other.ElectricalEfficiency) {
			return (false);
		}
		if (this.IlluminanceAt != other.IlluminanceAt) {
			return (false);
		}
		if (this.IntensityUnits != other.IntensityUnits) {
			return (false);
		}
		if (this.IntensityValue != other.IntensityValue) {
			return (false);
		}
		if (this.LightLossFactor != other.LightLossFactor) {
			return (false);
		}
		if (this.ColorShifting != other.ColorShifting) {
			return (false);
		}
		if (this.LightObjectVisible != other.LightObjectVisible) {
			return (false);
		}
		if (this.LightObjectAreaType != other.LightObjectAreaType) {
			return (false);
		}
		if (this.RectangleWidth != other.RectangleWidth) {
			return (false);
		}
		if (this.RectangleLength != other.RectangleLength) {
			return (false);
		}
		if (this.CircleDiameter != other.CircleDiameter) {
			return (false);
		}
		if (this.LineLength != other.LineLength) {
			return (false);
		}
		if (this.Distribution != other.Distribution) {
			return (false);
		}
		// A null file name and an empty one compare equal here, as do null and empty cache data.
		if ((this.PhotometricFileName ?? "") != (other.PhotometricFileName ?? "")) {
			return (false);
		}
		if ((this.LightProfileCacheData ?? "") != (other.LightProfileCacheData ?? "")) {
			return (false);
		}
		return (true);
	}
	/// <summary>
	/// Newline-joined text of every setting in the same order as the hash, omitting null
	/// references; numbers use the current culture's default formatting, and the string is built
	/// once and cached.
	/// </summary>
	public string Key {
		get {
			if (_Key == null) {
				List<string> key = new List<string>();
				if (Transform != null) {
					key.Add(Transform.ToString());
				}
				key.Add(LightOn.ToString());
				key.Add(ShadowOn.ToString());
				key.Add(LightColorUnits.ToString());
				key.Add(LightTemperature.ToString());
				key.Add(LightTempPresets.ToString());
				if (FilterColor != null) {
					key.Add(FilterColor.ToString());
				}
				key.Add(ElectricalEfficiency.ToString());
				key.Add(IlluminanceAt.ToString());
				key.Add(IntensityUnits.ToString());
				key.Add(IntensityValue.ToString());
				key.Add(LightLossFactor.ToString());
				key.Add(ColorShifting.ToString());
				key.Add(LightObjectVisible.ToString());
				key.Add(LightObjectAreaType.ToString());
				key.Add(RectangleWidth.ToString());
				key.Add(RectangleLength.ToString());
				key.Add(CircleDiameter.ToString());
				key.Add(LineLength.ToString());
				key.Add(Distribution.ToString());
				if (PhotometricFileName != null) {
					key.Add(PhotometricFileName.ToString());
				}
				if (LightProfileCacheData != null) {
					key.Add(LightProfileCacheData.ToString());
				}
				this._Key = string.Join(System.Environment.NewLine, key);
			}
			return (_Key);
		}
	}
	/// <summary>
	/// Parses the validated file name and decoded data once; a null result from Parse is not
	/// cached, so the next read parses again.
	/// </summary>
	public PhotometricFile? Photometry {
		get {
			if (_Photometry == null) {
				_Photometry = PhotometricFile.Parse(this.PhotometricFileName, this.PhotometricFileData);
			}
			return (_Photometry);
		}
	}
	/// <summary>
	/// Built only when the parsed photometry reports no parse errors; otherwise this stays null and
	/// the check repeats on each read, using the cached photometry.
	/// </summary>
	public SourceInstance? Source {
		get {
			if ((_Source == null) && (this.Photometry.HasParseErrors == false)) {
				SourceDefinition? sourceDefinition = new SourceDefinition(this.Photometry.Data);
				if (sourceDefinition != null) {
					// Starts from the CreateElumToolsLightLossFactors set and then sets its total
					// factor to this light's LightLossFactor; each With call below produces the
					// definition that the next one builds on.
					LightLossFactors lightLossFactors = new LightLossFactors(LightLossFactors.CreateElumToolsLightLossFactors()).WithTotalLightLossFactor(this.LightLossFactor);
					sourceDefinition = sourceDefinition.WithLightLossFactors(lightLossFactors);
					sourceDefinition = sourceDefinition.WithColor(this.FilterColor);
					sourceDefinition = sourceDefinition.WithColorTemperature(this.LightTemperature);
					_Source = new SourceInstance(sourceDefinition, this.Transform);
				}
			}
			return (_Source);
		}
	}
}

[System.Runtime.Versioning.SupportedOSPlatform("windows")]
public class LuminaireFamilyInstance {
	FamilyInstance? _Instance;
	LuminaireFamilySymbol? _Symbol;
	/// <summary>
	/// Null means not yet loaded; the constructor may fill it, otherwise FbxSources looks it up
	/// through the document.
	/// </summary>
	List<FbxLightSource>? _FbxSources;
	List<SourceInstance>? _Sources;
	ISurfaceGeometry? _UntransformedHousing;
	LuminaireDefinition? _LuminaireDefinition;
	LuminaireInstance? _LuminaireInstance;
	/// <summary>
	/// Descendant and ancestor luminaire wrappers, each found once and cached;
	/// ClearLuminaireInstanceAndLightSourceData leaves both untouched.
	/// </summary>
	List<LuminaireFamilyInstance>? _SharedChildLuminaires;
	List<LuminaireFamilyInstance>? _SharedParentLuminaires;

	public LuminaireFamilyInstance(Element? element) : this(element, null) {
	}
	/// <summary>
	/// Never throws for a bad element: it logs and leaves _Instance null. Given sources are copied
	/// into a new list; if enumerating them throws, an empty list is stored, so FbxSources will not
	/// consult the document. Null sources leave the list unloaded for the lazy lookup.
	/// </summary>
	public LuminaireFamilyInstance(Element? element, IEnumerable<FbxLightSource>? sources) {
		if (element == null) {
			StringExtensions.Log("LuminaireFamilyInstance constructor: element is null (caller should use IsLuminaireFamilyInstance() first)");
		} else if (element is not FamilyInstance) {
			StringExtensions.Log($"LuminaireFamilyInstance constructor: element {element.Id} is not a FamilyInstance (caller should use IsLuminaireFamilyInstance() first)");
		}
		_Instance = (element as FamilyInstance);
		if (sources != null) {
			try {
				_FbxSources = sources.ToList();
			} catch (System.Exception ex) {
				ex.Log($"LuminaireFamilyInstance constructor: Exception converting sources to list for element {element?.Id}");
				_FbxSources = new List<FbxLightSource>();
			}
		}
	}

	public FamilyInstance Instance {
		get {
			return (_Instance);
		}
	}
	/// <summary>
	/// Wraps the instance's type on first read; every failure path returns null without caching, so
	/// later reads retry.
	/// </summary>
	public LuminaireFamilySymbol? Symbol {
		get {
			if (_Symbol == null) {
				if (_Instance == null) {
					"LuminaireFamilyInstance.Symbol: _Instance is null, returning null".Log();
					return null;
				}
				if (_Instance.Symbol == null) {
					$"LuminaireFamilyInstance.Symbol: _Instance.Symbol is null for instance {_Instance.Id}, returning null".Log();
					return null;
				}
				try {
					_Symbol = new LuminaireFamilySymbol(_Instance.Symbol);
				} catch (System.Exception ex) {
					ex.Log($"LuminaireFamilyInstance.Symbol: Exception creating LuminaireFamilySymbol for instance {_Instance?.Id}");
					"LuminaireFamilyInstance.Symbol: Returning null due to exception".Log();
					return null;
				}
			}
			return (_Symbol);
		}
		// Accepts only a wrapper whose symbol Id matches this instance's own type; any other value
		// is ignored, with a log entry for the null cases.
		set {
			if (value == null) {
				"LuminaireFamilyInstance.Symbol setter: value is null, ignoring".Log();
				return;
			}
			if (value.Symbol == null) {
				"LuminaireFamilyInstance.Symbol setter: value.Symbol is null, ignoring".Log();
				return;
			}
			if (_Instance == null || _Instance.Symbol == null) {
				"LuminaireFamilyInstance.Symbol setter: Instance or Instance.Symbol is null, ignoring".Log();
				return;
			}
			try {
				if (value.Symbol.Id == _Instance.Symbol.Id) {
					_Symbol = value;
				}
			} catch (System.Exception ex) {
				ex.Log($"LuminaireFamilyInstance.Symbol setter: Exception comparing symbol IDs");
			}
		}
	}
	public int CalculationIndex {
		get;
		set;
	}
	/// <summary>
	/// Produces "Family -- Type -- UniqueId", degrading to shorter "Unknown" forms when the symbol
	/// or family is missing, and to plain "Unknown" when reading them throws.
	/// </summary>
	public string CalculationName {
		get {
			if (_Instance == null) {
				"LuminaireFamilyInstance.CalculationName: Instance is null, returning 'Unknown'".Log();
				return "Unknown";
			}
			try {
				if (_Instance.Symbol == null) {
					$"LuminaireFamilyInstance.CalculationName: Symbol is null for instance {_Instance.Id}, using fallback".Log();
					return $"Unknown -- {_Instance.UniqueId ?? "No ID"}";
				}
				if (_Instance.Symbol.Family == null) {
					$"LuminaireFamilyInstance.CalculationName: Family is null for instance {_Instance.Id}, using fallback".Log();
					return $"Unknown -- {_Instance.Symbol.Name ?? "Unknown"} -- {_Instance.UniqueId ?? "No ID"}";
				}
				return ($"{_Instance.Symbol.Family.Name ?? "Unknown"} -- {_Instance.Symbol.Name ?? "Unknown"} -- {_Instance.UniqueId ?? "No ID"}");
			} catch (System.Exception ex) {
				ex.Log($"LuminaireFamilyInstance.CalculationName: Exception getting calculation name for instance {_Instance?.Id}");
				return "Unknown";
			}
		}
	}

	/// <summary>
	/// True only for a FamilyInstance whose category Id equals OST_LightingFixtures; null elements,
	/// other element kinds, a missing category or an exception all give false.
	/// </summary>
	public static bool IsLuminaireFamilyInstance(Element? element) {
		if (element == null) {
			"LuminaireFamilyInstance.IsLuminaireFamilyInstance: element is null, returning false".Log();
			return false;
		}
		if (element is FamilyInstance familyInstance) {
			try {
				if (familyInstance.Category != null) {
					return (familyInstance.Category.Id.Value == (long)BuiltInCategory.OST_LightingFixtures);
				} else {
					$"LuminaireFamilyInstance.IsLuminaireFamilyInstance: Category is null for instance {familyInstance.Id}".Log();
				}
			} catch (System.Exception ex) {
				ex.Log($"LuminaireFamilyInstance.IsLuminaireFamilyInstance: Exception checking category for element {element?.Id}");
				"LuminaireFamilyInstance.IsLuminaireFamilyInstance: Returning false due to exception".Log();
				return false;
			}
		}
		return (false);
	}

	public void ValidateSharedParameters() {
		// Revit requires model changes to happen inside a transaction, so the parameter writes run
		// through RevitTransactionWrapper under the given name.
		RevitTransactionWrapper.InvokeTransaction(Instance.Document, ValidateSharedParametersInternal, "LuminaireFamilyInstance_ValidateSharedParameters");
	}

	public void ValidateSharedParametersInternal() {
		// Only instances outside any group are normalized; grouped instances are left exactly as
		// they are.
		if (this.Instance.GroupId == ElementId.InvalidElementId) {
			// Missing values get the same defaults the getters report (on, dimming 1.0, not
			// emergency, output factor 1.0); present dimming and output values are passed through
			// Bound(0.0, 1.0) and written back.
			if (this.SwitchOnParameter.HasValue == false) {
				this.SwitchOn = true;
			}
			if (this.DimmingParameter.HasValue) {
				this.Dimming = this.Dimming.Bound(0.0, 1.0);
			} else {
				this.Dimming = 1.0;
			}
			if (this.EmergencyLuminaireParameter.HasValue == false) {
				this.EmergencyLuminaire = false;
			}
			if (this.EmergencyOutputFactorParameter.HasValue) {
				this.EmergencyOutputFactor = this.EmergencyOutputFactor.Bound(0.0, 1.0);
			} else {
				this.EmergencyOutputFactor = 1.0;
			}
		}
	}

	public string SymbolName {
		get {
			return (Instance.Symbol.Name);
		}
	}
	public string FamilyName {
		get {
			return (Instance.Symbol.Family.Name);
		}
	}
	/// <summary>
	/// When the shared parameter has no value, the getters below report defaults (true, 1.0, false,
	/// 1.0) rather than failing; the setters are private and used only by
	/// ValidateSharedParametersInternal.
	/// </summary>
	public bool SwitchOn {
		get {
			if (SwitchOnParameter.HasValue == false) {
				return (true);
			}
			return (SwitchOnParameter.AsInteger().ToBoolean());
		}
		private set {
			SwitchOnParameter.Set(value.ToInteger());
		}
	}
	public double Dimming {
		get {
			if (DimmingParameter.HasValue == false) {
				return (1.0);
			}
			return (DimmingParameter.AsDouble());
		}
		private set {
			DimmingParameter.Set(value);
		}
	}
	public bool EmergencyLuminaire {
		get {
			if (EmergencyLuminaireParameter.HasValue == false) {
				return (false);
			}
			return (EmergencyLuminaireParameter.AsInteger().ToBoolean());
		}
		private set {
			EmergencyLuminaireParameter.Set(value.ToInteger());
		}
	}
	public double EmergencyOutputFactor {
		get {
			if (EmergencyOutputFactorParameter.HasValue == false) {
				return (1.0);
			}
			return (EmergencyOutputFactorParameter.AsDouble());
		}
		private set {
			EmergencyOutputFactorParameter.Set(value);
		}
	}
	/// <summary>
	/// Each of these looks the shared parameter up again on every access; none is cached.
	/// </summary>
	Parameter? SwitchOnParameter {
		get {
			return (SharedParametersExtensions.SharedParameter(this.Instance, SharedParameter.LuminaireInstanceSwitchOn, false));
		}
	}
	Parameter? DimmingParameter {
		get {
			return (SharedParametersExtensions.SharedParameter(this.Instance, SharedParameter.LuminaireInstanceDimming, false));
		}
	}
	Parameter? EmergencyLuminaireParameter {
		get {
			return (SharedParametersExtensions.SharedParameter(this.Instance, SharedParameter.LuminaireInstanceEmergency, false));
		}
	}
	Parameter? EmergencyOutputFactorParameter {
		get {
			return (SharedParametersExtensions.SharedParameter(this.Instance, SharedParameter.LuminaireInstanceEmergencyOutputFactor, false));
		}
	}
	/// <summary>
	/// Constant 1.0, so every product with it below equals its other factor.
	/// </summary>
	public double TiltFactor {
		get {
			return 1.0;
		}
	}
	/// <summary>
	/// True only when emergency mode is requested and either the type or this instance is marked as
	/// emergency.
	/// </summary>
	public bool ApplyEmergencyMode(bool emergencyMode) {
		return (emergencyMode && (this.Symbol.Emergency || this.EmergencyLuminaire));
	}
	/// <summary>
	/// Emergency mode: an emergency type gives full output, an emergency instance gives its
	/// EmergencyOutputFactor (0.5 gives 0.5), anything else gives 0. Normal mode: an emergency-only
	/// type always gives full output whatever the switch, a switched-on fixture gives its dimming
	/// (0.8 gives 0.8), and a switched-off one gives 0.
	/// </summary>
	public double get_LightOutputFactor(bool emergencyMode) {
		if (emergencyMode) {
			if (this.Symbol.Emergency) {
				return (this.TiltFactor);
			}
			if (this.EmergencyLuminaire) {
				return (this.EmergencyOutputFactor * this.TiltFactor);
			}
			return (0.0);
		} else {
			if ((this.Symbol.Emergency && this.Symbol.EmergencyOnly)) {
				return (this.TiltFactor);
			}
			if (this.SwitchOn) {
				return (this.Dimming * this.TiltFactor);
			}
			return (0.0);
		}
	}
	/// <summary>
	/// Multiplies the type's factor for the mode by the instance factor; for example, a type factor
	/// of 0.9 with dimming 0.8 in normal mode gives 0.72.
	/// </summary>
	public double get_TotalLightOutputFactor(CalculationMode mode) {
		return (this.Symbol.get_LightOutputFactor(mode) * this.get_LightOutputFactor(emergencyMode: mode == CalculationMode.Emergency));
	}
	public bool ContainsLightSource {
		get {
			// Reads the family-level integer flag through ToBoolean.
			return (Instance.Symbol.Family.get_Parameter(BuiltInParameter.FAMILY_CONTENT_CONTAINS_LIGHT_SOURCES).AsInteger().ToBoolean());
		}
	}
	public double Orient {
		get {
			// Hand direction angle in the XY plane, in radians, within Atan2's range from -π to π;
			// for example, a hand orientation of (0, 1) gives π/2.
			return (Math.Atan2(Instance.HandOrientation.Y, Instance.HandOrientation.X));
		}
	}
	/// <summary>
	/// The derived sources, definition and placed instance are always dropped because they are
	/// built from the FBX sources and housing geometry; the raw inputs are dropped only when
	/// requested. Symbol and the shared child and parent lists stay cached.
	/// </summary>
	public void ClearLuminaireInstanceAndLightSourceData(bool clearFbxSources, bool clearGeometry) {
		if (clearFbxSources) {
			this._FbxSources = null;
		}
		this._Sources = null;
		if (clearGeometry) {
			this._UntransformedHousing = null;
		}
		this._LuminaireDefinition = null;
		this._LuminaireInstance = null;
	}
	/// <summary>
	/// Reading Sources here builds and caches the converted source list if it is not already built.
	/// </summary>
	public bool ContainsAtLeastOneValidPhotometricLightSource {
		get {
			return (this.Sources.Count > 0);
		}
	}
	/// <summary>
	/// For a document that is not linked, asks the document for the wrapper that carries this
	/// fixture's light sources and reuses that wrapper's list object; linked documents, or a failed
	/// lookup, leave an empty list, which is cached like any other result.
	/// </summary>
	public IReadOnlyList<FbxLightSource> FbxSources {
		get {
			if (_FbxSources == null) {
				_FbxSources = new List<FbxLightSource>();
				if (this.Instance.Document.IsLinked == false) {
					var luminaireFamilyInstanceWithSources = (this.Instance.Document.GetLuminaireFamilyInstancesWithLightSources(this));
					if (luminaireFamilyInstanceWithSources != null) {
						_FbxSources = luminaireFamilyInstanceWithSources!._FbxSources;
					}
				}
			}
			return (_FbxSources);
		}
	}
	/// <summary>
	/// Only photometric-web lights convert. A light matching the type's own light reuses the
	/// symbol's SourceDefinition placed at the light's transform; other lights use their own parsed
	/// Source. A null result means "skip", and Sources drops it.
	/// </summary>
	SourceInstance? ConvertFbxLightSourceToPhotometricSourceInstance(FbxLightSource source) {
		if (source.Distribution == LightDistributionStyle.PhotometricWeb) {
			if (this.Symbol.IsEqualToFbxLightSource(source)) {
				SourceDefinition? symbolSourceDefinition = this.Symbol.SourceDefinition;
				if (symbolSourceDefinition == null) {
					return (null);
				}
				return (new SourceInstance(symbolSourceDefinition, source.Transform));
			} else {
				return (source.Source);
			}
		} else {
			return (null);
		}
	}
	/// <summary>
	/// Index of the first FBX source matching the type's light, or -1 when none does; matches at
	/// indexes 2 and 4 give 2.
	/// </summary>
	public int SymbolFbxLightSourceIndex() {
		var l = new List<int>();
		for (var i = 0; i <= this.FbxSources.Count - 1; i++) {
			if (this.Symbol.IsEqualToFbxLightSource(this.FbxSources[i])) {
				l.Add(i);
			}
		}
		return (l.DefaultIfEmpty<int>(-1).First());
	}
	public IReadOnlyList<SourceInstance> Sources {
		get {
			if (_Sources == null) {
				var s0 = this.FbxSources.Select<FbxLightSource, SourceInstance?>(source => this.ConvertFbxLightSourceToPhotometricSourceInstance(source));
				// OfType drops the nulls returned for lights that could not be converted, so the
				// list holds only usable sources.
				_Sources = s0.OfType<SourceInstance>().ToList();
			}
			return (_Sources);
		}
	}
	public ISurfaceGeometry UntransformedHousingGeometry {
		get {
			if (_UntransformedHousing == null) {
				// Applying the inverse of the instance transform yields the housing in the
				// family's own coordinates, and LuminaireInstance applies the placement again.
				_UntransformedHousing = GeometryParser.CreateSurfacesFromElement(Instance, Instance.GetTransform().Inverse, true, false, true, false);
			}
			return (_UntransformedHousing);
		}
	}
	public LuminaireDefinition LuminaireDefinition {
		get {
			if (_LuminaireDefinition == null) {
				// Reads Sources and the housing geometry, so both are built here if they are not
				// already cached.
				_LuminaireDefinition = new LuminaireDefinition(Sources, UntransformedHousingGeometry);
			}
			return (_LuminaireDefinition);
		}
	}
	public LuminaireInstance LuminaireInstance {
		get {
			if (_LuminaireInstance == null) {
				// Places the shared definition with the instance's current world transform; after
				// the element moves, a clear is needed for this to update.
				_LuminaireInstance = new LuminaireInstance(LuminaireDefinition, Instance.GetTransform().ToTransform3());
			}
			return (_LuminaireInstance);
		}
	}

	public IReadOnlyList<LuminaireFamilyInstance> SharedChildLuminaireInstances {
		get {
			if (_SharedChildLuminaires == null) {
				_SharedChildLuminaires = GetSharedChildLuminaires(this);
			}
			return (_SharedChildLuminaires);
		}
	}

	/// <summary>
	/// Returns the direct luminaire subcomponents first, then each child's descendants, recursing
	/// until an element has no subcomponents. childLuminaires is a deferred query, so each
	/// enumeration creates fresh wrappers whose caches are not shared with those already in the
	/// list.
	/// </summary>
	List<LuminaireFamilyInstance> GetSharedChildLuminaires(LuminaireFamilyInstance instance) {
		var l = new List<LuminaireFamilyInstance>();
		var childIds = instance.Instance.GetSubComponentIds();
		var childLuminaires = instance.Instance.Document.GetElementsFromIds(childIds).Where(e => IsLuminaireFamilyInstance(e)).Select(e => new LuminaireFamilyInstance(e));
		l.AddValrefen<LuminaireFamilyInstance>(childLuminaires);
		var grandChildLuminaires = childLuminaires.SelectMany<LuminaireFamilyInstance, LuminaireFamilyInstance>(l => GetSharedChildLuminaires(l));
		l.AddValrefen<LuminaireFamilyInstance>(grandChildLuminaires);
		return (l);
	}
	public IReadOnlyList<LuminaireFamilyInstance> SharedParentLuminaireInstances {
		get {
			if (_SharedParentLuminaires == null) {
				_SharedParentLuminaires = GetSharedParentLuminaires(this);
			}
			return (_SharedParentLuminaires);
		}
	}

	/// <summary>
	/// Follows SuperComponent upward, nearest first, and stops at the first ancestor that is not a
	/// lighting fixture, even if a luminaire sits above it.
	/// </summary>
	List<LuminaireFamilyInstance> GetSharedParentLuminaires(LuminaireFamilyInstance instance) {
		var l = new List<LuminaireFamilyInstance>();
		if (instance.Instance.SuperComponent != null && IsLuminaireFamilyInstance(instance.Instance.SuperComponent)) {
			var parentLuminaire = new LuminaireFamilyInstance(instance.Instance.SuperComponent);
			l.Add(parentLuminaire);
			var grandParentLuminaires = GetSharedParentLuminaires(parentLuminaire);
			l.AddValrefen<LuminaireFamilyInstance>(grandParentLuminaires);
		}
		return (l);
	}
}
