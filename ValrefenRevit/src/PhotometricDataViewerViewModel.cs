/*
 * Holds an editable copy of one luminaire type's light values and the photometry read from its
 * file, and shows both to a bound view through property-change events. Update with a type or an
 * instance light source copies every value in through Load and keeps the file's photometry aside.
 * Update with no arguments then rebuilds the source definition from the edited values, and Clear
 * empties the photometry. The derived read-only properties raise no events of their own; they
 * refresh only when RaiseDerived fires after a load, an update or a clear.
 */
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using Valrefen.Core;
using Valrefen.Core.Photometry;

namespace Valrefen.Revit;

/// <summary>
/// What the photometric data viewer shows and edits for one luminaire type (or one light source
/// of an instance): the values stored on the type, the photometry of its file, and the source
/// definition that the edited values make of it.
/// </summary>
[SupportedOSPlatform("windows")]
public class PhotometricDataViewerViewModel : INotifyPropertyChanged, IPhotometricData
{
    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// Photometry as read from the file, before any edits. Load takes it from the definition and
    /// Clear sets it to null. Update() builds each new definition on it, and the Original
    /// properties read it, falling back to 0, or 1 for the ballast factor, when it is null.
    /// </summary>
    PhotometricData _OriginalPhotometry;

    /// <summary>
    /// Raises PropertyChanged under the calling property's name only when the default equality
    /// comparer finds a different value. The returned flag lets setters raise events for the
    /// properties computed from them; for example, setting LampCount from 2 to 2 returns false and
    /// raises nothing.
    /// </summary>
    bool Set<T>(ref T field, T value, [CallerMemberName] string name = null)
    {
        if (EqualityComparer<T>.Default.Equals(field, value)) return false;
        field = value;
        PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        return true;
    }

    #region Edited values

    int _LampCount;
    public int LampCount { get => _LampCount; set => Set(ref _LampCount, value); }

    double _LampLumens;
    public double LampLumens { get => _LampLumens; set => Set(ref _LampLumens, value); }

    double _ProrationFactor = 1;
    public double ProrationFactor { get => _ProrationFactor; set => Set(ref _ProrationFactor, value); }

    double _InputWatts;
    public double InputWatts { get => _InputWatts; set => Set(ref _InputWatts, value); }

