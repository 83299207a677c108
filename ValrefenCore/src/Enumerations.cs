namespace Valrefen.Core
{
    using System;
    using System.Collections.Generic;

    using System.Xml;
    using System.Xml.Serialization;


    /// <summary>
    /// Above and Below take the low two bits, and the four compass directions take one bit each
    /// from 0x4 to 0x20, so any view is an elevation flag combined with a direction mask.
    /// </summary>
    [Flags]
    public enum DefaultView
    {
        /// <summary>
        /// None is 0, which is also the value of default(DefaultView).
        /// </summary>
        None = 0x0,

        Above = 0x1,
        Below = 0x2,
        
        North = 0x4,
        South = 0x8,
        East = 0x10,
        West = 0x20,
        
        /// <summary>
        /// Diagonals combine two compass bits, e.g. NorthEast = 0x4 | 0x10 = 0x14. North | South or
        /// East | West can be formed but have no name here.
        /// </summary>
        NorthEast = North | East,
        NorthWest = North | West,
        SouthEast = South | East,
        SouthWest = South | West,

        AboveNorth = Above | North,
        AboveSouth = Above | South,
        AboveEast = Above | East,
        AboveWest = Above | West,

        BelowNorth = Below | North,
        BelowSouth = Below | South,
        BelowEast = Below | East,
        BelowWest = Below | West,

        /// <summary>
        /// Three-bit views, e.g. AboveNorthEast = 0x1 | 0x14 = 0x15. Decode a value by masking the
        /// elevation bits (0x3) and the compass bits (0x3C) separately.
        /// </summary>
        AboveNorthEast = Above | NorthEast,
        AboveNorthWest = Above | NorthWest,
        AboveSouthEast = Above | SouthEast,
        AboveSouthWest = Above | SouthWest,

        BelowNorthEast = Below | NorthEast,
        BelowNorthWest = Below | NorthWest,
        BelowSouthEast = Below | SouthEast,
        BelowSouthWest = Below | SouthWest
    }

}

namespace Valrefen.Core
{
    using System;
    using System.Collections.Generic;

    using System.Xml;
    using System.Xml.Serialization;


    [Flags]
    public enum ExceptionMode
    {
        /// <summary>
        /// None is 0, so HasFlag(None) is always true; test for no mode with == None.
        /// </summary>
        None = 0x0,
        /// <summary>
        /// All is declared before Log, Report and Show, which C# permits in an enum. It equals 0x7,
        /// the same value as LogAndReportAndShow, so ToString on 7 may print either name and code
        /// should compare values, not names.
        /// </summary>
        All = Log | Report | Show,
        Log = 0x1,
        Report = 0x2,
        Show = 0x4,
        LogAndReport = Log | Report,
        LogAndShow = Log | Show,
        ReportAndShow = Report | Show,
        LogAndReportAndShow = Log | Report | Show
    }

}

namespace Valrefen.Core.AreaEstimator
{
    using System;
    using System.Collections.Generic;

    using System.Xml.Serialization;


    /// <summary>
    /// The values 0 to 4 are fixed explicitly, so reordering the members keeps their stored
    /// numbers.
    /// </summary>
    public enum CalculationSymmetry
    {
        Asymmetric = 0,
        Quadrilateral = 1,
        BilateralX = 2,
        BilateralY = 3,
        Antisymmetric = 4
    }

    public enum CalculationType
    {
        /// <summary>
        /// Invalid is -1, so default(CalculationType) is Full.
        /// </summary>
        Invalid = -1,
        Full = 0,
        Estimate = 1
    }

    public enum PoleArrangement
    {
        None,

        Poletop,
        Single0,
        Double0,
        Double180,
        Triple90,
        Triple120,
        Quad90
    }

    public enum PoleLayout
    {
        None,

        CoreMirrored4,
        CoreSymmetrical4,
        CoreMirrored2,
        CoreSymmetrical2,
        EdgeMirrored2,
        EdgeSymmetrical2,

        CoreTemplate1
    }

}

namespace Valrefen.Core.CalcPoints
{
    using Valrefen.Core.ComponentModelUtilities;

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;

    using System.Xml.Serialization;


    /// <summary>
    /// Members after None are numbered implicitly, starting with DaylightExterior = 1. Inserting a
    /// parameter renumbers everything after it.
    /// </summary>
    public enum CalculationParameter
    {
        None = 0,
        DaylightExterior,

        // Glare per RP-8-00
        GlareRatingReflectance,

        // Road surface
        RoadwayReflectanceTableName,
        RoadwayReflectanceScalingFactor,
        RoadwayVerticalIlluminanceViewingDirection,

        // Veiling luminance per RP-8-00
        RoadwayVeilingLuminanceObserverAge,
        RoadwayVeilingLuminanceWindshieldCutoffAngle,
        RoadwayVeilingLuminanceLampCondition,
        RoadwayVeilingLuminanceFormula,

        // Small target visibility per RP-8-00
        RoadwaySmallTargetVisibilityTargetSize,
        RoadwaySmallTargetVisibilityTargetReflectance,
        RoadwaySmallTargetVisibilityObserverAge,
        RoadwaySmallTargetVisibilityObervationDuration,
        RoadwaySmallTargetVisibilityBackgroundLuminanceOffset,

