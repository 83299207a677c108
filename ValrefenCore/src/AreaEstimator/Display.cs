/*
 * Holds the display options for an area-estimator result, such as value labels, min/max
 * indicators, isolines, spatial map, shading, contour levels, poles and parking lines, as an
 * immutable data-contract object. Each option lives in a private serialized field exposed by a
 * read-only property and a With method that returns a changed shallow copy, leaving the original
 * untouched. AreaEstimatorResult reads ContourValues, and when it is null or empty per
 * IsNullOrEmptyValrefen, contour levels are derived from the results instead.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.AreaEstimator;

[DataContract(Namespace = "")]
[ImmutableObject(true)]
public class Display
{
    /// <summary>
    /// These initializers match the values the parameterless constructor passes;
    /// DataContractSerializer runs neither constructors nor initializers, so a member missing from
    /// the input keeps its type default.
    /// </summary>
    [DataMember(Name = "ValuesVisible")] private bool _ValuesVisible = false;
    [DataMember(Name = "ValuesSpacingFactor")] private double _ValuesSpacingFactor = 2;
    [DataMember(Name = "MinimumValueIndicator")] private bool _MinimumValueIndicator = true;
    [DataMember(Name = "MaximumValueIndicator")] private bool _MaximumValueIndicator = true;
    [DataMember(Name = "IsolinesVisible")] private bool _IsolinesVisible = true;
    [DataMember(Name = "SpatialMapVisible")] private bool _SpatialMapVisible = true;
    [DataMember(Name = "FlatShaded")] private bool _FlatShaded = true;
    [DataMember(Name = "ContourValues")] private ImmutableArray<double> _ContourValues;
    [DataMember(Name = "PolesVisible")] private bool _PolesVisible = true;
    [DataMember(Name = "ParkingLinesVisible")] private bool _ParkingLinesVisible = false;
    [DataMember(Name = "ParkingLinesSpacing")] private double _ParkingLinesSpacing = 0;
    /// <summary>
    /// Default parking space is 18 by 9, the same value the parameterless constructor passes.
    /// </summary>
    [DataMember(Name = "ParkingSpaceSize")] private Vector2 _ParkingSpaceSize = new Vector2(18, 9);

    /// <summary>
    /// Passes the same defaults as the field initializers, with null contour values.
    /// </summary>
    public Display() : this(
        false,
        2,
        true,
        true,
        true,
        true,
        true,
        null,
        true,
        false,
        0,
        new Vector2(18,9))
    {
    }

    public Display(bool valuesVisible,
        double valuesSpacingFactor,
        bool minimumValueIndicator,
        bool maximumValueIndicator,
        bool isolinesVisible,
        bool spatialMapVisible,
        bool flatShaded,
        IEnumerable<double> contourValues,
        bool polesVisible,
        bool parkingLinesVisible,
        double parkingLinesSpacing,
        Vector2 parkingSpaceSize)
    {
        _ValuesVisible = valuesVisible;
        _ValuesSpacingFactor = valuesSpacingFactor;
        _MinimumValueIndicator = minimumValueIndicator;
        _MaximumValueIndicator = maximumValueIndicator;
        _IsolinesVisible = isolinesVisible;
        _SpatialMapVisible = spatialMapVisible;
        _FlatShaded = flatShaded;
        // The parameterless constructor passes null here; the value goes through
        // EmptyIfNullValrefen before ToImmutableArray.
        _ContourValues = contourValues!.EmptyIfNullValrefen().ToImmutableArray();
        _PolesVisible = polesVisible;
        _ParkingLinesVisible = parkingLinesVisible;
        _ParkingLinesSpacing = parkingLinesSpacing;
        _ParkingSpaceSize = parkingSpaceSize;
    }

    /// <summary>
    /// MemberwiseClone copies every field into a new instance and the action then changes one field
    /// of the copy; the copy shares the same ContourValues array, which is immutable.
    /// </summary>
    private Display ShallowCopyWith(Action<Display> action)
    {
        var copy = (Display) MemberwiseClone();
        action(copy);
        return copy;
    }

    public bool ValuesVisible => _ValuesVisible;

    public Display WithValuesVisible(bool value) =>
        ShallowCopyWith(copy => copy._ValuesVisible = value);

    public double ValuesSpacingFactor => _ValuesSpacingFactor;

    public Display WithValuesSpacingFactor(double value) =>
        ShallowCopyWith(copy => copy._ValuesSpacingFactor = value);

    public bool MinimumValueIndicator => _MinimumValueIndicator;

    public Display WithMinimumValueIndicator(bool value) =>
        ShallowCopyWith(copy => copy._MinimumValueIndicator = value);

    public bool MaximumValueIndicator => _MaximumValueIndicator;

    public Display WithMaximumValueIndicator(bool value) =>
        ShallowCopyWith(copy => copy._MaximumValueIndicator = value);

    public bool IsolinesVisible => _IsolinesVisible;

    public Display WithIsolinesVisible(bool value) =>
        ShallowCopyWith(copy => copy._IsolinesVisible = value);

    public bool SpatialMapVisible => _SpatialMapVisible;

    public Display WithSpatialMapVisible(bool value) =>
        ShallowCopyWith(copy => copy._SpatialMapVisible = value);

    public bool FlatShaded => _FlatShaded;

    public Display WithFlatShaded(bool value) =>
        ShallowCopyWith(copy => copy._FlatShaded = value);

    public ImmutableArray<double> ContourValues => _ContourValues;

    /// <summary>
    /// Takes an ImmutableArray directly, so the null handling in the constructor is not applied and
    /// a default ImmutableArray is stored as given.
    /// </summary>
    public Display WithContourValues(ImmutableArray<double> value) =>
        ShallowCopyWith(copy => copy._ContourValues = value);

    public bool PolesVisible => _PolesVisible;

    public Display WithPolesVisible(bool value) =>
        ShallowCopyWith(copy => copy._PolesVisible = value);

    public bool ParkingLinesVisible => _ParkingLinesVisible;

    public Display WithParkingLinesVisible(bool value) =>
        ShallowCopyWith(copy => copy._ParkingLinesVisible = value);

    public double ParkingLinesSpacing => _ParkingLinesSpacing;

    /// <summary>
    /// Stored as given; no range is checked here.
    /// </summary>
    public Display WithParkingLinesSpacing(double value) =>
        ShallowCopyWith(copy => copy._ParkingLinesSpacing = value);

    public Vector2 ParkingSpaceSize => _ParkingSpaceSize;

    public Display WithParkingSpaceSize(Vector2 value) =>
        ShallowCopyWith(copy => copy._ParkingSpaceSize = value);
}
