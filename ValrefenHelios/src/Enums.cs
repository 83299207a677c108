namespace Valrefen.Helios;

/// <summary>
/// Specifies which model(s) to use for calculation of solar irradiance
/// </summary>
public enum CalculationToRun
{
    /// <summary>
    /// Specifies Solar Load Ratio to be calculated.
    /// </summary>
    SLR,

    /// <summary>
    /// Specifies American Solar Energy Society (ASES) model to be calculated.
    /// </summary>
    ASES,

    /// <summary>
    /// Specifies American Society of Heating, Refrigeration, and Air Conditioning Engineers (ASHRAE) model to be calculated.
    /// </summary>
    ASHRAE,

    /// <summary>
    /// Specifies all models to be calculated
    /// </summary>
    All
}

/// <summary>
/// Specifies the system of supporting objects used to cast shadows in radiosity calculation.
/// </summary>
public enum HeliosProjectType
{
    /// <summary>
    /// A string of projects is a series of discrete Helios wall projects sharing common outdoor ray-plane-intesection testers but may have different indoor environment configurations. 
    /// These projects use one common window.
    /// </summary>
    StringOfProjects,

    /// <summary>
    /// A wall project is a single Helios project containing composite surfaces in the indoor environment.
    /// </summary>
    Wall
}

/// <summary>
/// Specifies how the wall is oriented and therefore how directionality and cardinality of wall are to be interpreted.
/// </summary>
public enum CalculationOrientation
{
    /// <summary>
    /// Surface normal is horizontal with respect to the true north meridian.
    /// </summary>
    Vertical,

    /// <summary>
    /// Surface normal is vertical or parallel with the local down vector.
    /// </summary>
    Horizontal
}

/// <summary>
/// Specifies the algorithmic approach to solution development.
/// </summary>
public enum CalculationAlgorithm
{
    /// <summary>
    /// INCOMPLETE: This solution uses the center point of each CalcSurface as the calculation point.
    /// This method is the fastest and its fast computation is preferable if calculating values on a sub-surface basis is sufficient.
    /// </summary>
    CenterPoint,
    /// <summary>
    /// INCOMPLETE: This solution uses progressive calculation of points and super-sampling to achieve accurate results across the entire surface 
    /// without the need to pre-specify calculation point locations. 
    /// It is similar to path tracing by itself, but window displacement calculation is not part of this algorithmic method in Helios.
    /// </summary>
    AdaptiveSubdivision,
    /// <summary>
    /// In the case where the CalcPointMatrix setting in the Project/Environment settings panel has been specified to be 1x1, 
    /// the CenterPoint CalcMethod will be overridden and the progressive/adaptive version of the ASHRAE algorithm will be utilized.
    /// </summary>
    None
}

/// <summary>
/// Specifies whether the applicable calculation is in the process of running or is completed.
/// Also used as a more general Start/Pause/Resume command state machine for threading operations
/// </summary>
public enum CalculationControlState
{
    /// <summary>
    /// Used as a state machine value with enum values using normal math operator techniques.
    /// </summary>
    Start = -1,
    /// <summary>
    /// Indicates that the calculation is complete.
    /// </summary>
    Complete = 0,
    /// <summary>
    /// Indicates that the calculation has been paused but is not yet finished.
    /// </summary>
    Paused = 1,
    /// <summary>
    /// Indicates that the calculation was stopped abruptly before reaching Complete state.
    /// </summary>
    Stopped = 2,
    /// <summary>
    /// Indicates that the calculation is resuming.
    /// </summary>
    Resume = 3
}