        // Photosynthesis
        PhotosyntheticPhotonFluxDensityFactor,
        PhotosyntheticPhotonFluxDensityDescription,

        // Helios meters: use only the first sensor of each point
        FirstSensorOnly
    }

    /// <summary>
    /// These values (0 to 3) match CalcPointsStatus member for member, so a cast between the two
    /// keeps the meaning.
    /// </summary>
    public enum CalculationStatus
    {
        None = 0,

        NotCalculated = 1,
        Calculating = 2,
        Calculated = 3
    }

    /// <summary>
    /// Uniform starts at 1, and each later member is one more than the one before, so AtPoint here
    /// is 3.
    /// </summary>
    public enum MeterAiming
    {
        None = 0,
        
        Uniform = 1,
        Variable = Uniform + 1,
        AtPoint = Variable + 1
    }

    /// <summary>
    /// Numbering starts at Directional = 1 and each member adds one, so AtPoint is 18 and Specified
    /// is 20. AtPoint shares a name with MeterAiming.AtPoint (3) but not its number, so casting
    /// between the two enums changes the meaning.
    /// </summary>
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum MeterAimingMode
    {
        None = 0,

        // Meter aimings
        Directional = 1,
        HorizontalUp = Directional + 1,
        HorizontalDown = HorizontalUp + 1,
        VerticalNorth = HorizontalDown + 1,
        VerticalEast = VerticalNorth + 1,
        VerticalSouth = VerticalEast + 1,
        VerticalWest = VerticalSouth + 1,
        Normal = VerticalWest + 1,
        NormalReverse = Normal + 1,
        AlongLine = NormalReverse + 1,
        AlongLineReverse = AlongLine + 1,
        VerticalAlongLine = AlongLineReverse + 1,
        VerticalAlongLineReverse = VerticalAlongLine + 1,
        PerpendicularToLineLeft = VerticalAlongLineReverse + 1,
        PerpendicularToLineRight = PerpendicularToLineLeft + 1,
        PerpendicularToLineAbove = PerpendicularToLineRight + 1,
        PerpendicularToLineBelow = PerpendicularToLineAbove + 1,
        /// <summary>
        /// AtPoint = 18 follows from PerpendicularToLineBelow = 17. Inserting a member above shifts
        /// every later value.
        /// </summary>
        AtPoint = PerpendicularToLineBelow + 1,
        Topological = AtPoint + 1,
        Specified = Topological + 1
    }

    /// <summary>
    /// Every member after Quantity is the previous one shifted left by one. Inserting or reordering
    /// a member moves the bit of every member below it, which changes any stored or serialized
    /// numeric value.
    /// </summary>
    [Flags]
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum Metric : ulong
    {
        None = 0,

        Quantity = 0x1,

        // General lighting

        Illuminance = Quantity << 1,
        DirectIlluminance = Illuminance << 1,
        InterreflectedIlluminance = DirectIlluminance << 1,
        Exitance = InterreflectedIlluminance << 1,
        LuminanceDiffuse = Exitance << 1,
        UnifiedGlareRating = LuminanceDiffuse << 1,
        DaylightFactor = UnifiedGlareRating << 1,
        LightingPowerDensity = DaylightFactor << 1,

        // Daylighting

        AverageDaylightIlluminance = LightingPowerDensity << 1,
        MinimumDaylightIlluminance = AverageDaylightIlluminance << 1,
        MaximumDaylightIlluminance = MinimumDaylightIlluminance << 1,
        BasicDaylightAutonomy = MaximumDaylightIlluminance << 1,
        ContinuousDaylightAutonomy = BasicDaylightAutonomy << 1,
        MinimumDaylightAutonomy = ContinuousDaylightAutonomy << 1,
        MaximumDaylightAutonomy = MinimumDaylightAutonomy << 1,
        UsefulDaylightAutonomySupplementary = MaximumDaylightAutonomy << 1,
        UsefulDaylightAutonomy = UsefulDaylightAutonomySupplementary << 1,
        UsefulDaylightAutonomyExcessive = UsefulDaylightAutonomy << 1,
        AnnualDaylightExposure = UsefulDaylightAutonomyExcessive << 1,
        AnnualSunlightExposure = AnnualDaylightExposure << 1,

        // Roadway Visual Performance

        GlareRating = AnnualSunlightExposure << 1,
        MaximumIntensity = GlareRating << 1,
        RoadwayLuminance = MaximumIntensity << 1,
        VeilingLuminance = RoadwayLuminance << 1,
        ThreshholdIncrement = VeilingLuminance << 1,
        VerticalIlluminance = ThreshholdIncrement << 1,

        // Security

        SemicylindricalIlluminance = VerticalIlluminance << 1,
        HemisphericalIlluminance = SemicylindricalIlluminance << 1,
        SurroundIlluminance = HemisphericalIlluminance << 1,

        // Photoytheiss

        PhotosyntheticPhotonFluxDensity = SurroundIlluminance << 1,
        DirectPhotosyntheticPhotonFluxDensity = PhotosyntheticPhotonFluxDensity << 1,
        InterreflectedPhotosyntheticPhotonFluxDensity = DirectPhotosyntheticPhotonFluxDensity << 1,

        // CCT
        CylindricalIlluminance = InterreflectedPhotosyntheticPhotonFluxDensity << 1,
        CylindricalIlluminanceToIlluminance = CylindricalIlluminance << 1,

        // User-defined values
        Custom = CylindricalIlluminanceToIlluminance << 1,

        // Renderer (Helios) components and summary metrics
        CylindricalDirect = Custom << 1,
        CylindricalInterreflected = CylindricalDirect << 1,
        SphericalIlluminance = CylindricalInterreflected << 1,
        SumIlluminance = SphericalIlluminance << 1,
        HeliosPhi = SumIlluminance << 1,
        LuminanceLevelIndex = HeliosPhi << 1,
        AccumulatedExitance = LuminanceLevelIndex << 1,
        DaylightExitanceRatio = AccumulatedExitance << 1
    }

