using System;
using System.Runtime.Versioning;
using System.ComponentModel;
using System.Runtime.Serialization;

using Valrefen.Core;
using Valrefen.Graphics.OpenGL;

namespace Valrefen.Helios;

/// <summary>
/// Defines how daylight analysis results are displayed.
/// </summary>
[SupportedOSPlatform("windows")]
[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class AnnualDaylightResultsDisplaySettings : IEquatable<AnnualDaylightResultsDisplaySettings>
{
    /// <summary>
    /// The data contract serializer sets these fields without running a constructor or the field
    /// initializers below. A member missing from stored data keeps its type's default (null, false
    /// or zero), not the default written here.
    /// </summary>
    [DataMember(Name = "Metric")]
    DaylightMetric _Metric;
    [DataMember(Name = "ShowScheduleEditor")]
    bool _ShowScheduleEditor;
    /// <summary>
    /// Not a data member. Every copy clears it, and GetHashCode fills it on first use.
    /// </summary>
    int? _hashCodeCache;
    [DataMember(Name = "Sample")]
    DaylightSample _Sample = new DaylightSample(Month: 12, DayOfMonth: 21, Hour: 11, Minute: 30);
    [DataMember(Name = "RenderingSettings")]
    DisplayParameters _RenderingSettings = new();
    [DataMember(Name = "Viewpoint")]
    Viewpoint _Viewpoint = new(DefaultView.SouthEast);
    [DataMember(Name = "ViewerDisplaySettings")]
    DisplaySettings _ViewerDisplaySettings = new() { BackgroundColor = HeliosStandalone.DefaultBackgroundColor };
    [DataMember(Name = "TemporalMapType")]
    DaylightTemporalMapType _TemporalMapType = DaylightTemporalMapType.AverageHourly;
    [DataMember(Name = "IlluminanceUnits")]
    Units _IlluminanceUnits = Units.Lux;
    [DataMember(Name = "DaylightSavingTime")]
    DaylightSavingTimeSettings _DaylightSavingTime = new();
    [DataMember(Name = "ShowCalcPoints")]
    bool _ShowCalcPoints = true;
    /// <summary>
    /// The stored name stays ShowSpatialMaps while the field is _ShowContours. Changing this Name
    /// would stop existing files from restoring the flag.
    /// </summary>
    [DataMember(Name = "ShowSpatialMaps")]
    bool _ShowContours = true;
    [DataMember(Name = "TitleFont")]
    FontSettings _TitleFont = new("Segoe UI", 18);
    [DataMember(Name = "FieldFont")]
    FontSettings _FieldFont = new("Segoe UI", 12);
    [DataMember(Name = "ImageSize")]
    Vector2 _ImageSize = new(1024, 1024);

    /// <summary>
    /// Initializes a new instance of the <see cref="AnnualDaylightResultsDisplaySettings"/> class.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings()
    {
        // The field initializers have already run here, so their defaults are pushed into
        // RenderingSettings.
        Initialize();
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="AnnualDaylightResultsDisplaySettings"/> class.
    /// </summary>
    /// <param name="sample">The time-of-day of graphical display results.</param>
    /// <param name="renderingSettings">The rendering parameters.</param>
    /// <param name="viewpoint">The displayed viewpoint.</param>
    /// <param name="viewerDisplaySettings">The computer graphic display parameters.</param>
    /// <param name="showCalcPoints"><c>true</c>, if calc points are visible; otherwise,<c>false</c>.</param>
    /// <param name="showSpatialMaps"><c>true</c>, if spatial maps are visible; otherwise <c>false</c>.</param>
    public AnnualDaylightResultsDisplaySettings(
        DaylightMetric metric,
        DaylightSample sample,
        DisplayParameters renderingSettings,
        Viewpoint viewpoint,
        DisplaySettings viewerDisplaySettings,
        DaylightTemporalMapType temporalMapType,
        Units illuminanceUnits,
        DaylightSavingTimeSettings daylightSavingTime,
        DaylightSample daylightSavingTimeBegin,
        DaylightSample daylightSavingTimeEnd,
        bool showCalcPoints,
        bool showSpatialMaps,
        bool showScheduleEditor,
        FontSettings titleFont,
        FontSettings fieldFont,
        Vector2 imageSize
        )
    {
        _Metric = metric;
        _Sample = sample;
        _RenderingSettings = renderingSettings;
        _Viewpoint = viewpoint;
        _ViewerDisplaySettings = viewerDisplaySettings;
        _TemporalMapType = temporalMapType;
        _IlluminanceUnits = illuminanceUnits;
        _DaylightSavingTime = daylightSavingTime;
        _ShowCalcPoints = showCalcPoints;
        _ShowContours = showSpatialMaps;
        _ShowScheduleEditor = showScheduleEditor;
        _TitleFont = titleFont;
        _FieldFont = fieldFont;
        _ImageSize = imageSize;
        // This must follow every assignment above, because Initialize reads the new values through
        // the properties.
        Initialize();
    }

    /// <summary>
    /// Copies the metric, units, sample and visibility flags into RenderingSettings. It writes into
    /// that instance itself, which is the object passed to the constructor. It runs only from the
    /// constructors, not from the With methods or deserialization.
    /// </summary>
    void Initialize()
    {
        RenderingSettings.CalcPointsMetric = Metric.ToMetric();
        RenderingSettings.IlluminanceUnits = IlluminanceUnits;
        RenderingSettings.Sample = Sample;
        RenderingSettings.CalcPoints = ShowCalcPoints;
        RenderingSettings.ShowContours = ShowContours;
    }

    AnnualDaylightResultsDisplaySettings ShallowCopyWith(Action<AnnualDaylightResultsDisplaySettings> action)
    {
        // The clone shares every reference-typed field with the source, including
        // RenderingSettings, whose properties Initialize writes.
        var copy = (AnnualDaylightResultsDisplaySettings)MemberwiseClone();
        // The clone carries the source's cached hash. Clearing it before the change keeps a stale
        // value from surviving into the copy.
        copy._hashCodeCache = null;
        action(copy);
        return copy;
    }

    /// <summary>
    /// Gets the daylight metric.
    /// </summary>
    public DaylightMetric Metric => _Metric;

    /// <summary>
    /// Returns a copy with the given daylight metric.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithMetric(DaylightMetric value)
        => ShallowCopyWith(copy => copy._Metric = value);

    /// <summary>
    /// Gets the time-of-day of graphical display results.
    /// </summary>
    public DaylightSample Sample => _Sample;

    /// <summary>
    /// Returns a copy with the given sample.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithSample(DaylightSample value)
        => ShallowCopyWith(copy => copy._Sample = value);

    /// <summary>
    /// Gets the rendering parameters.
    /// </summary>
    public DisplayParameters RenderingSettings => _RenderingSettings;

    /// <summary>
    /// Returns a copy with the given rendering parameters.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithRenderingSettings(DisplayParameters value)
        => ShallowCopyWith(copy => copy._RenderingSettings = value);

    /// <summary>
    /// Gets the displayed viewpoint.
    /// </summary>
    public Viewpoint Viewpoint => _Viewpoint;

    /// <summary>
    /// Returns a copy with the given viewpoint.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithViewpoint(Viewpoint value)
        => ShallowCopyWith(copy => copy._Viewpoint = value);

    /// <summary>
    /// Gets the computer graphic display parameters.
    /// </summary>
    public DisplaySettings ViewerDisplaySettings => _ViewerDisplaySettings;

    /// <summary>
    /// Returns a copy with the given viewer display settings.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithViewerDisplaySettings(DisplaySettings value)
        => ShallowCopyWith(copy => copy._ViewerDisplaySettings = value);

    /// <summary>
    /// Gets the temporal map type.
    /// </summary>
    public DaylightTemporalMapType TemporalMapType => _TemporalMapType;

    /// <summary>
    /// Returns a copy with the given temporal map type.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithTemporalMapType(DaylightTemporalMapType value)
        => ShallowCopyWith(copy => copy._TemporalMapType = value);

    /// <summary>
    /// Gets the illuminance units.
    /// </summary>
    public Units IlluminanceUnits => _IlluminanceUnits;

    /// <summary>
    /// Returns a copy with the given illuminance units.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithIlluminanceUnits(Units value)
        => ShallowCopyWith(copy => copy._IlluminanceUnits = value);

    /// <summary>
    /// Gets the daylight saving time settings.
    /// </summary>
    public DaylightSavingTimeSettings DaylightSavingTime => _DaylightSavingTime;

    /// <summary>
    /// Returns a copy with the given daylight saving time settings.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithDaylightSavingTime(DaylightSavingTimeSettings value)
        => ShallowCopyWith(copy => copy._DaylightSavingTime = value);

    /// <summary>
    /// Gets a value indicating whether calc points are visible.
    /// </summary>
    public bool ShowCalcPoints => _ShowCalcPoints;

    /// <summary>
    /// Returns a copy with the given calc point visibility.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithShowCalcPoints(bool value)
        => ShallowCopyWith(copy => copy._ShowCalcPoints = value);

    /// <summary>
    /// Gets a value indicating whether spatial maps are visible.
    /// </summary>
    public bool ShowContours => _ShowContours;

    /// <summary>
    /// Returns a copy with the given spatial map visibility.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithShowContours(bool value)
        => ShallowCopyWith(copy => copy._ShowContours = value);

    /// <summary>
    /// Gets a value indicating whether the schedule editor is shown.
    /// </summary>
    public bool ShowScheduleEditor => _ShowScheduleEditor;

    /// <summary>
    /// Returns a copy with the given schedule editor visibility.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithShowScheduleEditor(bool value)
        => ShallowCopyWith(copy => copy._ShowScheduleEditor = value);

    /// <summary>
    /// Gets the title font.
    /// </summary>
    public FontSettings TitleFont => _TitleFont;

    /// <summary>
    /// Returns a copy with the given title font.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithTitleFont(FontSettings value)
        => ShallowCopyWith(copy => copy._TitleFont = value);

    /// <summary>
    /// Gets the field font.
    /// </summary>
    public FontSettings FieldFont => _FieldFont;

    /// <summary>
    /// Returns a copy with the given field font.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithFieldFont(FontSettings value)
        => ShallowCopyWith(copy => copy._FieldFont = value);

    /// <summary>
    /// Gets the image size.
    /// </summary>
    public Vector2 ImageSize => _ImageSize;

    /// <summary>
    /// Returns a copy with the given image size.
    /// </summary>
    public AnnualDaylightResultsDisplaySettings WithImageSize(Vector2 value)
        => ShallowCopyWith(copy => copy._ImageSize = value);

    /// <inheritdoc/>
    public bool Equals(AnnualDaylightResultsDisplaySettings? other)
    {
        if (ReferenceEquals(this, other))
            return true;
        if (other is null)
            return false;

        // Every data member is compared. A new member belongs both here and in GetHashCode; one
        // that is hashed but not compared would let equal instances hash differently.
        var comparer = new MemberwiseSingleObjectComparer();
        return comparer.Equals(_Metric, other._Metric)
            && comparer.Equals(_Sample, other._Sample)
            && comparer.Equals(_RenderingSettings, other._RenderingSettings)
            && comparer.Equals(_Viewpoint, other._Viewpoint)
            && comparer.Equals(_ViewerDisplaySettings, other._ViewerDisplaySettings)
            && comparer.Equals(_TemporalMapType, other._TemporalMapType)
            && comparer.Equals(_IlluminanceUnits, other._IlluminanceUnits)
            && comparer.Equals(_DaylightSavingTime, other._DaylightSavingTime)
            && comparer.Equals(_ShowCalcPoints, other._ShowCalcPoints)
            && comparer.Equals(_ShowContours, other._ShowContours)
            && comparer.Equals(_ShowScheduleEditor, other._ShowScheduleEditor)
            && comparer.Equals(_TitleFont, other._TitleFont)
            && comparer.Equals(_FieldFont, other._FieldFont)
            && comparer.Equals(_ImageSize, other._ImageSize);
    }

    /// <inheritdoc/>
    public override bool Equals(object? obj) => Equals(obj as AnnualDaylightResultsDisplaySettings);

    /// <inheritdoc/>
    public override int GetHashCode()
    {
        // The cached value holds because fields are only written on a fresh copy, before that copy
        // is returned.
        if (_hashCodeCache.HasValue)
            return _hashCodeCache.Value;

        // Hashes the same fields, in the same order, that Equals compares. Fields passed through
        // HashOf give 0 when null, for example a reference field left unset by deserialization.
        int hash = HashCodeCreator.Create(new[]
        {
            _Metric.GetHashCode(),
            HashOf(_Sample),
            HashOf(_RenderingSettings),
            HashOf(_Viewpoint),
            HashOf(_ViewerDisplaySettings),
            _TemporalMapType.GetHashCode(),
            _IlluminanceUnits.GetHashCode(),
            HashOf(_DaylightSavingTime),
            _ShowCalcPoints.GetHashCode(),
            _ShowContours.GetHashCode(),
            _ShowScheduleEditor.GetHashCode(),
            HashOf(_TitleFont),
            HashOf(_FieldFont),
            HashOf(_ImageSize),
        });
        _hashCodeCache = hash;
        return hash;
    }

    /// <summary>
    /// Null maps to 0, so a missing member does not throw during hashing.
    /// </summary>
    static int HashOf(object? value) => value?.GetHashCode() ?? 0;
}
