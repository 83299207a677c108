/*
 * Lays out a rectangular grid of calculation points over a planar region and keeps the results
 * separately for each calculation mode. Mode routes Status, CalculationId, CalculatedUtc and
 * CalcPoints to one of three backing properties: Default, Daylighting or Emergency. Changing a
 * grid parameter such as spacing, offset, rotation, boundary inset or meter aiming calls
 * ResetStatus, which marks every mode NotCalculated while Enabled. CreateCalcPoints maps the
 * region through Transform into a local frame where it lies flat with its longest edge on X,
 * places points at SpacingU/SpacingV inside the inset outline, then maps the points, Origin and
 * the U/V directions back with the inverse transform. Transform and Normal are computed on first
 * read and cached; the Geometry and Rotation setters drop the cached transform, and point
 * generation drops the cached normal.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using Valrefen.Core;
using Valrefen.Core.Collections;
using Valrefen.Core.Geometry;
using Valrefen.Core.Geometry.Edits;
using Valrefen.Core.Geometry.Extensions;
using Valrefen.Core.Geometry.Iterators;
using Valrefen.Core.Geometry.Surfaces;
using Valrefen.Core.Json;
using Valrefen.Core.LightToolsWrapper;
using Valrefen.Core.LightToolsWrapper.Interfaces;
using Valrefen.Core.Mathematics;
using Valrefen.Core.Utilities;
using Newtonsoft.Json;
using Newtonsoft.Json.Bson;
using Region3 = Valrefen.Core.Region3;
using Surface3 = Valrefen.Core.Surface3;
using Vector3 = Valrefen.Core.Vector3;
using Valrefen.Core.CalcPoints;

namespace Valrefen.Core.Obsolete.CalcPoints;

/// <summary>
/// Definition of a grid where calculation points are to be generated. The Geometry is both a boundary for the calculation points and a source for orientation.
/// </summary>
[DataContract(Namespace = "")]
[TypeConverter(typeof(SerializableExpandableObjectConverter))]
public class PlanarCalcPointGrid : ICalcPointsEntity, ICalcPointsUV
{
    #region Fields
    /// <summary>
    /// Depth counter that is raised while a spacing setter runs, including the nested call made
    /// when spacings are locked. CreateCalcPoints&lt;T&gt; refuses to run while it is above zero.
    /// </summary>
    private int UpdatingCount;
    private Region3 _Geometry = null;
    /// <summary>
    /// Inset and lifted copy of Geometry, built lazily by ModifiedGeometry and also overwritten
    /// during point generation.
    /// </summary>
    private Region3 _ModifiedGeometry = null;
    /// <summary>
    /// Cached world-to-local transform; null means CalculateTransform runs again on the next read
    /// of Transform.
    /// </summary>
    private Transform3 _Transform = null;
    /// <summary>
    /// Cached unit normal derived from DirectionU and DirectionV; null until both directions exist.
    /// </summary>
    private Vector3 _Normal = null;
    #endregion

    #region Properties
    private bool Updating => UpdatingCount > 0;
    #endregion

    #region ICalcPointsEntity Properties
    /// <summary>
    /// Turning on promotes Default and Emergency from None to NotCalculated, only when the current
    /// mode's status is None; Daylighting status is left as it was. Turning off wipes status,
    /// points and timestamps for all three modes but keeps the calculation ids.
    /// </summary>
    public bool Enabled
    {
        get
        {
            return _Enabled;
        }
        set
        {
            _Enabled = value;

            if (Enabled)
            {
                // enabled
                // Only change if no calculation has been attempted.
                if (Status == CalcPointsStatus.None)
                {
                    DefaultStatus = CalcPointsStatus.NotCalculated;
                    EmergencyStatus = CalcPointsStatus.NotCalculated;
                }
            }
            else
            {
                // disable
                // Clear all calcpoints
                DefaultStatus = DaylightingStatus = EmergencyStatus = CalcPointsStatus.None;
                DefaultCalcPoints = DaylightingCalcPoints = EmergencyCalcPoints = null;
                DefaultCalculatedUtc = DaylightingCalculatedUtc = EmergencyCalculatedUtc = null;
            }
        }
    }
    /// <summary>
    /// The data contract serializer writes this field directly, so the setter logic above does not
    /// run when a stored value is loaded.
    /// </summary>
    [DataMember(Name = "Enabled")] private bool _Enabled = true;
    [DataMember] public string Name { get; set; }
    [DataMember] public string Id { get; set; }
    [DataMember] public Metric Metric { get; set; }

    /// <summary>
    /// The Calculation Mode that defines the Status and Calculation results that are used.
    /// </summary>
    [DataMember]
    public CalcPointsMode Mode { get; set; }

    [DataMember]
    public bool DaylightExterior { get; set; }


    /// <summary>
    /// Clears Calculation results and resets Status to None.
    /// </summary>
    public void ClearResults()
    {
        DefaultCalcPoints = null;
        DaylightingCalcPoints = null;
        EmergencyCalcPoints = null;

        // Unlike disabling, this also forgets the calculation ids, so GetAllCalculationIds has
        // nothing left to report afterwards.
        DefaultCalculationId = null;
        DaylightingCalculationId = null;
        EmergencyCalculationId = null;

        DefaultStatus = CalcPointsStatus.None;
        DaylightingStatus = CalcPointsStatus.None;
        EmergencyStatus = CalcPointsStatus.None;

        DefaultCalculatedUtc = null;
        DaylightingCalculatedUtc = null;
        EmergencyCalculatedUtc = null;
    }

    public string StatusText => CalculateStatusText();

    /// <summary>
    /// Only a Calculated status gets the local calculation time appended in parentheses; every
    /// other status shows just the enum name.
    /// </summary>
    private string CalculateStatusText()
    {
        if (Status == CalcPointsStatus.Calculated)
            return $"{Status} ({CalculatedLocal})";

        return Status.ToString();
    }

    /// <summary>
    /// Reads and writes are routed by Mode. For None, combined flag values or anything else, the
    /// getter reports None and the setter discards the value. CalculationId, CalculatedUtc and
    /// CalcPoints repeat the same routing.
    /// </summary>
    public CalcPointsStatus Status
    {
        get
        {
            return Mode switch
            {
                CalcPointsMode.Default => DefaultStatus,
                CalcPointsMode.Daylighting => DaylightingStatus,
                CalcPointsMode.Emergency => EmergencyStatus,
                _ => CalcPointsStatus.None
            };
        }
        set
        {
            switch (Mode)
            {
                case CalcPointsMode.Default:
                    DefaultStatus = value;
                    break;
                case CalcPointsMode.Daylighting:
                    DaylightingStatus = value;
                    break;
                case CalcPointsMode.Emergency:
                    EmergencyStatus = value;
                    break;
                case CalcPointsMode.None:
                // A combined Default|Daylighting mode matches none of the single-mode slots, so a
                // write made under it is dropped.
                case CalcPointsMode.Default | CalcPointsMode.Daylighting:
                default:
                    break;
            }
        }
    }

    /// <summary>
    /// Sets all Status properties to NotCalculated when enabled.
    /// </summary>
    private void ResetStatus()
    {
        // Only change if enabled
        if (Enabled)
        {
            // Unlike the Enabled setter, this resets all three modes, so a Calculated status is
            // lost even though the stored points remain.
            DefaultStatus = CalcPointsStatus.NotCalculated;
            DaylightingStatus = CalcPointsStatus.NotCalculated;
            EmergencyStatus = CalcPointsStatus.NotCalculated;
        }
    }

    /// <summary>
    /// Keeping as DefaultStatus for backwards compatibility
    /// </summary>
    [DataMember(Name = "Status")]
    public CalcPointsStatus DefaultStatus { get; set; }

    [DataMember]
    public CalcPointsStatus DaylightingStatus { get; set; }

    [DataMember]
    public CalcPointsStatus EmergencyStatus { get; set; }

    public string CalculationId
    {
        get
        {
            return Mode switch
            {
                CalcPointsMode.Default => DefaultCalculationId,
                CalcPointsMode.Daylighting => DaylightingCalculationId,
                CalcPointsMode.Emergency => EmergencyCalculationId,
                _ => null
            };
        }
        set
        {
            switch (Mode)
            {
                case CalcPointsMode.Default:
                    DefaultCalculationId = value;
                    break;
                case CalcPointsMode.Daylighting:
                    DaylightingCalculationId = value;
                    break;
                case CalcPointsMode.Emergency:
                    EmergencyCalculationId = value;
                    break;
                case CalcPointsMode.None:
                case CalcPointsMode.Default | CalcPointsMode.Daylighting:
                default:
                    break;
            }
        }
    }

    [DataMember]
    public string DefaultCalculationId { get; set; }

    [DataMember]
    public string DaylightingCalculationId { get; set; }

    [DataMember]
    public string EmergencyCalculationId { get; set; }

    public List<string> GetAllCalculationIds()
    {
        // Gathers the three per-mode ids in Default, Daylighting, Emergency order, filtered
        // through WhereNotNullValrefen, into a new list.
        return new string?[] { DefaultCalculationId, DaylightingCalculationId, EmergencyCalculationId }.WhereNotNullValrefen().ToList();
    }

    public DateTime? CalculatedUtc
    {
        get
        {
            return Mode switch
            {
                CalcPointsMode.Default => DefaultCalculatedUtc,
                CalcPointsMode.Daylighting => DaylightingCalculatedUtc,
                CalcPointsMode.Emergency => EmergencyCalculatedUtc,
                _ => null
            };
        }
        set
        {
            switch (Mode)
            {
                case CalcPointsMode.Default:
                    DefaultCalculatedUtc = value;
                    break;
                case CalcPointsMode.Daylighting:
                    DaylightingCalculatedUtc = value;
                    break;
                case CalcPointsMode.Emergency:
                    EmergencyCalculatedUtc = value;
                    break;
                case CalcPointsMode.None:
                case CalcPointsMode.Default | CalcPointsMode.Daylighting:
                default:
                    break;
            }
        }
    }

    public DateTime? CalculatedLocal => CalculateCalulatedLocal();
    /// <summary>
    /// Converts the current mode's UTC timestamp to the machine's local zone on every read; a
    /// missing timestamp stays null.
    /// </summary>
    private DateTime? CalculateCalulatedLocal()
    {
        return CalculatedUtc is null ? null : TimeZoneInfo.ConvertTimeFromUtc(CalculatedUtc.Value, TimeZoneInfo.Local);
    }

    /// <summary>
    /// Keeping as DefaultCalculatedUtc for backwards compatibility
    /// </summary>
    [DataMember(Name = "CalculatedUtc")]
    public DateTime? DefaultCalculatedUtc { get; set; }

    [DataMember]
    public DateTime? DaylightingCalculatedUtc { get; set; }

    [DataMember]
    public DateTime? EmergencyCalculatedUtc { get; set; }

    public CalcPointSet CalcPoints
    {
        get
        {
            return Mode switch
            {
                CalcPointsMode.Default => DefaultCalcPoints,
                CalcPointsMode.Daylighting => DaylightingCalcPoints,
                CalcPointsMode.Emergency => EmergencyCalcPoints,
                _ => null
            };
        }
        set
        {
            switch (Mode)
            {
                case CalcPointsMode.Default:
                    DefaultCalcPoints = value;
                    break;
                case CalcPointsMode.Daylighting:
                    DaylightingCalcPoints = value;
                    break;
                case CalcPointsMode.Emergency:
                    EmergencyCalcPoints = value;
                    break;
                case CalcPointsMode.None:
                case CalcPointsMode.Default | CalcPointsMode.Daylighting:
                default:
                    break;
            }
        }
    }

    /// <summary>
    /// False when the current mode has no set, the set has no point list, or the list is empty;
    /// comparing a null count with &gt; gives false.
    /// </summary>
    public bool HasCalcPoints => CalcPoints?.Points?.Count > 0;

    /// <summary>
    /// Keeping as DefaultCalcPoints for backwards compatibility
    /// </summary>
    [DataMember(Name = "CalcPoints")]
    public CalcPointSet? DefaultCalcPoints { get; set; }

    [DataMember]
    public CalcPointSet? DaylightingCalcPoints { get; set; }

    [DataMember]
    public CalcPointSet? EmergencyCalcPoints { get; set; }
    #endregion
    #region ICalcPointsStandard Properties
    public Region3 Geometry
    {
        get => _Geometry;
        // Dropping the cached transform makes the next Transform read rebuild it from the new
        // region. In Normal aiming the meter direction also follows the new region's normal.
        set
        {
            _Geometry = value;
            _Transform = null;

            if (MeterAiming == MeterAimingMode.Normal)
                UpdateOrientTilt();
        }
    }

    public Region3 ModifiedGeometry
    {
        // Built on first read; while Geometry is null nothing is stored, so every read retries and
        // returns null.
        get
        {
            if (_ModifiedGeometry is null)
                CalculateModifiedGeometry();

            return _ModifiedGeometry;
        }
    }

    /// <summary>
    /// Maps the region into the flat local frame, insets it by BoundaryOffset through a negative 2D
    /// buffer, lifts it by GridOffset along local Z and maps it back. The result is parallel to
    /// Geometry and displaced along its normal. A null result from Buffer2D skips the lift and
    /// leaves the value null.
    /// </summary>
    private void CalculateModifiedGeometry()
    {
        if (Geometry is null) return;
        _ModifiedGeometry = Geometry.Transform(Transform);

        _ModifiedGeometry = _ModifiedGeometry.Buffer2D(-BoundaryOffset, 6);

        // Move the grid to the exact top or bottom for easier calculation
        if (_ModifiedGeometry is not null)
        {
            _ModifiedGeometry = _ModifiedGeometry.Transform(Transform3.CreateTranslation(new(0.0, 0.0, GridOffset)));
            _ModifiedGeometry = _ModifiedGeometry.Transform(Transform.Inverse);
        }
    }

    public Transform3 Transform
    {
        get
        {
            if (_Transform == null)
                _Transform = CalculateTransform();

            return _Transform;
        }
    }

    /// <summary>
    /// Builds the world-to-local transform in steps. It rotates the region normal onto +Z, moves
    /// the first endpoint of the largest surface's longest boundary edge to the origin, turns that
    /// edge onto +X, and finally spins about Z by Rotation converted to radians. Each step acts on
    /// coordinates already changed by the earlier ones, so their order matters. For a horizontal
    /// floor whose longest edge runs along world Y, the edge alignment turns it a quarter turn, so
    /// rows of points run parallel to that edge.
    /// </summary>
    private Transform3 CalculateTransform()
    {
        LineSegment3 rotateLine = Geometry.LargestSurface.Boundary.LongestEdge();

        // rotate the surface parallel to the x/y plane
        Transform3 transform = Transform3.Identity;
        transform = transform.RotateAlign(Geometry.UnitNormal, Vector3.UnitZ);

        // The edge endpoints are pushed through the rotation built so far, so the translation and
        // the alignment use coordinates in the already flattened frame.
        Vector3 rotateP1 = rotateLine.P1.Transform(transform);
        Vector3 rotateP2 = rotateLine.P2.Transform(transform);
        transform = transform.TranslateToOrigin(rotateP1);
        transform = transform.RotateAlign(rotateP2 - rotateP1, Vector3.UnitX);

        // Negative since we are transforming the Geometry, not the transformed Geometry
        transform = transform.Rotate(Transform3.RotationAxis.Z, -ValrefenUnitConversion.ToRadians(Rotation));
        return transform;
    }

    #region ICalcPointsStandard Properties
    [DataMember]
    public Vector3 DirectionU { get; set; }

    [DataMember]
    public Vector3 DirectionV { get; set; }

    public Vector3 Normal
    {
        get
        {
            // Stays null until both directions are set. After that the value is cached and is
            // cleared only by point generation.
            if (_Normal is null && DirectionU is not null && DirectionV is not null)
                _Normal = CalculateNormal();

            return _Normal;
        }
    }

    private Vector3 CalculateNormal()
    {
        // U crossed with V follows the right-hand rule; swapping the two directions would flip the
        // normal.
        return Vector3.CrossProduct(DirectionU, DirectionV).Unit();
    }
    #endregion
    #endregion

    #region CalcPoint Properties
    /// <summary>
    /// Point generation sets this to the grid anchor: the bounding-box centre or the first boundary
    /// node. After generation it holds world coordinates.
    /// </summary>
    [DataMember]
    public Vector3 Origin { get; set; } = new Vector3();

    [DataMember(Name = "SpacingLocked")]
    private bool _SpacingLocked = true;

    public bool SpacingLocked
    {
        get
        {
            return _SpacingLocked;
        }
        set
        {
            _SpacingLocked = value;

            // Locking copies the U spacing onto V through SpacingV's setter, which also resets
            // status.
            if (_SpacingLocked) SpacingV = _SpacingU;

            ResetStatus();
        }
    }

    [DataMember(Name = "SpacingU")]
    private double _SpacingU = 2;

    public double SpacingU
    {
        get
        {
            return _SpacingU;
        }
        set
        {
            UpdatingCount++;
            _SpacingU = value;

            // When locked and the values differ, this calls SpacingV. That setter then sees equal
            // values and does not call back, so the recursion stops after one hop. Example: locked
            // at 2, setting U to 3 stores 3, then 3 differs from 2, so SpacingV becomes 3; inside
            // that call 3 equals 3, so nothing further happens. The counter peaks at 2 during
            // this.
            if (SpacingLocked && _SpacingU != _SpacingV) SpacingV = value;

            ResetStatus();
            UpdatingCount--;
        }
    }

    [DataMember(Name = "SpacingV")]
    private double _SpacingV = 2;

    public double SpacingV
    {
        get
        {
            return _SpacingV;
        }
        set
        {
            UpdatingCount++;
            _SpacingV = value;

            // Mirror of SpacingU: when locked and the values differ, it calls back into SpacingU,
            // which finds them equal and stops.
            if (SpacingLocked && _SpacingU != _SpacingV) SpacingU = value;

            ResetStatus();
            UpdatingCount--;
        }
    }

    [DataMember(Name = "Offset")]
    private Vector3 _Offset = new Vector3();

    public double OffsetU
    {
        get
        {
            return _Offset.X;
        }
        set
        {
            // Stored modulo SpacingU, so offsets of a whole spacing or more wrap around. With
            // spacing 2, setting 5 stores 1 and setting -5 stores -1, because the C# remainder
            // keeps the sign. Changing the spacing later does not re-wrap the stored value.
            _Offset = _Offset.WithX(value % SpacingU);
            ResetStatus();
        }
    }

    public double OffsetV
    {
        get
        {
            return _Offset.Y;
        }
        set
        {
            // Wrapped modulo SpacingV, the same way as OffsetU.
            _Offset = _Offset.WithY(value % SpacingV);
            ResetStatus();
        }
    }

    public double GridOffset
    {
        get
        {
            return _Offset.Z;
        }
        set
        {
            // Not wrapped: this is the distance along local Z by which the grid plane is lifted
            // off the region, and candidate points are placed at this height.
            _Offset = _Offset.WithZ(value);
            ResetStatus();
        }
    }

    [DataMember(Name = "BoundaryOffset")]
    private double _BoundaryOffset;

    public double BoundaryOffset
    {
        get
        {
            return _BoundaryOffset;
        }
        set
        {
            // The inset is applied as a negative 2D buffer, so positive values shrink the outline
            // and negative values grow it.
            _BoundaryOffset = value;
            ResetStatus();
        }
    }

    [DataMember(Name = "Rotation")]
    private double _Rotation = 0;

    public double Rotation
    {
        get
        {
            return _Rotation;
        }
        set
        {
            // Rotation, in degrees about local Z after edge alignment, is baked into Transform, so
            // the cached transform must be dropped.
            _Rotation = value;
            _Transform = null;
            ResetStatus();
        }
    }

    [DataMember(Name = "Center")]
    private bool _Center = true;

    public bool Center
    {
        get
        {
            return _Center;
        }
        set
        {
            // During generation this chooses the bounding-box centre over the first boundary node
            // as Origin, and enables the half-spacing shift applied for even point counts.
            _Center = value;
            ResetStatus();
        }
    }

    [DataMember(Name = "IncludePointsInHoles")]
    private bool _IncludePointsInHoles = false;

    public bool IncludePointsInHoles
    {
        get
        {
            return _IncludePointsInHoles;
        }
        set
        {
            // Passed inverted as the hole argument of Contains2D during generation.
            _IncludePointsInHoles = value;
            ResetStatus();
        }
    }

    [DataMember(Name = "IncludePointsOnBoundaries")]
    private bool _IncludePointsOnBoundaries = false;

    public bool IncludePointsOnBoundaries
    {
        get
        {
            return _IncludePointsOnBoundaries;
        }
        set
        {
            _IncludePointsOnBoundaries = value;
            ResetStatus();
        }
    }

    [DataMember(Name = "MeterAiming")]
    private MeterAimingMode _MeterAiming = MeterAimingMode.Normal;

    public MeterAimingMode MeterAiming
    {
        get
        {
            return _MeterAiming;
        }
        set
        {
            // Recomputes MeterDirection and the editor flags for the new preset before resetting
            // status.
            _MeterAiming = value;
            UpdateOrientTilt();
            ResetStatus();
        }
    }

    [DataMember]
    public OrientTiltNadir MeterDirection { get; set; } = new OrientTiltNadir();

    public double MeterOrient
    {
        get
        {
            return MeterDirection.Orient;
        }
        set
        {
            // Builds a fresh OrientTiltNadir from the new orient and the current tilt rather than
            // changing the existing instance.
            MeterDirection = new OrientTiltNadir(value, MeterTilt);
            ResetStatus();
        }
    }

    public double MeterTilt
    {
        get
        {
            return MeterDirection.Tilt;
        }
        set
        {
            MeterDirection = new OrientTiltNadir(MeterOrient, value);
            ResetStatus();
        }
    }

    /// <summary>
    /// Not a data member; UpdateOrientTilt restores this and the related flags after loading.
    /// </summary>
    public bool MeterDirectionEnabled { get; set; }

    public bool MeterDirectionReadOnly { get; set; } = true;

    [DataMember(Name = "MeterAimingPoint")]
    private Vector3 _MeterAimingPoint = new Vector3();

    // For CalcPoints
    public double MeterAimingPointX
    {
        get
        {
            return _MeterAimingPoint.X;
        }
        set
        {
            // Each component setter replaces the whole aiming-point vector with one component
            // changed, then resets status.
            _MeterAimingPoint = _MeterAimingPoint.WithX(value);
            ResetStatus();
        }
    }

    public double MeterAimingPointY
    {
        get
        {
            return _MeterAimingPoint.Y;
        }
        set
        {
            _MeterAimingPoint = _MeterAimingPoint.WithY(value);
            ResetStatus();
        }
    }

    public double MeterAimingPointZ
    {
        get
        {
            return _MeterAimingPoint.Z;
        }
        set
        {
            _MeterAimingPoint = _MeterAimingPoint.WithZ(value);
            ResetStatus();
        }
    }

    public bool MeterAimingPointEnabled { get; set; }

    [DataMember]
    public double RangeMinimum { get; set; }

    [DataMember]
    public double RangeMaximum { get; set; }

    [DataMember]
    public string DaylightingSiteStamp { get; set; }

    [DataMember]
    public string DaylightingConditionStamp { get; set; }

    public string DaylightingSiteStampText
    {
        get
        {
            // Shows the stamp only when daylighting results are being viewed and are Calculated;
            // otherwise it returns null even if a stamp is stored.
            if (Mode is not CalcPointsMode.Daylighting || Status is not CalcPointsStatus.Calculated)
                return null;

            return DaylightingSiteStamp;
        }
    }

    public string DaylightingConditionStampText
    {
        get
        {
            if (Mode is not CalcPointsMode.Daylighting || Status is not CalcPointsStatus.Calculated)
                return null;

            return DaylightingConditionStamp;
        }
    }

    public double TextSize
    {
        get
        {
            // Scales with the grid: a U spacing of 2 gives text of size 0.7.
            return SpacingU * 0.35;
        }
    }

    public OrientTiltRollSpin TextOrientation => CalculateTextOrientation();

    /// <summary>
    /// Starts from the spherical angles of the normal. For a normal exactly equal to +Z, orient is
    /// shifted by the U direction's orient and wrapped into the range -π to π; if it then points
    /// more than a quarter turn away, half a turn is added so the text does not read upside down.
    /// For example, 0 + 2.5 gives 2.5, which exceeds π/2, so it becomes about 5.64; it is not
    /// wrapped again. A normal with zero Z (a vertical plane) gets a quarter-turn negative roll and
    /// a half turn of orient. Every other tilt uses the normal's angles unchanged.
    /// </summary>
    private OrientTiltRollSpin CalculateTextOrientation()
    {
        Vector3 normal = Normal;
        Vector3 dirU = DirectionU;

        Spherical sphericalNormal = new(normal);

        // These will be reset if the Normal is directly along z
        double orient = sphericalNormal.Orient;
        double tilt = sphericalNormal.Tilt;

        // Default to 0.0 instead of PI/2 or -PI/2, but only for text orientation
        // This creates vertical text facing the default direction.
        double roll = 0.0;

        if (normal == Vector3.UnitZ)
        {
            Spherical sphericalU = new(dirU);

            orient += sphericalU.Orient;
            orient = NumericExtensions.BoundAngleRadians(orient, -Math.PI, Math.PI, 2.0 * Math.PI);

            if (Math.Abs(orient) > Math.PI * 0.5)
                orient += Math.PI;
        }
        else if (normal.Z.AlmostEquals(0.0)) // Normal is along the x-y plane (vertical along z)
        {
            roll = -Math.PI / 2;
            orient += Math.PI;
        }

        return new(orient, tilt, 0.0, roll);
    }
    #endregion

    #region Constructors
    public PlanarCalcPointGrid()
    {

    }

    public PlanarCalcPointGrid(string name, Metric metric)
    {
        Name = name;
        Metric = metric;
    }
    #endregion

    #region Public Properties
    /// <summary>
    /// True only when both Name and Id are null or empty.
    /// </summary>
    public bool MultiEditInstance => String.IsNullOrEmpty(Name) && String.IsNullOrEmpty(Id);
    #endregion

    #region Public Methods
    public void CreateCalcPoints(Region3 geometry)
    {
        // Assigning through the property drops the cached transform and refreshes the normal-aimed
        // meter direction before generation.
        Geometry = geometry;
        CreateCalcPoints();
    }

    /// <summary>
    /// Generates CalcPoints from the settings provided, overwriting all previously generated points.<para />
    /// </summary>
    /// <exception cref="NotImplementedException"></exception>
    public bool CreateCalcPoints()
    {
        // Only Illuminance is generated. Every other metric, whether listed or caught by the
        // discard arm, throws NotImplementedException. The boolean comes from the generic overload
        // and is false when generation is blocked.
        return Metric switch
        {
            Metric.Illuminance => CreateCalcPoints<IlluminanceCalcPoint>(),
            Metric.VerticalIlluminance or
            Metric.SemicylindricalIlluminance or
            Metric.HemisphericalIlluminance or
            Metric.SurroundIlluminance or
            Metric.InterreflectedIlluminance or
            Metric.Exitance or
            Metric.LuminanceDiffuse or
            Metric.UnifiedGlareRating or
            Metric.DaylightFactor or
            Metric.AverageDaylightIlluminance or Metric.MinimumDaylightIlluminance or Metric.MaximumDaylightIlluminance or
            Metric.BasicDaylightAutonomy or Metric.ContinuousDaylightAutonomy or
            Metric.MinimumDaylightAutonomy or Metric.MaximumDaylightAutonomy or
            Metric.UsefulDaylightAutonomySupplementary or Metric.UsefulDaylightAutonomy or Metric.UsefulDaylightAutonomyExcessive or
            Metric.AnnualDaylightExposure or Metric.AnnualSunlightExposure or
            Metric.GlareRating or Metric.MaximumIntensity or
            Metric.RoadwayLuminance or Metric.VeilingLuminance or Metric.ThreshholdIncrement => throw new NotImplementedException("Cannot create calc points of type:  " + Metric.ToString()),
            _ => throw new NotImplementedException("Cannot create calc points of type:  " + Metric.ToString()),
        };
    }

    private bool CreateCalcPoints<T>() where T : ICalcPoint, new()
    {
        // Returns false without touching any state while a spacing setter is mid-update or there
        // is no region.
        if (Updating || Geometry is null) return false;

        CalcPointSet calcPoints = new() { Name = Name, Id = Id, Metric = Metric };

        switch (MeterAiming)
        {
            case MeterAimingMode.Normal:
                // Normal aiming uses the region's world-space unit normal. Every other preset uses
                // the negated meter direction vector.
                calcPoints.MeterDirection = Geometry.UnitNormal;
                break;
            default:
                calcPoints.MeterDirection = -MeterDirection.Direction;
                break;
        }

        // The backing field is written directly so the setter does not drop _Transform. From here
        // until the restore below, Geometry reads return the flattened local copy.
        _Geometry = Geometry.Transform(Transform);

        // The inset is taken in the local frame. A null result skips the layout entirely, yet an
        // empty point set is still stored and true is returned.
        _ModifiedGeometry = Geometry.Buffer2D(-BoundaryOffset, 6);

        // Move the grid to the exact top or bottom for easier calculation
        if (_ModifiedGeometry is not null)
        {
            _ModifiedGeometry = _ModifiedGeometry.Transform(Transform3.CreateTranslation(new(0.0, 0.0, GridOffset)));

            Vector3 min = _ModifiedGeometry.BoundingBox.Minimum;
            Vector3 max = _ModifiedGeometry.BoundingBox.Maximum;

            // The bounding-box centre anchors a centred grid. Otherwise the first node of the
            // first surface is used, or the world origin when there are no surfaces.
            if (Center)
                Origin = (min + max) / 2;
            else
                Origin = _ModifiedGeometry.Surfaces.ElementAtOrDefault(0)?.Boundary.Nodes[0] ?? Vector3.Origin;

            // Each side's distance from Origin is passed through CeilingNearest with the spacing
            // to set the first and last row and column. The loops further down still widen the
            // range if it falls short of the box.
            double startU = Origin.X - ValrefenMath.CeilingNearest(Origin.X - min.X, SpacingU);
            double endU = Origin.X + ValrefenMath.CeilingNearest(max.X - Origin.X, SpacingU);
            double startV = Origin.Y - ValrefenMath.CeilingNearest(Origin.Y - min.Y, SpacingV);
            double endV = Origin.Y + ValrefenMath.CeilingNearest(max.Y - Origin.Y, SpacingV);

            if (Center)
            {
                // When the box width, counted in spacings and rounded up, is even, the lattice
                // shifts half a spacing so points sit symmetrically about the centre. Example:
                // width 8 with spacing 2 gives a count of 4, which is even, so points fall at
                // centre ±1 and ±3 instead of 0, ±2 and ±4.
                if (Convert.ToInt32(Math.Ceiling((max.X - min.X) / SpacingU)).IsEven())
                {
                    startU += SpacingU / 2;
                    endU += SpacingU / 2;
                }

                if (Convert.ToInt32(Math.Ceiling((max.Y - min.Y) / SpacingV)).IsEven())
                {
                    startV += SpacingV / 2;
                    endV += SpacingV / 2;
                }
            }

            // User offsets, already wrapped within one spacing, are added after centring.
            startU += OffsetU;
            endU += OffsetU;
            startV += OffsetV;
            endV += OffsetV;

            // Keep points to the bounding box, should go off the geometry if odd offsets are specified
            for (; startU > min.X; startU -= SpacingU) { }
            for (; endU < max.X; endU += SpacingU) { }
            for (; startV > min.Y; startV -= SpacingV) { }
            for (; endV < max.Y; endV += SpacingV) { }

            int totalCount = Convert.ToInt32((endU - startU) / SpacingU * ((endV - startV) / SpacingV));

            // Both bounds are inclusive. Each candidate is tested in the lifted local plane, and
            // Contains2D decides how boundary points and hole points are treated.
            for (double u = startU; u <= endU; u += SpacingU)
            {
                for (double v = startV; v <= endV; v += SpacingV)
                {
                    Vector3 calcPointLocation = new(u, v, GridOffset);
                    if (_ModifiedGeometry.Contains2D(calcPointLocation, IncludePointsOnBoundaries, !IncludePointsInHoles))
                    {
                        calcPoints.Points.Add(new T() { Position = calcPointLocation });
                    }
                }
            }
        }

        if (_ModifiedGeometry is not null)
        {
            // The directions are first stored as points one unit from Origin along local X and Y,
            // so they can pass through the inverse transform like positions.
            DirectionU = Origin + Vector3.UnitX;
            DirectionV = Origin + Vector3.UnitY;
        }
        // The points, and then the region, Origin and directions below, are mapped back from the
        // local frame to world space.
        calcPoints.Transform(Transform.Inverse);

        _Geometry = Geometry.Transform(Transform.Inverse);
        _ModifiedGeometry = _ModifiedGeometry?.Transform(Transform.Inverse);
        if (_ModifiedGeometry is not null)
        {
            Origin = Origin.Transform(Transform.Inverse);
            DirectionU = DirectionU.Transform(Transform.Inverse);
            DirectionV = DirectionV.Transform(Transform.Inverse);

            // Subtracting the transformed Origin cancels the translation part, turning the mapped
            // points back into pure directions before they are normalised.
            DirectionU -= Origin;
            DirectionV -= Origin;

            DirectionU = DirectionU.Unit();
            DirectionV = DirectionV.Unit();
        }
        // Cleared so the next Normal read recomputes it from the new directions.
        _Normal = null;

        // The set goes into the current mode's slot. Under None or a combined value it is
        // discarded, yet true is still returned. Status and timestamps are not updated here.
        switch (Mode)
        {
            case CalcPointsMode.Default:
                DefaultCalcPoints = calcPoints;
                break;
            case CalcPointsMode.Daylighting:
                DaylightingCalcPoints = calcPoints;
                break;
            case CalcPointsMode.Emergency:
                EmergencyCalcPoints = calcPoints;
                break;
            case CalcPointsMode.None:
                break;
                // No default case for combination
        }

        return true;
    }

    private void UpdateOrientTilt()
    {
        // Sets the meter direction and editor flags for each aiming preset. Normal uses the region
        // normal, or a fixed fallback when there is no region; the horizontal and vertical presets
        // use fixed angle pairs. Only Directional makes the direction editable, and it leaves the
        // stored direction as it is. Unrecognised modes change nothing.
        switch (MeterAiming)
        {
            case MeterAimingMode.Normal:
                MeterDirectionEnabled = true;
                MeterDirectionReadOnly = true;
                MeterAimingPointEnabled = false;

                MeterDirection = Geometry is null ? new(0.0, 0.0) : new(Geometry.UnitNormal);

                break;
            case MeterAimingMode.HorizontalUp:
                MeterDirectionEnabled = true;
                MeterDirectionReadOnly = true;
                MeterAimingPointEnabled = false;

                MeterDirection = new(0.0, 0.0);

                break;
            case MeterAimingMode.HorizontalDown:
                MeterDirectionEnabled = true;
                MeterDirectionReadOnly = true;
                MeterAimingPointEnabled = false;

                MeterDirection = new(0.0, 180.0);

                break;
            case MeterAimingMode.VerticalNorth:
                MeterDirectionEnabled = true;
                MeterDirectionReadOnly = true;
                MeterAimingPointEnabled = false;

                MeterDirection = new(90.0, -90.0);

                break;
            case MeterAimingMode.VerticalEast:
                MeterDirectionEnabled = true;
                MeterDirectionReadOnly = true;
                MeterAimingPointEnabled = false;

                MeterDirection = new(0.0, -90.0);

                break;
            case MeterAimingMode.VerticalSouth:
                MeterDirectionEnabled = true;
                MeterDirectionReadOnly = true;
                MeterAimingPointEnabled = false;

                MeterDirection = new(-90.0, -90.0);

                break;
            case MeterAimingMode.VerticalWest:
                MeterDirectionEnabled = true;
                MeterDirectionReadOnly = true;
                MeterAimingPointEnabled = false;

                MeterDirection = new(180.0, -90.0);

                break;
            case MeterAimingMode.Directional:
                MeterDirectionEnabled = true;
                MeterDirectionReadOnly = false;
                MeterAimingPointEnabled = false;
                break;
            default:
                break;
        }
    }
    #endregion

    #region Serialization Tasks
    /// <summary>
    /// This should be implemented for all models that inherit this model if needed.
    /// </summary>
    /// <param name="context"></param>
    [OnDeserializing]
    void OnDeserializingMethod(StreamingContext context)
    {
        // Defaults in case these values are missing from the serialized data
        Enabled = true;
        // This runs before members are read, so data saved without a Mode loads as Default.
        // Enabled is likewise defaulted to true above, because the data contract serializer skips
        // constructors and field initializers.
        Mode = CalcPointsMode.Default;
    }

    [OnDeserialized]
    void OnDeserializedMethod(StreamingContext context)
    {
        // Data without a MeterDirection gets an empty one. Geometry is not a data member, so in
        // Normal aiming the direction falls back to the fixed pair until Geometry is assigned; the
        // call also restores the unserialised editor flags.
        if (MeterDirection == null)
            MeterDirection = new();

        UpdateOrientTilt();
    }
    #endregion
}