    public enum ObserverMode
    {
        /// <summary>
        /// Static is 0 and is the default value.
        /// </summary>
        Static = 0x0,

        DynamicPosition = 0x1 << 0,
        DynamicDirection = 0x1 << 1,

        /// <summary>
        /// Dynamic = 0x1 | 0x2 = 3. Static is 0, so it cannot be detected with HasFlag; the type
        /// has no [Flags] attribute, so test bits with a mask.
        /// </summary>
        Dynamic = DynamicPosition | DynamicDirection
    }

    public enum ObserverRoadwayLocationType
    {
        None,
        PerRoadway,
        PerLane,
        PerRow
    }

    public enum ObserverPositionAlongRoadway
    {
        Static,
        DynamicDistance,
        DynamicEquation
    }

    public enum ObserverPositionAcrossRoadway
    {
        /// <summary>
        /// Dynamic is listed first, so it is the default (0) for this setting, unlike
        /// ObserverPositionAlongRoadway, whose default is Static.
        /// </summary>
        Dynamic,
        Static
    }

    public enum AlongRoadwayPointsSpacingMode
    {
        PerLuminaireCycle,
        Specified
    }

    public enum AcrossRoadwayPointsSpacingMode
    {
        PerLane,
        PerRoadway,
        Specified,
        PerLaneCenter
    }

    public enum AcrossRoadwayPointsSpacingPerLaneMode
    {
        Dynamic,
        Specified
    }

    public enum LuminaireCycleMode
    {
        /// <summary>
        /// Specified is 0 and is the default. LuminaireCycleMode has no [Flags] attribute, although
        /// its values are written in hex.
        /// </summary>
        Specified = 0x0,
        BasedOnMountingHeight = 0x1
    }

    public enum LaneType
    {
        None,
        PrimaryDirection,
        OppositeDirection,
        Median
    }

    public enum BaselineType
    {
        Left = 0x1,
        Center = 0x0,
        /// <summary>
        /// The unchecked cast turns 0xFFFFFFFF into -1. Right (-1), Center (0) and Left (1) are
        /// therefore not in declaration order by value, and default(BaselineType) is Center.
        /// </summary>
        Right = unchecked((int)0xFFFFFFFF) // -1
    }

}

namespace Valrefen.Core.NetTopologySuiteUtilities
{
    using IPolygon = global::NetTopologySuite.Geometries.Polygon;
    using ILineString = global::NetTopologySuite.Geometries.LineString;
    using IMultiPolygon = global::NetTopologySuite.Geometries.MultiPolygon;
    using IMultiLineString = global::NetTopologySuite.Geometries.MultiLineString;

    /// <summary>
    /// These internal interfaces expose the NetTopologySuite geometry behind an object, in the
    /// GeoAPI interface types.
    /// </summary>
    internal interface INtsLineString
    {
        ILineString LineString { get; }
    }

    internal interface INtsMultiLineString
    {
        IMultiLineString MultiLineString { get; }
    }

    internal interface INtsMultiPolygon
    {
        IMultiPolygon MultiPolygon { get; }
    }

    internal interface INtsPolygon
    {
        IPolygon Polygon { get; }
    }

}

namespace Valrefen.Core.Obsolete.CalcPoints 
{ 
    using Valrefen.Core.CalcPoints;
    using Valrefen.Core.ComponentModelUtilities;
    using Valrefen.Core.LinqUtilities;

    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;

    using System.Xml.Serialization;


    using System.Windows;

    /// <summary>
    /// Default, Daylighting and Emergency are single bits (1, 2 and 4), so an entity can carry
    /// several modes at once. ICalcPointsEntity keeps a separate status, calculation id, timestamp
    /// and point set for each of the three.
    /// </summary>
    [Flags]

    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum CalcPointsMode
    {
        None = 0x0,
        
        Default = 0x1,
        
        Daylighting = 0x1 << 1,
        
        Emergency = 0x1 << 2,
    }

    /// <summary>
    /// The numbers match CalculationStatus 0 to 3.
    /// </summary>
    public enum CalcPointsStatus
    {
        None = 0,
        
        NotCalculated =     1,
        Calculating =       2,
        Calculated =        3
    }

    public interface ICalcPoint
    {
        Vector3 Position { get; set; }

        void Transform(Transform3 transformation);
    }

    public interface ICalcPointsEntity
    {
        #region CalcPointsEntity Properties

        bool Enabled { get; set; }

        string Name { get; set; }