    LightLossFactors _LightLossFactors = new LightLossFactors();
    public LightLossFactors LightLossFactors
    {
        get => _LightLossFactors;
        set
        {
            // A null value is replaced with empty factors, so the getter never returns null. The
            // dependent events fire only when the stored factors actually changed.
            if (Set(ref _LightLossFactors, value ?? new LightLossFactors()))
            {
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(BallastFactor)));
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(TotalLightLossFactor)));
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(LightLossFactorsAdvancedMode)));
            }
        }
    }

    /// <summary>
    /// The ballast factor is one of the light loss factors; setting it changes that factor only.
    /// </summary>
    public double BallastFactor
    {
        // A missing ballast factor entry reads as 1.
        get => LightLossFactors[LightLossFactorType.BallastFactor]?.Value ?? 1;
        // Goes through the LightLossFactors setter, so a changed result raises events for
        // LightLossFactors, BallastFactor, TotalLightLossFactor and LightLossFactorsAdvancedMode
        // together.
        set => LightLossFactors = LightLossFactors.WithFactorValue(LightLossFactorType.BallastFactor, value);
    }

    public double TotalLightLossFactor => LightLossFactors.TotalLightLossFactor.Value;

    public bool LightLossFactorsAdvancedMode => LightLossFactors.AdvancedMode;

    double _LuminousLength;
    public double LuminousLength { get => _LuminousLength; set => Set(ref _LuminousLength, value); }

    double _LuminousWidth;
    public double LuminousWidth { get => _LuminousWidth; set => Set(ref _LuminousWidth, value); }

    double _LuminousHeight;
    public double LuminousHeight { get => _LuminousHeight; set => Set(ref _LuminousHeight, value); }

    LuminaireLuminousAreaDisplayMode _LuminousAreaDisplayMode;
    public LuminaireLuminousAreaDisplayMode LuminousAreaDisplayMode { get => _LuminousAreaDisplayMode; set => Set(ref _LuminousAreaDisplayMode, value); }

    /// <summary>
    /// Starts as opaque white.
    /// </summary>
    Color4 _Color = new Color4(1, 1, 1, 1);
    public Color4 Color { get => _Color; set => Set(ref _Color, value); }

    double _ColorFactor = 1;
    public double ColorFactor { get => _ColorFactor; set => Set(ref _ColorFactor, value); }

    bool _ColorFactorOverride;
    public bool ColorFactorOverride { get => _ColorFactorOverride; set => Set(ref _ColorFactorOverride, value); }

    double _ColorTemperature;
    public double ColorTemperature
    {
        get => _ColorTemperature;
        set
        {
            // ColorTemperatureColor is computed from this value, so its event is raised here.
            if (Set(ref _ColorTemperature, value)) PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(ColorTemperatureColor)));
        }
    }

    /// <summary>
    /// Computed on each read from the default colour temperature map, passing opaque white as the
    /// second argument.
    /// </summary>
    public Color4 ColorTemperatureColor => ValueColorMap.DefaultColorTemperatureMap.Color(ColorTemperature, new Color4(1, 1, 1, 1));

    double _PhotosyntheticPhotonFlux;
    public double PhotosyntheticPhotonFlux { get => _PhotosyntheticPhotonFlux; set => Set(ref _PhotosyntheticPhotonFlux, value); }

    double _PhotosyntheticPhotonFluxFactor;
    public double PhotosyntheticPhotonFluxFactor { get => _PhotosyntheticPhotonFluxFactor; set => Set(ref _PhotosyntheticPhotonFluxFactor, value); }

    bool _Horticulture;
    public bool Horticulture { get => _Horticulture; set => Set(ref _Horticulture, value); }

    bool _HorticultureOnly;
    public bool HorticultureOnly { get => _HorticultureOnly; set => Set(ref _HorticultureOnly, value); }

    bool _Emergency;
    public bool Emergency
    {
        get => _Emergency;
        set
        {
            // Keeps the inverted NotEmergency binding in step.
            if (Set(ref _Emergency, value)) PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(NotEmergency)));
        }
    }

    public bool NotEmergency
    {
        get => !Emergency;
        // Goes through Emergency, so events are raised for both properties.
        set => Emergency = !value;
    }

    bool _EmergencyOnly;
    public bool EmergencyOnly { get => _EmergencyOnly; set => Set(ref _EmergencyOnly, value); }

    double _EmergencyOutputFactor = 1;
    public double EmergencyOutputFactor { get => _EmergencyOutputFactor; set => Set(ref _EmergencyOutputFactor, value); }

    string _EmergencyPhotometricFileName;
    public string EmergencyPhotometricFileName { get => _EmergencyPhotometricFileName; set => Set(ref _EmergencyPhotometricFileName, value); }

    string _EmergencyPhotometricFileData;
    public string EmergencyPhotometricFileData { get => _EmergencyPhotometricFileData; set => Set(ref _EmergencyPhotometricFileData, value); }

    string _LuminaireNotes;
    public string LuminaireNotes { get => _LuminaireNotes; set => Set(ref _LuminaireNotes, value); }

    string _Description;
    public string Description { get => _Description; set => Set(ref _Description, value); }

    #endregion

    #region Photometry

    string _PhotometricFileName;
    /// <summary>
    /// Only Load and Clear assign it.
    /// </summary>
    public string PhotometricFileName { get => _PhotometricFileName; private set => Set(ref _PhotometricFileName, value); }

    SourceDefinition _SourceDefinition;
    /// <summary>
    /// The file's photometry with the edited values applied; null without a valid file.
    /// </summary>
    public SourceDefinition SourceDefinition { get => _SourceDefinition; private set => Set(ref _SourceDefinition, value); }

    /// <summary>
    /// Has no event of its own; it refreshes through RaiseDerived.
    /// </summary>
    public bool SourceDefinitionExists => SourceDefinition != null;

    /// <summary>
    /// False while one light source of an instance is shown: photometry is assigned to types.
    /// </summary>
    public bool CanAssignPhotometry { get; private set; }

    /// <summary>
    /// True while the definition shown is a type's own, which the user may edit; false for an
    /// instance's light source.
    /// </summary>
    public bool OtherDefinitionExists => SourceDefinitionExists && CanAssignPhotometry;

    /// <summary>
    /// These values come from the file as read, so edits never change them.
    /// </summary>
    public int OriginalLampCount => _OriginalPhotometry?.LampCount ?? 0;
    public double OriginalLampLumens => _OriginalPhotometry?.LampLumens ?? 0;
    public double OriginalInputWatts => _OriginalPhotometry?.InputWatts ?? 0;
    public double OriginalBallastFactor => _OriginalPhotometry?.BallastFactor ?? 1;
    public double OriginalTotalLampLumens => _OriginalPhotometry?.TotalLampLumens ?? 0;
    public double OriginalLuminaireLumens => _OriginalPhotometry?.LuminaireLumens ?? 0;
    public double OriginalEfficiency => _OriginalPhotometry?.Efficiency ?? 0;
    public double OriginalLuminousLength => _OriginalPhotometry?.LuminousLength ?? 0;
    public double OriginalLuminousWidth => _OriginalPhotometry?.LuminousWidth ?? 0;
    public double OriginalLuminousHeight => _OriginalPhotometry?.LuminousHeight ?? 0;

    /// <summary>
    /// These values come from the current definition, so they reflect edits only after Update() has
    /// rebuilt it.
    /// </summary>
    public double TotalLampLumens => SourceDefinition?.ModifiedPhotometry.TotalLampLumens ?? 0;
    public double LuminaireLumens => SourceDefinition?.ModifiedPhotometry.LuminaireLumens ?? 0;
    public double Efficiency => SourceDefinition?.ModifiedPhotometry.Efficiency ?? 0;

    /// <summary>
    /// Absolute photometry (negative lamp lumens) has no lamp lumens to show.
    /// </summary>
    public bool IsAbsolutePhotometry => OriginalLampLumens < 0;

    /// <summary>
    /// Returns null for relative photometry.
    /// </summary>
    public string AbsolutePhotometryTextOverride => IsAbsolutePhotometry ? UI.ControlExtensions.LocalizeOrDefault("Absolute") : null;


    /// <summary>
    /// With no photometry loaded this is a default classification. Otherwise it classifies the
    /// modified photometry, falling back to the original when there is no definition.
    /// </summary>
    public PhotometricClassification PhotometricClassification => _OriginalPhotometry == null ? new PhotometricClassification() : new PhotometricClassification(SourceDefinition?.ModifiedPhotometry ?? _OriginalPhotometry);

    /// <summary>
    /// Angles and the maximum-intensity direction come from the original photometry, unaffected by
    /// edits.
    /// </summary>
    public ImmutableArray<double> HorizontalAngles => _OriginalPhotometry?.HorizontalAngles ?? ImmutableArray<double>.Empty;
    public ImmutableArray<double> VerticalAngles => _OriginalPhotometry?.VerticalAngles ?? ImmutableArray<double>.Empty;
    public double MaxCandelaHorizontalAngle => _OriginalPhotometry?.MaximumIntensityCoordinate.HorizontalAngle ?? 0;
    public double MaxCandelaVerticalAngle => _OriginalPhotometry?.MaximumIntensityCoordinate.VerticalAngle ?? 0;

    #endregion

    #region Loading

    /// <summary>
    /// Makes the source definition again from the edited values.
    /// </summary>
    public void Update()
    {
        // Passes the original photometry along with every edited value. The three luminous
        // dimensions are packed into a Vector3 in the order length, width, height.
        SourceDefinition = _OriginalPhotometry == null ? null : new SourceDefinition(_OriginalPhotometry, LightLossFactors, LampCount, LampLumens, ProrationFactor, InputWatts,
            new Vector3(LuminousLength, LuminousWidth, LuminousHeight), Color, ColorFactor, ColorTemperature);
        // Setting SourceDefinition raises only its own event, so the computed totals and
        // classification need this broad refresh.
        RaiseDerived();
    }

    /// <summary>
    /// Shows a luminaire type, editable.
    /// </summary>
    public void Update(LuminaireFamilySymbol symbol)
    {
        // Set before Load so that the refresh at the end of Load reports OtherDefinitionExists
        // with the new value; this property raises no event of its own.
        CanAssignPhotometry = true;
        Load(symbol, symbol.SourceDefinition, symbol.PhotometricFileName);
    }

    /// <summary>
    /// Shows one light source of an instance, with its type's values.
    /// </summary>
    public void Update(FbxInstanceLightSourceRecord record)
    {
        CanAssignPhotometry = false;
        var symbol = record.Instance.Symbol;
        // Takes the instance's source at SourceIndex. An out-of-range index yields null and falls
        // back to the type's definition, and the file name falls back to the type's file in the
        // same way.
        var definition = record.Instance.LuminaireDefinition.Sources.ElementAtOrDefault(record.SourceIndex)?.Definition ?? symbol.SourceDefinition;
        Load(symbol, definition, record.Source?.PhotometricFileName ?? symbol.PhotometricFileName);
    }

    void Load(LuminaireFamilySymbol symbol, SourceDefinition definition, string fileName)
    {
        // Every edited value except InputWatts comes from the type, even when an instance light
        // source is shown. InputWatts comes from the definition and is 0 without one.
        _OriginalPhotometry = definition?.OriginalPhotometry;
        PhotometricFileName = fileName;
        Description = symbol.LightSourceDescription;
        LampCount = symbol.LampCount;
        LampLumens = symbol.LampLumens;
        ProrationFactor = symbol.ProrationFactor;
        InputWatts = definition?.InputWatts ?? 0;
        LightLossFactors = symbol.LightLossFactors;
        LuminousLength = symbol.LuminousLength;
        LuminousWidth = symbol.LuminousWidth;
        LuminousHeight = symbol.LuminousHeight;
        LuminousAreaDisplayMode = symbol.LuminousAreaDisplayMode;
        Color = symbol.Color;
        ColorFactor = symbol.ColorFactor;
        ColorFactorOverride = symbol.ColorFactorOverride;
        ColorTemperature = symbol.ColorTemperature;
        PhotosyntheticPhotonFlux = symbol.PhotosyntheticPhotonFlux;
        PhotosyntheticPhotonFluxFactor = symbol.PhotosyntheticPhotonFluxFactor;
        Horticulture = symbol.Horticulture;
        HorticultureOnly = symbol.HorticultureOnly;
        Emergency = symbol.Emergency;
        EmergencyOnly = symbol.EmergencyOnly;
        EmergencyOutputFactor = symbol.EmergencyOutputFactor;
        EmergencyPhotometricFileName = symbol.EmergencyPhotometricFileName;
        EmergencyPhotometricFileData = symbol.EmergencyPhotometricFileData;
        LuminaireNotes = symbol.Notes;
        // Assigned last, and taken as loaded rather than rebuilt through Update(). The setters
        // above only copied the type's stored values, so the loaded definition matches them.
        SourceDefinition = definition;
        RaiseDerived();
    }

    /// <summary>
    /// Shows nothing.
    /// </summary>
    public void Clear()
    {
        // Only the photometry, file name, description and definition are reset; the other edited
        // values keep whatever was last loaded.
        CanAssignPhotometry = false;
        _OriginalPhotometry = null;
        PhotometricFileName = null;
        Description = null;
        SourceDefinition = null;
        RaiseDerived();
    }

    /// <summary>
    /// An empty property name tells bindings that every property may have changed. This is how the
    /// derived properties, which raise nothing themselves, are refreshed.
    /// </summary>
    void RaiseDerived() => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(string.Empty));

    #endregion
}
