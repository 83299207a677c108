/*
 * Holds older calculation-point data for DataContract serialization: a named CalcPointSet carries
 * a metric, a list of points and meter aiming settings. Points are polymorphic through ICalcPoint,
 * carrying one value or a list of values, optionally with a direction. Transform on the set
 * forwards to each point, which moves its position and, for directional kinds, its direction.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Obsolete.Calculation.Layout.Polar;

// ReSharper disable PossibleUnintendedReferenceComparison

namespace Valrefen.Core.Obsolete.CalcPoints;


[DataContract(Namespace = "")]
public class CalcPointSet
{

    /// <summary>
    /// The aiming mode decides how _MeterAimingVector is read; a new set starts as Uniform.
    /// </summary>
    [DataMember(Name = "MeterAiming")] private MeterAiming _MeterAiming = MeterAiming.Uniform;

    [DataMember] public CalcPointsList Points { get; set; } = new();

    /// <summary>
    /// One backing vector serves both MeterDirection and MeterAimingPoint, so setting either one
    /// overwrites the other.
    /// </summary>
    [DataMember(Name = "MeterAimingVector")] private Vector3 _MeterAimingVector = new Vector3();
    [DataMember]
    public String Name {
        get; set;
    }
    [DataMember]
    public String Id {
        get; set;
    }
    [DataMember]
    public Metric Metric {
        get; set;
    }
    public MeterAiming MeterAiming {
        get => _MeterAiming;
        set => _MeterAiming = value;
    }

    /// <summary>
    /// Returns the shared vector only while the mode is Uniform, else null; setting it also
    /// switches the mode to Uniform.
    /// </summary>
    public Vector3? MeterDirection {
        get => MeterAiming == MeterAiming.Uniform ? _MeterAimingVector : null;
        set
            {
            _MeterAiming = MeterAiming.Uniform;
            _MeterAimingVector = value;
            }
    }

    /// <summary>
    /// Example: after MeterDirection = d and then MeterAimingPoint = p, MeterDirection reads null
    /// and the shared vector holds p.
    /// </summary>
    public Vector3? MeterAimingPoint {
        get => MeterAiming == MeterAiming.AtPoint ? _MeterAimingVector : null;
        set
            {
            _MeterAiming = MeterAiming.AtPoint;
            _MeterAimingVector = value;
            }
    }

    /// <summary>
    /// Each point is changed in place; the meter aiming vector is left as it was.
    /// </summary>
    public void Transform(Transform3 transformation) {
        foreach (var calcPoint in Points)
            calcPoint.Transform(transformation);
    }
}

/// <summary>
/// The KnownType list names the five concrete point classes the serializer may meet behind
/// ICalcPoint; each element is written as a CalcPoint item.
/// </summary>
[CollectionDataContract(Namespace = "", ItemName = "CalcPoint")]
[KnownType(typeof(SingleValueCalcPoint))]
[KnownType(typeof(SingleValueDirectionalCalcPoint))]
[KnownType(typeof(MultiValueCalcPoint))]
[KnownType(typeof(MultiValueDirectionalCalcPoint))]
[KnownType(typeof(IlluminanceCalcPoint))]
public class CalcPointsList : List<ICalcPoint>
{
}

[CollectionDataContract(Namespace = "", ItemName = "Value")]
public class ValuesList : List<double>
{
}

/// <summary>
/// Total and Direct have no DataMember of their own; they read and write Values[0] and Values[1],
/// so serialized data carries them as the first two list items.
/// </summary>
[DataContract(Namespace = "")]
public class IlluminanceCalcPoint : MultiValueCalcPoint
{
    public IlluminanceCalcPoint() {
        Position = new Vector3();
        InitializeValues();
    }

    public IlluminanceCalcPoint(Vector3 position) {
        Position = position;
        InitializeValues();
    }

    public IlluminanceCalcPoint(Vector3 position, double total, double direct) {
        Position = position;
        // Values must hold two entries before Total and Direct are set, because the base
        // constructor leaves an empty list and indexing it would throw.
        InitializeValues();
        Total = total;
        Direct = direct;
    }

    private void InitializeValues() {
        Values = new ValuesList {
            0, 0
        };
    }

    public double Total {
        get => Values[0];
        set => Values[0] = value;
    }

    public double Direct {
        get => Values[1];
        set => Values[1] = value;
    }

    /// <summary>
    /// Example: Total 120 and Direct 80 give Interreflected 40.
    /// </summary>
    public double Interreflected => Total - Direct;
}

[DataContract(Namespace = "")]
public class MultiValueCalcPoint : ICalcPoint, IMultiValue
{
    [DataMember]
    public Vector3 Position { get; set; }
    [DataMember]
    public ValuesList Values { get; set; }

    public MultiValueCalcPoint() {
        Position = new Vector3();
        Values = new ValuesList();
    }

    public MultiValueCalcPoint(Vector3 position) {
        Position = position;
        Values = new ValuesList();
    }

    public MultiValueCalcPoint(Vector3 position, ValuesList values) {
        Position = position;
        Values = values;
    }

    /// <summary>
    /// Position.Transform returns a vector that is stored back, so callers see the moved position.
    /// </summary>
    public virtual void Transform(Transform3 transform) {
        Position = Position.Transform(transform);
    }
}

[DataContract(Namespace = "")]
public class MultiValueDirectionalCalcPoint : MultiValueCalcPoint, IDirectional
{
    [DataMember]
    public Vector3 Direction { get; set; }

    /// <summary>
    /// The base parameterless constructor runs first and supplies Position and an empty Values
    /// list.
    /// </summary>
    public MultiValueDirectionalCalcPoint() {
        Direction = new Vector3();
    }

    public MultiValueDirectionalCalcPoint(Vector3 position, Vector3 direction) {
        Position = position;
        Direction = direction;
        Values = new ValuesList();
    }

    public MultiValueDirectionalCalcPoint(Vector3 position, Vector3 direction, ValuesList values) {
        Position = position;
        Direction = direction;
        Values = values;
    }

    /// <summary>
    /// The base call moves the position first; the direction is then transformed the same way.
    /// </summary>
    public override void Transform(Transform3 transform) {
        base.Transform(transform);
        Direction = Direction.Transform(transform);
    }
}

[DataContract(Namespace = "")]
public class SingleValueCalcPoint : ICalcPoint, ISingleValue
{
    [DataMember]
    public Vector3 Position { get; set; }
    [DataMember]
    public double Value { get; set; }

    public SingleValueCalcPoint() {
        Position = new Vector3();
    }

    public SingleValueCalcPoint(Vector3 position) {
        Position = position;
    }

    /// <summary>
    /// Without this constructor Value stays 0.
    /// </summary>
    public SingleValueCalcPoint(Vector3 position, double value) {
        Position = position;
        Value = value;
    }

    public virtual void Transform(Transform3 transform) {
        Position = Position.Transform(transform);
    }
}

public class SingleValueDirectionalCalcPoint : SingleValueCalcPoint, IDirectional
{
    [DataMember]
    public Vector3 Direction { get; set; }

    public SingleValueDirectionalCalcPoint() {
        Direction = new Vector3();
    }

    /// <summary>
    /// Value stays 0 here.
    /// </summary>
    public SingleValueDirectionalCalcPoint(Vector3 position, Vector3 direction) {
        Position = position;
        Direction = direction;
    }

    public SingleValueDirectionalCalcPoint(Vector3 position, Vector3 direction, double value) {
        Position = position;
        Direction = direction;
        Value = value;
    }

    public override void Transform(Transform3 transform) {
        base.Transform(transform);
        Direction = Direction.Transform(transform);
    }
}