        string Id { get; set; }

        Valrefen.Core.CalcPoints.Metric Metric { get; set; }

        CalcPointsMode Mode { get; set; }

        bool DaylightExterior { get; set; }

        #region Results Properties

        void ClearResults();

        string StatusText { get; }

        /// <summary>
        /// Status, CalculationId, CalculatedUtc and CalcPoints each have Default, Daylighting and
        /// Emergency counterparts. One per CalcPointsMode bit exists alongside the unqualified
        /// value.
        /// </summary>
        CalcPointsStatus Status { get; set; }

        CalcPointsStatus DefaultStatus { get; set; }

        CalcPointsStatus DaylightingStatus { get; set; }

        CalcPointsStatus EmergencyStatus { get; set; }

        string CalculationId { get; set; }

        string DefaultCalculationId { get; set; }

        string DaylightingCalculationId { get; set; }

        string EmergencyCalculationId { get; set; }

        List<string> GetAllCalculationIds();

        /// <summary>
        /// Stored timestamps are UTC and nullable. CalculatedLocal is read-only, so the local time
        /// is derived from the stored UTC value, not set.
        /// </summary>
        DateTime? CalculatedUtc { get; set; }

        DateTime? DefaultCalculatedUtc { get; set; }

        DateTime? DaylightingCalculatedUtc { get; set; }

        DateTime? EmergencyCalculatedUtc { get; set; }

        DateTime? CalculatedLocal { get; }

        CalcPointSet CalcPoints { get; set; }

        CalcPointSet DefaultCalcPoints { get; set; }

        CalcPointSet DaylightingCalcPoints { get; set; }

        CalcPointSet EmergencyCalcPoints { get; set; }

        bool HasCalcPoints { get; }

        /// <summary>
        /// RangeMinimum and RangeMaximum are per-entity bounds. StatisticType has RangeMinimum,
        /// RangeMaximum and PointsInRange members that name the same bounds.
        /// </summary>
        double RangeMinimum { get; set; }

        double RangeMaximum { get; set; }

        // Daylighting metric

        string DaylightingSiteStamp { get; set; }

        string DaylightingConditionStamp { get; set; }

        string DaylightingSiteStampText { get; }

        string DaylightingConditionStampText { get; }

        #endregion Results Properties

        // Meter properties

        Valrefen.Core.CalcPoints.MeterAimingMode MeterAiming { get; set; }

        double MeterOrient { get; set; }

        double MeterTilt { get; set; }

        bool MeterDirectionEnabled { get; set; }

        bool MeterDirectionReadOnly { get; set; }

        double MeterAimingPointX { get; set; }

        double MeterAimingPointY { get; set; }

        double MeterAimingPointZ { get; set; }

        bool MeterAimingPointEnabled { get; set; }

        double TextSize { get; }

        #endregion CalcPointsEntity Properties

        OrientTiltRollSpin TextOrientation { get; }
    }

    public interface ICalcPointsUV
    {
        Vector3 Origin { get; set; }
        
        Vector3 DirectionU { get; set; }
        
        Vector3 DirectionV { get; set; }
        
        Vector3 Normal { get; }

        double SpacingU { get; set; }

        double SpacingV { get; set; }

        bool SpacingLocked { get; set; }

        double OffsetU { get; set; }
        double OffsetV { get; set; } 

        double GridOffset { get; set; }
        
        double BoundaryOffset { get; set; }

        double Rotation { get; set; }

        bool Center { get; set; }

        bool IncludePointsInHoles { get; set; }

        bool IncludePointsOnBoundaries { get; set; }
    }

    public interface IDirectional
    {
        Vector3 Direction { get; set; }
    }

    public interface IGeneralCalcPointGridSettings
    {
        #region Interface Properties

        [System.Runtime.Serialization.DataMember(Name = "PlanarCalcPointGrid")]
        PlanarCalcPointGrid PlanarCalcPointGrid { get; set; }

        #endregion Interface Properties
    }

    public interface IMultiValue
    {
        ValuesList Values { get; set; }
    }

    public interface ISingleValue
    {
        double Value { get; set; }
    }

}

namespace Valrefen.Core
{
    using System;
    using System.Collections.Generic;

    using System.Xml.Serialization;

    using System.ComponentModel;
    using Valrefen.Core.ComponentModelUtilities;

