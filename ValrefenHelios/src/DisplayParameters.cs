/*
 * Holds the viewer's display settings for a solved environment as bindable properties, saved
 * through data contract serialization, and tells listeners when one changes. Every notice raised
 * through the OnPropertyChanged override either sets RefreshDisplay for the viewer or, between
 * BeginUpdate and EndUpdate, is only recorded so that EndUpdate can raise one notice for all of
 * them. Initialize supplies the defaults both on construction and before deserialization. Several
 * setters also announce the properties derived from them. The maximum-mode flags feed
 * UpdateMaximum, which copies the chosen maximum into the range that the false colours span.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Graphics.OpenGL;

namespace Valrefen.Helios
{
    /// <summary>
    /// How the viewer shows a solved environment: the engine's display settings (mode, light
    /// component, colour, exposure), the mesh overlays, and the calc points with their contours.
    /// Changes between BeginUpdate and EndUpdate are reported once.
    /// </summary>
    [DataContract(Namespace = "")]
    public class DisplayParameters : NotifyPropertyChangedBase
    {
        /// <summary>
        /// Depth of nested BeginUpdate calls; zero means notices go out at once.
        /// </summary>
        private int UpdateCount;
        /// <summary>
        /// Set when a notice was swallowed during an update; EndUpdate reads and then clears it.
        /// </summary>
        private bool ChangedDuringUpdate;

        /// <summary>
        /// While an update is open, the notice is dropped and only remembered, and RefreshDisplay
        /// is left alone. Outside an update, RefreshDisplay is set before listeners hear of the
        /// change, so a listener reacting to the notice already sees the flag.
        /// </summary>
        protected override void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            if (UpdateCount > 0)
            {
                ChangedDuringUpdate = true;
                return;
            }
            RefreshDisplay = true;
            base.OnPropertyChanged(propertyName);
        }

        /// <summary>
        /// Leaves Name null, so ToString gives an empty string.
        /// </summary>
        public DisplayParameters()
            : this(null)
        {
        }

        public DisplayParameters(string name)
        {
            Initialize();
            Name = name;
        }

        /// <summary>
        /// Writes the backing fields directly rather than through the properties, so setting the
        /// defaults raises no notices and leaves RefreshDisplay as it was. A new Renderer is made
        /// on each call.
        /// </summary>
        private void Initialize()
        {
            _Mode = HR_DisplayMode.RenderSmooth;
            _Exitance = HR_DisplayComponent.Composite;
            _Environment = HR_DisplayEnvironment.Interior;
            _Color = HR_DisplayColor.Default;
            _FalseColorInUse = HR_DisplayColor.Pseudocolor;
            _ColorMeshMode = HR_DisplayColor.Pseudocolor;
            _Exposure = 1;
            _Gamma = 2.2;
            _ColorTemperature = 6500;
            _Textures = true;
            _MeshMode = MeshOverlayMode.Default;
            _LuminousBoxMode = HR_LuminousBoxDisplayMode.Wireframe;
            _SkyDome = true;
            _Daylight = true;
            _CalcPoints = true;
            _CalcPointsColor = new Color4(1, 1, 1);
            _CalcPointsTextStyle = new FontSettings("Arial", 10);
            _CalcPointsSizeFactor = 1;
            _CalcPointsPrecisionMode = DisplayPrecisionMode.FixedDecimals;
            _CalcPointsPrecision = 1;
            _ContourStyles = new ContourStyles();
            Renderer = new Renderer("Helios Renderer");
        }

        /// <summary>
        /// Holds change notices until EndUpdate.
        /// </summary>
        public void BeginUpdate() => UpdateCount++;

        /// <summary>
        /// Ends an update; with notify, one notice reports the changes made during it.
        /// </summary>
        public void EndUpdate(bool notify)
        {
            // The counter never goes below zero, so an EndUpdate without a matching BeginUpdate
            // still reaches the flush below. Example: after two BeginUpdate calls, the first
            // EndUpdate brings the count to 1 and returns; the second brings it to 0 and flushes.
            if (UpdateCount > 0) UpdateCount--;
            if (UpdateCount > 0) return;
            // The flag is cleared whatever notify is, so with notify false the changes of the
            // update raise no notice and do not set RefreshDisplay.
            bool changed = ChangedDuringUpdate;
            ChangedDuringUpdate = false;
            // An empty property name is the INotifyPropertyChanged way of saying any property may
            // have changed. Because the count is now zero, this call also sets RefreshDisplay.
            if (notify && changed) OnPropertyChanged(string.Empty);
        }

        [DataMember] public string Name { get; set; }

        /// <summary>
        /// Set by a change, cleared by the viewer once it redrew.
        /// </summary>
        public bool RefreshDisplay { get; set; }
        public bool SuppressAutomaticZoomExtents { get; set; }

        // Drawing state: the engine's display lists and the scene node they draw into.
        public int HeliosDisplayListIndex { get; set; }
        public int OverlayDisplayListIndex { get; set; }
        public Renderer Renderer { get; set; }

        // The engine's display

        private HR_DisplayMode _Mode;
        [DataMember] public HR_DisplayMode Mode { get => _Mode; set => SetProperty(ref _Mode, value); }

        private HR_DisplayComponent _Exitance;
        [DataMember] public HR_DisplayComponent Exitance { get => _Exitance; set => SetProperty(ref _Exitance, value); }

        private HR_DisplayEnvironment _Environment;
        [DataMember] public HR_DisplayEnvironment Environment { get => _Environment; set => SetProperty(ref _Environment, value); }

        private HR_DisplayColor _Color;
        // The false colour last in use, which switching false colour on restores.
        private HR_DisplayColor _FalseColorInUse;
        [DataMember]
        public HR_DisplayColor Color
        {
            get => _Color;
            set
            {
                // Nothing else runs when the value is unchanged. Only a false colour is
                // remembered, so switching to Default keeps the last false colour for FalseColor
                // to restore.
                if (!SetProperty(ref _Color, value)) return;
                if (value != HR_DisplayColor.Default) _FalseColorInUse = value;
                // The option, scale and tooltip properties are computed from Color, so each is
                // announced here for bindings to read again.
                OnPropertyChanged(nameof(Pseudocolor));
                OnPropertyChanged(nameof(Grayscale));
                OnPropertyChanged(nameof(FalseColor));
                OnPropertyChanged(nameof(ShowScaleEnabled));
                OnPropertyChanged(nameof(ShowScaleToolTip));
            }
        }

        // Pseudocolor and Grayscale are options: clearing one leaves the colour to the other. The colour
        // button writing back what it re-read changes nothing, so Grayscale stays Grayscale.
        public bool Pseudocolor { get => Color == HR_DisplayColor.Pseudocolor; set { if (value) Color = HR_DisplayColor.Pseudocolor; } }
        public bool Grayscale { get => Color == HR_DisplayColor.Grayscale; set { if (value) Color = HR_DisplayColor.Grayscale; } }
        /// <summary>
        /// Acts only when the state flips. Example: setting Color to Grayscale also stores
        /// Grayscale as the colour in use; FalseColor = false then sets Default and keeps that
        /// stored value; FalseColor = true sets Grayscale again, not Pseudocolor.
        /// </summary>
        public bool FalseColor { get => Color != HR_DisplayColor.Default; set { if (value != FalseColor) Color = value ? _FalseColorInUse : HR_DisplayColor.Default; } }

        private HR_DisplayColor _ColorMeshMode;
        [DataMember] public HR_DisplayColor ColorMeshMode { get => _ColorMeshMode; set => SetProperty(ref _ColorMeshMode, value); }

        private double _Exposure;
        [DataMember] public double Exposure { get => _Exposure; set => SetProperty(ref _Exposure, value); }
        /// <summary>
        /// Exposure and gamma can be adjusted only while no false colour is applied.
        /// </summary>
        public bool ExposureEnabled => !FalseColor;

        private double _Gamma;
        [DataMember] public double Gamma { get => _Gamma; set => SetProperty(ref _Gamma, value); }
        /// <summary>
        /// The gamma the engine displays with; false colours take none.
        /// </summary>
        public double DisplayGamma => FalseColor ? 1 : Gamma;
        public bool GammaEnabled => !FalseColor;

        private ColorTemperatureMode _ColorTemperatureMode;
        [DataMember]
        public ColorTemperatureMode ColorTemperatureMode
        {
            get => _ColorTemperatureMode;
            // ColorTemperatureReadOnly depends on the mode, so it is announced along with it.
            set { if (SetProperty(ref _ColorTemperatureMode, value)) OnPropertyChanged(nameof(ColorTemperatureReadOnly)); }
        }

        private double _ColorTemperature;
        [DataMember] public double ColorTemperature { get => _ColorTemperature; set => SetProperty(ref _ColorTemperature, value); }
        /// <summary>
        /// Only the Custom mode lets the temperature be edited.
        /// </summary>
        public bool ColorTemperatureReadOnly => ColorTemperatureMode != ColorTemperatureMode.Custom;

        private bool _Textures;
        [DataMember] public bool Textures { get => _Textures; set => SetProperty(ref _Textures, value); }

        private bool _IlluminanceMode;
        /// <summary>
        /// Shows illuminance rather than luminance.
        /// </summary>
        [DataMember]
        public bool IlluminanceMode
        {
            get => _IlluminanceMode;
            // Switching the quantity announces LuminanceMode and applies again the maximum chosen
            // for the quantity now shown.
            set { if (SetProperty(ref _IlluminanceMode, value)) { OnPropertyChanged(nameof(LuminanceMode)); UpdateMaximum(); } }
        }

        /// <summary>
        /// The inverse view of IlluminanceMode; it stores nothing of its own.
        /// </summary>
        public bool LuminanceMode { get => !IlluminanceMode; set => IlluminanceMode = !value; }

        // The range the false colours span, and what the environment reaches.
        private double _MaximumLuminance;
        [DataMember] public double MaximumLuminance { get => _MaximumLuminance; set => SetProperty(ref _MaximumLuminance, value); }

        private double _MaximumIlluminance;
        [DataMember] public double MaximumIlluminance { get => _MaximumIlluminance; set => SetProperty(ref _MaximumIlluminance, value); }

        private bool _ApplyMaximum;
        [DataMember] public bool ApplyMaximum { get => _ApplyMaximum; set => SetProperty(ref _ApplyMaximum, value); }

        /// <summary>
        /// These extremes are plain properties that raise no notice and are not saved.
        /// UpdateMaximum reads them only when it runs, so changing them does not move
        /// MaximumLuminance or MaximumIlluminance until a mode, a custom value or the shown
        /// quantity changes.
        /// </summary>
        public double InteriorMaximumLuminance { get; set; }
        public double ExteriorMaximumLuminance { get; set; }
        public double InteriorMaximumIlluminance { get; set; }
        public double ExteriorMaximumIlluminance { get; set; }

        // Which maximum the false colours span, per quantity: the environment's own range
        // (ApplyMaximumMode.None), its interior or exterior maximum, or a custom value.
        [DataMember] private ApplyMaximumMode _IlluminanceMaximumMode;
        /// <summary>
        /// Both mode fields are private yet are data members, so the chosen modes are saved while
        /// the eight Apply flags derived from them are not.
        /// </summary>
        [DataMember] private ApplyMaximumMode _LuminanceMaximumMode;

        private double _CustomMaximumIlluminance;
        /// <summary>
        /// A new custom value goes through UpdateMaximum at once, but it only changes the range
        /// when its quantity is shown and that quantity's mode is Custom.
        /// </summary>
        [DataMember] public double CustomMaximumIlluminance { get => _CustomMaximumIlluminance; set { if (SetProperty(ref _CustomMaximumIlluminance, value)) UpdateMaximum(); } }

        private double _CustomMaximumLuminance;
        [DataMember] public double CustomMaximumLuminance { get => _CustomMaximumLuminance; set { if (SetProperty(ref _CustomMaximumLuminance, value)) UpdateMaximum(); } }

        // The choices are exclusive: unchecking the chosen one keeps it and announces it again, so
        // its check box shows it checked.
        public bool ApplyDefaultMaximumIlluminance { get => _IlluminanceMaximumMode == ApplyMaximumMode.None; set => SetMaximumMode(ref _IlluminanceMaximumMode, value ? ApplyMaximumMode.None : _IlluminanceMaximumMode); }
        /// <summary>
        /// Example: with the illuminance mode Custom, setting this flag to false passes Custom
        /// back, so the field stays Custom, all eight flags are announced again and UpdateMaximum
        /// applies the custom value again.
        /// </summary>
        public bool ApplyInteriorMaximumIlluminance { get => _IlluminanceMaximumMode == ApplyMaximumMode.Interior; set => SetMaximumMode(ref _IlluminanceMaximumMode, value ? ApplyMaximumMode.Interior : _IlluminanceMaximumMode); }
        public bool ApplyExteriorMaximumIlluminance { get => _IlluminanceMaximumMode == ApplyMaximumMode.Exterior; set => SetMaximumMode(ref _IlluminanceMaximumMode, value ? ApplyMaximumMode.Exterior : _IlluminanceMaximumMode); }
        public bool ApplyCustomMaximumIlluminance { get => _IlluminanceMaximumMode == ApplyMaximumMode.Custom; set => SetMaximumMode(ref _IlluminanceMaximumMode, value ? ApplyMaximumMode.Custom : _IlluminanceMaximumMode); }
        public bool ApplyDefaultMaximumLuminance { get => _LuminanceMaximumMode == ApplyMaximumMode.None; set => SetMaximumMode(ref _LuminanceMaximumMode, value ? ApplyMaximumMode.None : _LuminanceMaximumMode); }
        public bool ApplyInteriorMaximumLuminance { get => _LuminanceMaximumMode == ApplyMaximumMode.Interior; set => SetMaximumMode(ref _LuminanceMaximumMode, value ? ApplyMaximumMode.Interior : _LuminanceMaximumMode); }
        public bool ApplyExteriorMaximumLuminance { get => _LuminanceMaximumMode == ApplyMaximumMode.Exterior; set => SetMaximumMode(ref _LuminanceMaximumMode, value ? ApplyMaximumMode.Exterior : _LuminanceMaximumMode); }
        public bool ApplyCustomMaximumLuminance { get => _LuminanceMaximumMode == ApplyMaximumMode.Custom; set => SetMaximumMode(ref _LuminanceMaximumMode, value ? ApplyMaximumMode.Custom : _LuminanceMaximumMode); }

        private void SetMaximumMode(ref ApplyMaximumMode field, ApplyMaximumMode mode)
        {
            // Assigned without a change check, so every call, even one with the same mode,
            // announces the flags and applies the maximum again.
            field = mode;
            // All eight flags of both quantities are announced, because choosing one mode clears
            // the other flags of its quantity and bindings must read them all again.
            foreach (var name in new[] { nameof(ApplyDefaultMaximumIlluminance), nameof(ApplyInteriorMaximumIlluminance), nameof(ApplyExteriorMaximumIlluminance), nameof(ApplyCustomMaximumIlluminance), nameof(ApplyDefaultMaximumLuminance), nameof(ApplyInteriorMaximumLuminance), nameof(ApplyExteriorMaximumLuminance), nameof(ApplyCustomMaximumLuminance) })
                OnPropertyChanged(name);
            UpdateMaximum();
        }

        /// <summary>
        /// Applies the chosen maximum of the quantity shown; with the default range the engine
        /// keeps its own.
        /// </summary>
        private void UpdateMaximum()
        {
            // Only the shown quantity's mode and maximum are used; the other quantity's maximum is
            // left as it was until it is shown.
            var mode = IlluminanceMode ? _IlluminanceMaximumMode : _LuminanceMaximumMode;
            // ApplyMaximum becomes false only for the None mode.
            ApplyMaximum = mode != ApplyMaximumMode.None;
            // For None, the maximum is assigned its own value, so it keeps whatever it last held.
            // Example: with illuminance shown, mode Interior and InteriorMaximumIlluminance 500,
            // ApplyMaximum becomes true and MaximumIlluminance, and with it RangeMaximum, becomes
            // 500.
            if (IlluminanceMode)
                MaximumIlluminance = mode == ApplyMaximumMode.Custom ? CustomMaximumIlluminance : mode == ApplyMaximumMode.Interior ? InteriorMaximumIlluminance : mode == ApplyMaximumMode.Exterior ? ExteriorMaximumIlluminance : MaximumIlluminance;
            else
                MaximumLuminance = mode == ApplyMaximumMode.Custom ? CustomMaximumLuminance : mode == ApplyMaximumMode.Interior ? InteriorMaximumLuminance : mode == ApplyMaximumMode.Exterior ? ExteriorMaximumLuminance : MaximumLuminance;
        }

        public double RangeMinimum => 0;
        /// <summary>
        /// The upper end follows the shown quantity, while the lower end stays fixed at zero.
        /// </summary>
        public double RangeMaximum => IlluminanceMode ? MaximumIlluminance : MaximumLuminance;

        /// <summary>
        /// The unit in the text comes from Units.Lux, not from IlluminanceUnits.
        /// </summary>
        public string IlluminanceText => $"Illuminance ({Units.Lux.ToString()})";
        public string LuminanceText => "Luminance (cd/m²)";

        private bool _ShowLinearScale = true;
        [DataMember]
        public bool ShowLinearScale
        {
            get => _ShowLinearScale;
            // ShowPowerLawScale is its inverse, so it is announced along with it.
            set { if (SetProperty(ref _ShowLinearScale, value)) OnPropertyChanged(nameof(ShowPowerLawScale)); }
        }

        public bool ShowPowerLawScale { get => !ShowLinearScale; set => ShowLinearScale = !value; }
        /// <summary>
        /// The scale settings apply to false colours only; the Color setter announces both of these
        /// when the colour changes.
        /// </summary>
        public bool ShowScaleEnabled => FalseColor;
        public string ShowScaleToolTip => ShowScaleEnabled ? "Colour scale of the false colours" : "Shown with false colours only";

        // Mesh overlays

        private bool _MeshOverlayEnabled;
        [DataMember] public bool MeshOverlayEnabled { get => _MeshOverlayEnabled; set => SetProperty(ref _MeshOverlayEnabled, value); }

        private MeshOverlayMode _MeshMode;
        [DataMember]
        public MeshOverlayMode MeshMode
        {
            get => _MeshMode;
            set
            {
                // An unchanged mode announces nothing. Otherwise the three option flags are
                // announced, because each is computed from MeshMode.
                if (!SetProperty(ref _MeshMode, value)) return;
                OnPropertyChanged(nameof(DefaultMeshOverlay));
                OnPropertyChanged(nameof(FalseColorMeshOverlay));
                OnPropertyChanged(nameof(PatchElementMeshOverlay));
            }
        }

        /// <summary>
        /// Option flags that work like the colour ones: setting one to false is ignored, so one of
        /// the three always stays selected.
        /// </summary>
        public bool DefaultMeshOverlay { get => MeshMode == MeshOverlayMode.Default; set { if (value) MeshMode = MeshOverlayMode.Default; } }
        public bool FalseColorMeshOverlay { get => MeshMode == MeshOverlayMode.FalseColor; set { if (value) MeshMode = MeshOverlayMode.FalseColor; } }
        public bool PatchElementMeshOverlay { get => MeshMode == MeshOverlayMode.PatchElement; set { if (value) MeshMode = MeshOverlayMode.PatchElement; } }

        // Daylight and helpers

        private bool _SkyDome;
        [DataMember] public bool SkyDome { get => _SkyDome; set => SetProperty(ref _SkyDome, value); }

        private bool _Daylight;
        [DataMember] public bool Daylight { get => _Daylight; set => SetProperty(ref _Daylight, value); }

        private bool _TransitionSurfaceOrientaionVectors;
        [DataMember] public bool TransitionSurfaceOrientaionVectors { get => _TransitionSurfaceOrientaionVectors; set => SetProperty(ref _TransitionSurfaceOrientaionVectors, value); }

        private bool _LuminousBox;
        [DataMember] public bool LuminousBox { get => _LuminousBox; set => SetProperty(ref _LuminousBox, value); }

        private HR_LuminousBoxDisplayMode _LuminousBoxMode;
        [DataMember] public HR_LuminousBoxDisplayMode LuminousBoxMode { get => _LuminousBoxMode; set => SetProperty(ref _LuminousBoxMode, value); }

        private bool _AnnualDaylightMeters;
        [DataMember] public bool AnnualDaylightMeters { get => _AnnualDaylightMeters; set => SetProperty(ref _AnnualDaylightMeters, value); }

        private bool _ExcludeBlackPolygons;
        [DataMember] public bool ExcludeBlackPolygons { get => _ExcludeBlackPolygons; set => SetProperty(ref _ExcludeBlackPolygons, value); }

        private DaylightSample _Sample;
        [DataMember] public DaylightSample Sample { get => _Sample; set => SetProperty(ref _Sample, value); }

        /// <summary>
        /// A plain property that raises no notice and is not saved.
        /// </summary>
        public bool HorticultureEnviornment { get; set; }

        // Calc points

        private bool _CalcPoints;
        [DataMember] public bool CalcPoints { get => _CalcPoints; set => SetProperty(ref _CalcPoints, value); }

        private Metric _CalcPointsMetric;
        [DataMember]
        public Metric CalcPointsMetric
        {
            get => _CalcPointsMetric;
            // ShowMetric depends on the metric, so it is announced along with it.
            set { if (SetProperty(ref _CalcPointsMetric, value)) OnPropertyChanged(nameof(ShowMetric)); }
        }

        /// <summary>
        /// False only for Metric.None.
        /// </summary>
        public bool ShowMetric => CalcPointsMetric != Metric.None;

        private FontSettings _CalcPointsTextStyle;
        [DataMember] public FontSettings CalcPointsTextStyle { get => _CalcPointsTextStyle; set => SetProperty(ref _CalcPointsTextStyle, value); }

        /// <summary>
        /// Unlike its neighbours, the suffix property carries no DataMember, so the suffix is not
        /// saved with the other settings.
        /// </summary>
        private string _CalcPointsMetricSuffix;
        /// <summary>
        /// Text after the metric's name in the legend.
        /// </summary>
        public string CalcPointsMetricSuffix { get => _CalcPointsMetricSuffix; set => SetProperty(ref _CalcPointsMetricSuffix, value); }

        private Color4 _CalcPointsColor;
        [DataMember] public Color4 CalcPointsColor { get => _CalcPointsColor; set => SetProperty(ref _CalcPointsColor, value); }

        private double _CalcPointsSizeFactor;
        [DataMember] public double CalcPointsSizeFactor { get => _CalcPointsSizeFactor; set => SetProperty(ref _CalcPointsSizeFactor, value); }

        private DisplayPrecisionMode _CalcPointsPrecisionMode;
        [DataMember] public DisplayPrecisionMode CalcPointsPrecisionMode { get => _CalcPointsPrecisionMode; set => SetProperty(ref _CalcPointsPrecisionMode, value); }

        private int _CalcPointsPrecision;
        [DataMember] public int CalcPointsPrecision { get => _CalcPointsPrecision; set => SetProperty(ref _CalcPointsPrecision, value); }

        private Units _IlluminanceUnits;
        [DataMember] public Units IlluminanceUnits { get => _IlluminanceUnits; set => SetProperty(ref _IlluminanceUnits, value); }

        private ContourStyles _ContourStyles;
        [DataMember] public ContourStyles ContourStyles { get => _ContourStyles; set => SetProperty(ref _ContourStyles, value); }

        private bool _ShowContours;
        [DataMember] public bool ShowContours { get => _ShowContours; set => SetProperty(ref _ShowContours, value); }

        private bool _ShowIsolines;
        [DataMember] public bool ShowIsolines { get => _ShowIsolines; set => SetProperty(ref _ShowIsolines, value); }

        private bool _ShowSpatialMaps;
        [DataMember] public bool ShowSpatialMaps { get => _ShowSpatialMaps; set => SetProperty(ref _ShowSpatialMaps, value); }

        private bool _ShowMarkPoints;
        [DataMember] public bool ShowMarkPoints { get => _ShowMarkPoints; set => SetProperty(ref _ShowMarkPoints, value); }

        private bool _ShowMeterIndicators;
        [DataMember] public bool ShowMeterIndicators { get => _ShowMeterIndicators; set => SetProperty(ref _ShowMeterIndicators, value); }

        /// <summary>
        /// Adds the legend of the shown contour colours to the view.
        /// </summary>
        public void AddLabelsAndColorScaleOverlay(ViewRenderer viewRenderer)
        {
            // No legend is added when contours are hidden, when no styles exist, when the current
            // metric has no style or when its style is null. TryGetValue keeps a missing metric
            // from throwing.
            if (!ShowContours || ContourStyles == null || !ContourStyles.Styles.TryGetValue(CalcPointsMetric, out var style) || style == null)
                return;
            // The legend has one line: the metric's name followed by the suffix. A null suffix
            // adds nothing, because C# concatenation treats null as empty.
            var lines = new List<string> { CalcPointsMetric.ToString() + CalcPointsMetricSuffix };
            // The legend text uses the calc point font and colour, and its numbers follow the calc
            // point precision mode and digits.
            viewRenderer.AddOverlay(ColorMapLegend.CreateOverlay(lines, new TextStyle(CalcPointsTextStyle, CalcPointsColor), style.CreateColorMap(1), CalcPointsPrecisionMode, CalcPointsPrecision, false, new Color4(0, 0, 0, 0)));
        }

        /// <summary>
        /// Gives an empty string rather than null when no name was set.
        /// </summary>
        public override string ToString() => Name ?? "";

        /// <summary>
        /// Data contract deserialization creates the object without running a constructor or field
        /// initializers. Initialize therefore gives the fields it covers their defaults first;
        /// values found in the data then overwrite them, and members absent from the data keep
        /// these defaults.
        /// </summary>
        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
            Initialize();
        }
    }
}