/// <summary>
/// Provides the CalculationControlState enum values as static properties
/// </summary>
public static class CalculationControlStateExtension
{
    /// <summary>
    /// Indicates that the calculation is commencing a new run.
    /// </summary>
    public static CalculationControlState Start
    {
        // Start is the only negative member (-1), so numeric comparisons on the state always rank
        // it below Complete and every later state.
        get
        {
            // Must return the same underlying value as the enum member, so a value read here
            // compares equal to CalculationControlState.Start in switches and equality tests.
            return CalculationControlState.Start;
        }
    }
    /// <summary>
    /// Indicates that the calculation is complete.
    /// </summary>
    public static CalculationControlState Complete
    {
        // Complete is 0, which is also what default(CalculationControlState) gives, so an
        // uninitialised state field reads as Complete.
        get
        {
            // Returning the enum member rather than a literal 0 keeps this property in step if the
            // enum's numbering is changed.
            return CalculationControlState.Complete;
        }
    }
    /// <summary>
    /// Indicates that the calculation has been paused but is not yet finished.
    /// </summary>
    public static CalculationControlState Paused
    {
        // Paused is 1, the first state that marks a run as not finished; Stopped and Resume follow
        // at 2 and 3.
        get
        {
            // Returns the enum member directly, so a cast to int yields 1 for this property
            // exactly as it does for CalculationControlState.Paused.
            return CalculationControlState.Paused;
        }
    }
    /// <summary>
    /// Indicates that the calculation was stopped abruptly before reaching Complete state.
    /// </summary>
    public static CalculationControlState Stopped
    {
        // Stopped (2) sits between Paused and Resume, so code that orders states by value treats
        // an abrupt stop as later than a pause.
        get
        {
            // Same value as the enum member; no separate storage exists, so every read returns the
            // constant.
            return CalculationControlState.Stopped;
        }
    }
    /// <summary>
    /// Indicates that the calculation is resuming.
    /// </summary>
    public static CalculationControlState Resume
    {
        // Resume is the highest value (3); any value added above it would change range checks that
        // use Resume as the upper bound.
        get
        {
            // Returns the enum member, keeping this property interchangeable with
            // CalculationControlState.Resume wherever the enum type is expected.
            return CalculationControlState.Resume;
        }
    }
}

/// <summary>
/// Specifies whether the applicable calculation is incomplete, is in the process of running, or is completed.
/// </summary>
public enum CalculationProgressState
{
    /// <summary>
    /// Indicates that the calculation has been initialized but is not yet started.
    /// Typically each calculation point and saved data values are initialized to zero or empty in the special case where this state exists.
    /// </summary>
    Initialized,
    /// <summary>
    /// Indicates that the calculation is running, either in the first time or having been paused previously.
    /// </summary>
    Running,
    /// <summary>
    /// Indicates that the calculation is complete.
    /// </summary>
    Complete
}

/// <summary>
/// Specifies the type and style of results data, from 1D to 3D
/// </summary>
public enum ResultDataDimension
{
    /// <summary>
    /// Data set is a single value
    /// </summary>
    SingleValue,
    /// <summary>
    /// 1D data
    /// </summary>
    LinearProfile,
    /// <summary>
    /// 2D data
    /// </summary>
    AreaMap,
    /// <summary>
    /// 3D data
    /// </summary>
    Volumetric,
}

/// <summary>
/// Specifies whether results data is displayed in heat map, isothermal, or line contour format.
/// </summary>
public enum ResultDataRendering
{
    /// <summary>
    /// Data is rendered as a heat map
    /// </summary>
    Heatmap,
    /// <summary>
    /// Data is rendered as isothermal (banded discrete values)
    /// </summary>
    Isothermal,
    /// <summary>
    /// Data is rendered as line contour data
    /// </summary>
    LineContour
}

/// <summary>
/// Specifies whether results data is displayed in shaded, translucent, or opaque (solid) format.
/// </summary>
public enum ResultDataFill
{
    /// <summary>
    /// Mesh is shaded whether Solid, Translucent, or Glazing
    /// </summary>
    Shaded,
    /// <summary>
    /// Mesh does not appear to exist whether Solid, Translucent, or Glazing
    /// </summary>
    Translucent,
    /// <summary>
    /// Mesh appears to be solid whether Solid, Translucent, or Glazing
    /// </summary>
    Opaque
}