    /// <summary>
    /// DaylightMetric is numbered sequentially from None = 0. Its values are unrelated to the bit
    /// values of the daylight members of CalcPoints.Metric, so convert between the two by name, not
    /// by number.
    /// </summary>
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum DaylightMetric
    {
        None = 0,

        Illuminance,

        AverageIlluminance,
        MinimumIlluminance,
        MaximumIlluminance,

        BasicDaylightAutonomy,
        ContinuousDaylightAutonomy,
        MinimumDaylightAutonomy,
        MaximumDaylightAutonomy,
        UsefulDaylightAutonomySupplementary,
        UsefulDaylightAutonomy,
        UsefulDaylightAutonomyExcessive,

        AnnualDaylightExposure,
        AnnualSunlightExposure
    }

    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum DaylightTemporalMapType
    {
        None,

        /// <summary>
        /// average of hourly values (8am, 9am, ...), e.g. average over all hours (much as DAV?)
        /// </summary>
        AverageHourly,

        /// <summary>
        /// minimum of hourly values, e.g. minimum over all hours (much as DAV?)
        /// </summary>
        MinimumHourly,

        /// <summary>
        /// maximum of hourly values, e.g. maximum over all hours (much as DAV?)
        /// </summary>
        MaximumHourly,

        /// <summary>
        /// average per month (e.g., Jan 18, Feb 12, Mar 14, Apr 12, May 11, Jun 9, Jul 13, Aug 12, Sep 10, Oct 12, Nov 9, Dec 7 => 129 values, e.g. 12 series)
        /// </summary>
        AverageHourlyPerMonth,

        /// <summary>
        /// minimum per month (e.g., Jan 18, Feb 12, Mar 14, Apr 12, May 11, Jun 9, Jul 13, Aug 12, Sep 10, Oct 12, Nov 9, Dec 7 => 129 values, e.g. 12 series)
        /// </summary>
        MinimumHourlyPerMonth,

        /// <summary>
        /// maximum per month (e.g., Jan 18, Feb 12, Mar 14, Apr 12, May 11, Jun 9, Jul 13, Aug 12, Sep 10, Oct 12, Nov 9, Dec 7 => 129 values, e.g. 12 series)
        /// </summary>
        MaximumHourlyPerMonth,

        /// <summary>
        /// average of daily values (e.g., Monday, Tuesday, ... Sunday, e.g. 365 days), this is similar to monthly maps?
        /// </summary>
        AverageDaily,

        /// <summary>
        /// minimum of daily values (e.g., Monday, Tuesday, ... Sunday, e.g. 365 days), this is similar to monthly maps?
        /// </summary>
        MinimumDaily,

        /// <summary>
        /// maximum of daily values (e.g., Monday, Tuesday, ... Sunday, e.g. 365 days), this is similar to monthly maps?
        /// </summary>
        MaximumDaily,
    }

    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum DisplayPrecisionMode
    {
        None,
        
        Automatic,
        FixedDecimals,
        NaturalDecimals,
        SignificantFigures
    }

    /// <summary>
    /// The values are 0, 1, 2 and 4, with no 3. Do not loop over the operations by counting from 0
    /// to the maximum.
    /// </summary>
    public enum GeometryBooleanOperation
    {
        And             = 0,
        Or              = 1,
        Xor             = 2,
        Subtract        = 4
    }

    public interface IAxisAlignedBoundingBox3
    {
        AxisAlignedBoundingBox3 BoundingBox { get; }
    }

    public interface IEntityDefinition
    {
        IEnumerable<LineString3> Lines { get; }

        IEnumerable<TextCell> Text { get; }

        IEnumerable<ISurfaceGeometry> Geometry { get; }

        IEnumerable<Valrefen.Core.Photometry.SourceInstance> Sources { get; }

        IEnumerable<Valrefen.Core.CalcPoints.Definition> CalcPoints { get; }

        IEnumerable<IEntityInstance> Entities { get; }
    }

    public interface IEntityInstance
    {
        IEntityDefinition Definition { get; }

        Transform3 Transform { get; }
    }

    public interface IPlanar3
    {
        Plane3 Plane { get; }
    }

    public interface IShowHelp
    {
        void ShowHelp();
    }

    /// <summary>
    /// Transform and WithId return an ISurfaceGeometry instead of void, so callers must use the
    /// returned value.
    /// </summary>
    public interface ISurfaceGeometry: IAxisAlignedBoundingBox3, ITriangulatable
    {
        string Id { get; }

        ISurfaceGeometry WithId(string id);

        IEnumerable<Surface3> Surfaces {  get; }
        
        ISurfaceGeometry Transform(Transform3 transformation);
        
        SurfaceGeometryType Type { get; }
        
        /// <summary>
        /// IsEmpty lets callers skip geometry before bounding-box or triangulation work.
        /// </summary>
        bool IsEmpty { get; }
    }

    public interface ITriangulatable
    {
        IEnumerable<TriangleMesh3> Triangulate();
    }

    public enum LightLossFactorType
    {
        None,

        Total,

        TemperatureFactor,
        VoltageFactor,
        BallastFactor,
        LampTiltFactor,
        SurfaceDirtDepreciation,
        LampLumenDepreciation,

        LuminaireDirtDepreciation
    }

    public enum LineEvaluationMode
    {
        None,
        Distance,
        Parameter
    }

    /// <summary>
    /// None is -1, so default(LinePattern) is Continuous (0), not None.
    /// </summary>
    public enum LinePattern
    {
        None = -1,
        Continuous = 0,
        Dash = 1,
        Dot = 2,
        DashDot = 3,
        DashDotDot = 4
    }

    /// <summary>
    /// Minus8 is set to -8 and each later member adds one, so Zero is 0 and Plus8 is 8. Each value
    /// equals the signed offset in its name, so an int offset from -8 to 8 casts directly.
    /// </summary>
    public enum MeshLevelModifier
    {
        Minus8 = -8,
        Minus7,
        Minus6,
        Minus5,
        Minus4,
        Minus3,
        Minus2,
        Minus1,
        Zero,
        Plus1,
        Plus2,
        Plus3,
        Plus4,
        Plus5,
        Plus6,
        Plus7,
        Plus8
    }

    public enum NavigationMode
    {
        None,

        /// <summary>
        /// allow the camera to dolly in and out
        /// </summary>
        Dolly,

        /// <summary>
        /// allow the camera to pan right and left and up and down
        /// </summary>
        Pan,

        /// <summary>
        /// Allow the user to drag the world.
        /// </summary>
        PanDrag,

        /// <summary>
        /// Allow the camera to tumble.
        /// </summary>
        Rotate,

        /// <summary>
        /// Allow the camera to orbit 
        /// </summary>
        Orbit,

        Strafe,

        /// <summary>
        /// allow the camera to walk around while looking straight ahead
        /// </summary>
        Walk,

        /// <summary>
        /// allow the camera to fly around while keeping the nose and wings level
        /// </summary>
        Fly,

        /// <summary>
        /// allow the camera to zoom in and out
        /// </summary>
        Zoom,

        /// <summary>
        /// Allow the user to clip the world.
        /// </summary>
        Clip
    }

    /// <summary>
    /// Node types are used for Visual Scene Graph.
    /// </summary>
    public enum NodeType
    {
        Group,
        Transform,
        Attribute,
        Instance,
        Reference,
        Selectable,
        Category,
        Geometry,
        Lines,
        Text,
        Luminaire,
        CalcPoints,
        PhotometricSource
    }

    public enum RegionLayoutCalculationDepth
    {
        /// <summary>
        /// Depth is signed around Default = 0, with Low at -1 and High at +1.
        /// </summary>
        Low = -1,
        Default = 0,
        High = 1
    }

    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum StaggerSpacing
    {
        None            = 0,

        /// <summary>
        /// Each value equals the divisor in its name, e.g. ThirdSpacing is 3. There is no value 1,
        /// and None (0) means no stagger.
        /// </summary>
        HalfSpacing     = 2,    // 180 degrees out of phase
        ThirdSpacing    = 3,
        FourthSpacing   = 4,
        FifthSpacing    = 5,
        SixthSpacing    = 6
    }

    /// <summary>
    /// The bits chain from Count (bit 0) to Spatial (bit 16), e.g. AverageToMinimumRatio = 1
    /// &lt;&lt; 4. As with Metric, inserting a member renumbers every member after it.
    /// </summary>
    [Flags]
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum StatisticType: ulong
    {
        None = 0,

        Count = 0x1,
        Average = Count << 1,
        Maximum = Average << 1,
        Minimum = Maximum << 1,

        AverageToMinimumRatio = Minimum << 1,
        MaximumToMinimumRatio = AverageToMinimumRatio << 1,
        MaximumToAverageRatio = MaximumToMinimumRatio << 1,
        MinimumToAverageRatio = MaximumToAverageRatio << 1,
        MinimumToMaximumRatio = MinimumToAverageRatio << 1,
        AverageToMaximumRatio = MinimumToMaximumRatio << 1,

        RangeMinimum = AverageToMaximumRatio << 1,
        RangeMaximum = RangeMinimum << 1,
        PointsInRange = RangeMaximum << 1,

        StandardDeviation = PointsInRange << 1,
        CoefficientOfVariation = StandardDeviation << 1,

        MaximumUniformityGradient = CoefficientOfVariation << 1,

        Spatial = MaximumUniformityGradient << 1,
    }

    /// <summary>
    /// Transition is 3, which is numerically Interior | Exterior, but the type has no [Flags]
    /// attribute. Treat the four values as distinct states.
    /// </summary>
    public enum SurfaceDaylightType
    {
        None = 0x0,
        Interior = 0x1,
        Exterior = 0x2,
        Transition = 0x3
    }

    public enum SurfaceGeometryType
    {
        None,
        Surface3,
        Region3,
        SurfaceMesh3,
        TriangleMesh3,
        SurfaceGeometry3
    }

    /// <summary>
    /// Transparent is 3, which equals Opaque | Translucent. Without [Flags] these values are
    /// exclusive choices, so compare them with ==.
    /// </summary>
    public enum SurfaceType
    {
        None = 0x0,
        Opaque = 0x1,
        Translucent = 0x2,
        Transparent = 0x3
    }
    
    public enum TextMode
    {
        SingleSided        = 0,
        DoubleSided        = 1,
        Billboard          = 2
    }
    
    public enum TextureSamplingMode
    {
        Normal = 0,
        Repeat,
        RepeatMirrored
    }

    public enum TimeType
    {
        None = 0,
        Month,
        DayOfWeek,
        DayOfMonth,
        DayOfYear,
        HourOfDay,
        HourOfYear
    }

    /// <summary>
    /// Some editable Fields, have the ValueBoundingMode attribute to indicate what bounds should be checked before being accepted.
    /// </summary>
    [Flags]
    public enum ValueBoundingMode
    {
        /// <summary>
        /// Indicates that there is no required bounding.
        /// </summary>
        None                    = 0x0,

        /// <summary>
        /// Input must be greater than or equal to specified minimum.  Typically minimum is zero.
        /// </summary>
        MinimumInclusive        = 0x1,

        /// <summary>
        /// Input must be less than or equal to specified maximum.  Typically maximum is 360 (or Pi*2, TwoPi).
        /// </summary>
        MaximumInclusive        = 0x1 << 1,

        /// <summary>
        /// Used to indicate that the input must be within bounds.
        /// </summary>
        MinAndMaxInclusive      = MinimumInclusive | MaximumInclusive,

        /// <summary>
        /// Value must be greater than zero.
        /// </summary>
        GreaterThanZero           = 0x1 << 2,

        /// <summary>
        /// Indicate the input should be in full (0. to 1.) or percentage (0. to 100.) and converted to fractional (0. to 1.).
        /// </summary>
        Fraction                = 0x1 << 3,

        /// <summary>
        /// Indicate the input should be in angle value, bounded by a relative circle, and converted to degrees and bounded between zero and 360 degrees.
        /// This is for locations on a compass such as orientation, pan, yaw, spin and rotation.
        /// </summary>
        Angle                   = 0x1 << 4
    }

    /// <summary>
    /// The values run from 0 to 4 as separate choices, not flags; RelativeInclusive (3) does not
    /// mean both absolute modes.
    /// </summary>
    public enum VarianceMode
    {
        /// <summary>
        /// No variance
        /// </summary>
        None                    = 0x0,      // No Adjustment

        /// <summary>
        /// Adjustment unbounded.
        /// </summary>
        AbsoluteInclusive       = 0x1,      // Absolute/add, greater or equal to 0
        
        /// <summary>
        /// Adjustment only positive.
        /// </summary>
        AbsoluteExclusive       = 0x2,      // Absolute/add, greater than 0
        
        /// <summary>
        /// Adjustment may increase or decrease value; floor at zero.
        /// </summary>
        RelativeInclusive       = 0x3,      // Relative/scale, greater or equal to zero.
        
        /// <summary>
        /// Adjustment may increase or decrease value
        /// </summary>
        RelativeExclusive       = 0x4       // Relative/scale, greater than zero.
    }

    /// <summary>
    /// Viewing projection.
    /// </summary>
    public enum ViewProjection
    {
        None            = 0x0,
        Perspective     = 0x1,
        Orthographic    = 0x2
    }

}

namespace Valrefen.Core.Photometry
{
    using Valrefen.Core.ComponentModelUtilities;

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;

    using System.Xml.Serialization;


    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum IndoorCieType
    {
        None            = 0, 
        
        Direct          = 1,
        SemiDirect      = 2,
        GeneralDiffuse  = 3,
        SemiIndirect    = 4,
        Indirect        = 5
        // intentionally missing Direct-Indirect = 6 reserved but unused.  Wouldn't be very typical modeling fixture anyway.
    }

    public enum LampPosition
    {
        None,
        Vertical,
        HorizontalAlongPhotometric90,
        HorizontalAlongPhotometric0,
    }

    public enum LuminousShape
    {
        /// <summary>
        /// Invalid is -1 and None is 0. A zero-initialized field reads as None.
        /// </summary>
        Invalid = -1,
        None = 0,

        Point,

        LineX,
        LineY,
        LineZ,

        RectangleNormalX,
        RectangleNormalY,
        RectangleNormalZ,

        Box,

        EllipseNormalX,
        EllipseNormalY,
        EllipseNormalZ,

        EllipticalCylinderAlongX,
        EllipticalCylinderAlongY,
        EllipticalCylinderAlongZ,

        Ellipsoid
    }

    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum OutdoorCutoffClassification
    {
        None            = 0,

        FullCutoff      = 1,
        Cutoff          = 2,
        SemiCutoff      = 3,
        NonCutoff       = 4
    }

    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum OutdoorLongitudinalClassification
    {
        None            = 0,
        
        VeryShort       = 1,
        Short           = 2,
        Medium          = 3,
        Long            = 4,
        VeryLong        = 5
    }

    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum OutdoorTypeClassification
    {
        /// <summary>
        /// Asymmetric is -1, below None. A check such as value &gt; None excludes it, along with
        /// None itself.
        /// </summary>
        Asymmetric      = -1,
        None            = 0,
        
        Type1           = 1,
        Type2           = 2,
        Type3           = 3,
        Type4           = 4,
        Type5           = 5,
        Type5Square     = 6,

        /// <summary>
        /// Throw that is the same to the front and back, as from a Bilateral file.
        /// </summary>
        SymmetricalType4 = 7,

        /// <summary>
        /// Round or square distribution, as from an Axial or Quadrilateral file.
        /// </summary>
        SymmetricalType5 = 8
    }

    /// <summary>
    /// TypeC is 1, TypeB is 2 and TypeA is 3. Enum order runs opposite to alphabetical letter
    /// order, so do not sort by name.
    /// </summary>
    public enum PhotometricType
    {
        None    = 0,
        TypeC   = 1,
        TypeB   = 2,
        TypeA   = 3
    }

    public enum Symmetry
    {
        /// <summary>
        /// Invalid is -1, so default(Symmetry) is Asymmetric (0), not Invalid.
        /// </summary>
        Invalid                 = -1,
        
        Asymmetric              = 0,
        
        Axial                   = 1,
        
        Bilateral               = 2,
        BilateralPerpendicular  = 3,
        
        Quadrilateral           = 4
    }

    public enum UnitsType
    {
        None = 0,
        
        /// <summary>
        /// Feet (1) and Meters (2) line up with UnitsSystem.Imperial and UnitsSystem.Metric by
        /// number.
        /// </summary>
        Feet = 1,
        Meters = 2
    }
}

namespace Valrefen.Core
{
    using Valrefen.Core.ComponentModelUtilities;

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;

    using System.Xml;
    using System.Xml.Serialization;


    /// <summary>
    /// Members count up by one (Fraction 1, Percent 2, Miles 3), so their values are not distinct
    /// bits despite [Flags]. For example, Miles (3) equals Fraction | Percent, and HasFlag(Percent)
    /// is true for Miles. Compare units with == only.
    /// </summary>
    [Flags]
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum Units
    {
        /// <summary>
        /// Unitless is -1, which has every bit set, so HasFlag on Unitless is true for any member.
        /// </summary>
        Unitless	                    = -1,
        None	                        = 0,

        Fraction						,
        Percent							,
        Miles							,
        Feet							,
        Inches							,
        Kilometers						,
        Meters							,
        Centimeters						,
        Millimeters						,
        Degrees							,
        Radians							,
        
        // Power
        Watts							,

        // Intensity
        Candela							,

        // Flux
        Lumens							,

        // Irradiance
        WattsPerSquareFoot				,
        WattsPerSquareMeter				,

        // Exitance
        CandelaPerSquareFoot			,
        CandelaPerSquareMeter			,

        // Exitance (Luminous emittance or luminous flux)
        LumensPerSquareFoot				,
        LumensPerSquareMeter			,

        // Illuminance
        Footcandles						,
        Lux								,

        // Exposure
        FootcandleHours					,
        LuxHours						,
        KiloFootcandleHours				,
        KiloLuxHours					,

        // Illuminance
        Footcandles10					,
        Lux10							,

        // Exposure
        FootcandleHours10				,
        LuxHours10						,
        KiloFootcandleHours10			,
        KiloLuxHours10					,

        // Exitance
        MicroMolesPerSecondPerSquareFoot,
        MicroMolesPerSecondPerSquareMeter,

        Pixels,
        
        Bytes,
        Kilobytes,
        Megabytes,
        Gigabytes,
        Terabytes,
        Petabytes,
        Exabytes,
        Zettabytes,
        Yottabytes,

        // Temperature
        Fahrenheit,
        Celsius,
        Kelvin,

        // Time
        Years,
        Months,
        Weeks,
        Days,
        Hours,
        Minutes,
        Seconds,
        Milliseconds,

        // Video
        FramesPerSecond
    }

    public enum UnitsSystem
    {
        None = 0,
        /// <summary>
        /// Imperial (1) and Metric (2) use the same numbers as UnitsType.Feet and UnitsType.Meters.
        /// </summary>
        Imperial = 1,
        Metric = 2,
        Noncustomary = 3
    }

}

namespace Valrefen.Core.Serialization
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Automatic is 0, so an unset Mode selects it.
    /// </summary>
    public enum Mode
    {
        /// <summary>
        /// The use the current implementation.
        /// </summary>
        Automatic = 0,

        /// <summary>
        /// Uses .NET DataContractSerializer to save Xml file.  Do not use both VALREFEN JSON compatibility and VALREFEN JSON.New Mode because scheme usage is overridden by Mode - you must close and restart the SDK.
        /// </summary>
        DataContractSerializerXml = 1,

        /// <summary>
        /// Uses .NET DataContractSerializer to save Json file.  Do not use both VALREFEN JSON compatibility and VALREFEN JSON.New Mode because scheme usage is overridden by Mode - you must close and restart the SDK.
        /// </summary>
        DataContractSerializerJson = 2,
        
        /// <summary>
        /// Uses the JSON.net Serializer to save and load Xml File.  Use for a .Xml file with VALREFEN JSON.Net compatibility - .Xml with VALREFEN 106 - the implementation is in a backward compatibility library.  
        /// Do not use the VALREFEN JSON compatibility attributes VALREFEN.Core.Serialization.JsonDotNetMemberCompatibility and VALREFEN.Core.Serialization.JsonDotNetMemberCompatibility and the new JSON Id/Ref attributes simultaneosly with this Mode.
        /// </summary>
        JsonDotNetXml = 3,

        /// <summary>
        /// Uses JSON.net to serialize Json files with VALREFEN 106 compatibility - .Json with VALREFEN 106 - the implementation is in a backward compatibility library.
        /// /// Do not use the JSON compatibility attributes VALREFEN.Core.Serialization.JsonDotNetMemberCompatibility and VALREFEN.Core.Serialization.JsonDotNetMemberCompatibility and simultaneosly with this Mode.
        /// </summary>
        JsonDotNetJson = 4,

        /// <summary>
        /// Uses JSON.net to serialize files with flat namespace but uses the Id and Ref attributes to eliminate circular referencing.  This is the new Json.net scheme.  Other notes are in Mode.Json.
        /// Do not use the JSON compatibility attributes VALREFEN.Core.Serialization.JsonDotNetMemberCompatibility and VALREFEN.Core.Serialization.JsonDotNetMemberCompatibility and simultaneosly with this Mode.
        /// </summary>
        JsonDotNetJsonNew = 5
    }

}
