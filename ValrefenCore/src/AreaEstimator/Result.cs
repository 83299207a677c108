/*
 * Scores one candidate lighting layout, stored as a key vector, a calculation type, a direct
 * lighting calculation and the estimator that produced it. Statistics, the per-criterion score
 * tables, the overall Score and the FailureScore are each computed on first read and cached. Each
 * later one reads the earlier ones: Statistics feeds Scores, and Scores feeds both Score and
 * FailureScore. Interpolate compares two results by validity and, when only one is valid, maps the
 * other's worst criterion against the valid one's matching score.
 */
using System.ComponentModel;
using System.Runtime.Serialization;

using Valrefen.Core.CalcPoints;
using System.Collections.Immutable;
using System.Diagnostics;

namespace Valrefen.Core.AreaEstimator;

/// <summary>
/// Represents a result of a series of direct lighting calculations.
/// </summary>
[DataContract(Namespace = "")]
[ImmutableObject(true)]
[DebuggerDisplay("{Key} {CalculationType} {Score}")]
public class Result {
  public Result(
    Vector3 key,
    CalculationType calculationType,
    DirectLightingCalculation calculation,
    AreaEstimator estimator
  ) {
    _Key = key;
    _CalculationType = calculationType;
    _Calculation = calculation;
    _Estimator = estimator;
  }

  /// <summary>
  /// The clone copies every field; the caches are cleared before the action runs, so the action
  /// sets the new input on the copy alone and the original stays unchanged.
  /// </summary>
  private Result ShallowCopyWith(Action<Result> action) {
    var copy = (Result)MemberwiseClone();
    copy._Statistics = null;
    copy._Score = null;
    copy._FailureScore = null;
    copy._Scores = null;
    action(copy);
    return copy;
  }

  /// <summary>
  /// Only the four input fields are data members; the cached values are not serialized and are
  /// rebuilt from these inputs on first read.
  /// </summary>
  [DataMember(Name = "Key")]
  private Vector3 _Key;
  public Vector3 Key => _Key;
  public Result WithKey(Vector3 value) => ShallowCopyWith(copy => copy._Key = value);

  [DataMember(Name = "CalculationType")]
  private CalculationType _CalculationType;
  public CalculationType CalculationType => _CalculationType;
  public Result WithCalculationType(CalculationType value) => ShallowCopyWith(copy => copy._CalculationType = value);
  public bool IsInvalid => (CalculationType == CalculationType.Invalid);

  [DataMember(Name = "Calculation")]
  private DirectLightingCalculation _Calculation;
  public DirectLightingCalculation Calculation => _Calculation;
  public Result WithCalculation(DirectLightingCalculation value) => ShallowCopyWith(copy => copy._Calculation = value);

  [DataMember(Name = "Estimator")]
  private AreaEstimator _Estimator;
  public AreaEstimator Estimator => _Estimator;
  public Result WithEstimator(AreaEstimator value) => ShallowCopyWith(copy => copy._Estimator = value);

  private Statistics _Statistics;
  public Statistics Statistics => _Statistics ?? (_Statistics = CreateStatistics());

  private Statistics CreateStatistics() {
    if (IsInvalid) {
      return new Statistics();
    }

    // Only CoreTemplate1 drops sample values below the layout's MinimumIlluminance before building
    // statistics; the listed mirrored, symmetrical and edge layouts use all values, and None or
    // any other layout gets empty statistics.
    switch (Estimator.Layout.PoleLayout) {
      case PoleLayout.CoreTemplate1:
        return new Statistics(
          Calculation.CalcPointsResults.Results.Select(r => r.WithValues(r.Values.Where(v => v >= Estimator.Layout.MinimumIlluminance).ToImmutableArray()))
        );
      case PoleLayout.CoreMirrored4:
      case PoleLayout.CoreSymmetrical4:
      case PoleLayout.CoreMirrored2:
      case PoleLayout.CoreSymmetrical2:
      case PoleLayout.EdgeMirrored2:
      case PoleLayout.EdgeSymmetrical2:
        return new Statistics(
          Calculation.CalcPointsResults.Results
        );
      case PoleLayout.None:
      default:
        return new Statistics();
    }
  }

  private double? _Score = null;

  public double Score {
    get {
      // Score and the other cached members are filled on first read and kept; With* copies start
      // with empty caches and compute them for their own values.
      if (_Score is not { } value) {
        _Score = value = CalculateScore();
      }
      return value;
    }
  }

  private double CalculateScore() {
    // A zero maximum yields NaN, which ScoreIsDegenerate detects.
    if (Statistics.Maximum == 0) {
      return double.NaN;
    }

    // The sign comes from the arbitrary scores (key false), but the magnitude is the sum of the
    // symmetrical scores (key true), skipping NaN entries. For example, symmetrical scores summing
    // to 1.3 give 1.3 if no arbitrary score is negative, otherwise -1.3.
    var hasNoNegativeScore = !Scores[false].Values.Where(v => !double.IsNaN(v)).Any(v => v < 0);

    var value = Scores[true].Values.Where(v => !double.IsNaN(v)).Sum();
    value = hasNoNegativeScore ? value : -value;
    return value;
  }
  /// <summary>
  /// Valid means the score passes IsFiniteNumber and is not negative, so a single negative
  /// arbitrary criterion makes the result invalid.
  /// </summary>
  public bool ScoreIsValid => Score.IsFiniteNumber() && Score >= 0;
  /// <summary>
  /// Almost valid also accepts an invalid result whose worst arbitrary criterion lies within 0.1 of
  /// zero.
  /// </summary>
  public bool ScoreIsAlmostValid => ScoreIsValid || Math.Abs(FailureScore.Value) <= 0.1;
  public bool ScoreIsDegenerate => double.NaN.Equals(Score);

  private KeyValuePair<string, double>? _FailureScore = null;

  public KeyValuePair<string, double> FailureScore {
    get {
      if (_FailureScore is not { } value) {
        // Picks the lowest non-NaN arbitrary score with its criterion name; if all are NaN,
        // DefaultIfEmpty yields a default pair with value 0.
        _FailureScore = value = Scores[false].Where(s => !double.IsNaN(s.Value)).DefaultIfEmpty().MinBy(s => s.Value);
      }
      return value;
    }
  }

  private ImmutableDictionary<bool, ImmutableDictionary<string, double>> _Scores = null;

  public ImmutableDictionary<bool, ImmutableDictionary<string, double>> Scores =>
    _Scores ?? (_Scores = CalculateScores());

  private ImmutableDictionary<bool, ImmutableDictionary<string, double>> CalculateScores() {
    // Each criterion becomes NaN when its layout target is not positive. For example, Minimum 40
    // against a target of 50 gives (40-50)/50 = -0.2.
    var minimumCriterion = (Estimator.Layout.MinimumIlluminance > 0) ? ((Statistics.Minimum - Estimator.Layout.MinimumIlluminance) / Estimator.Layout.MinimumIlluminance) : double.NaN;
    var averageCriterion = (Estimator.Layout.AverageIlluminance > 0) ? Math.Abs(Statistics.Average - Estimator.Layout.AverageIlluminance) / Estimator.Layout.AverageIlluminance : double.NaN;
    // Arbitrary average scores stay non-negative while the average deviates by at most this
    // fraction. With Average 55 and target 50, the deviation is 0.1, so (0.1-0.1)*0.5 = 0.
    var maximumAverageImportance = 0.1;
    var maximumToMinimumRatioSymmetryCriterion = (Estimator.Layout.MaximumToMinimumRatio > 0) ? Math.Abs(Statistics.MaximumToMinimumRatio - 1) / Estimator.Layout.MaximumToMinimumRatio : double.NaN;
    var maximumToMinimumRatioArbitraryCriterion = (Estimator.Layout.MaximumToMinimumRatio > 0) ? (Estimator.Layout.MaximumToMinimumRatio - Statistics.MaximumToMinimumRatio) / Estimator.Layout.MaximumToMinimumRatio : double.NaN;

    var heightCriterion = Key.Z / Estimator.Layout.LuminaireHeightMaximum;

    var areaGivenInFacilityCoordinateSystem = Key.X * Key.Y;
    var areaReferenceInFacilityCoordinateSystem = Estimator.SolutionSpaceBox.Extents.X * Estimator.SolutionSpaceBox.Extents.Y;
    // For example, solution-space extents of 10 by 10 and a key of 5 by 4 give (100-20)/100 = 0.8,
    // which scores 1.2 after AreaFactor.
    var areaCriterion = (areaReferenceInFacilityCoordinateSystem - areaGivenInFacilityCoordinateSystem) / areaReferenceInFacilityCoordinateSystem;

    // Symmetrical scores use absolute deviations and add the height and area terms; arbitrary
    // scores keep the sign, so they go negative when a requirement is missed.
    var symmetricalScores = ImmutableDictionary.CreateBuilder<string, double>();
    symmetricalScores["Minimum"] = Math.Abs(minimumCriterion) * MinimumFactor;
    symmetricalScores["Average"] = averageCriterion * AverageFactor;
    symmetricalScores["MaximumToMinimumRatio"] = maximumToMinimumRatioSymmetryCriterion * MaximumToMinimumRatioFactor;
    symmetricalScores["Height"] = heightCriterion * HeightFactor;
    symmetricalScores["Area"] = areaCriterion * AreaFactor;

    var arbitraryScores = ImmutableDictionary.CreateBuilder<string, double>();
    arbitraryScores["Minimum"] = minimumCriterion * MinimumFactor;
    arbitraryScores["Average"] = ((maximumAverageImportance - averageCriterion) * AverageFactor);
    arbitraryScores["MaximumToMinimumRatio"] = maximumToMinimumRatioArbitraryCriterion * MaximumToMinimumRatioFactor;

    var scores = ImmutableDictionary.CreateBuilder<bool, ImmutableDictionary<string, double>>();
    scores[true] = symmetricalScores.ToImmutable();
    scores[false] = arbitraryScores.ToImmutable();
    return scores.ToImmutable();
  }

  /// <summary>
  /// Interpolates estimations between area estimators.
  /// </summary>
  /// <param name="a"></param>
  /// <param name="b"></param>
  /// <returns>
  /// When both scores are valid, 2 is returned.<br/>
  /// When none of the scores are valid, 0.5 is returned.<br/>
  /// When only one of the scores is valid, the surviving 
  /// score is used and cannot exceed 1.<br/>
  /// </returns>
  public static double Interpolate(Result a, Result b) {

    if (a.ScoreIsValid && b.ScoreIsValid) {
      return 2.0;
    } else if (!a.ScoreIsValid && !b.ScoreIsValid) {
      return 0.5;
    } else {
      if (a.ScoreIsValid) {
        var bestScore = b.FailureScore;
        // The invalid result's worst criterion is always one of Minimum, Average or
        // MaximumToMinimumRatio, and the symmetrical table holds those keys too.
        var boundary = a.Scores[true][bestScore.Key];
        return ValrefenMath.InterpolateLinear(0, boundary, bestScore.Value, 0.0, 1.0);
      } else {
        var bestScore = a.FailureScore;
        var boundary = b.Scores[true][bestScore.Key];
        return ValrefenMath.InterpolateLinear(0, boundary, bestScore.Value, 0.0, 1.0);
      }
    }

  }

  /// <summary>
  /// These weights are public and mutable; changing them affects only results whose Scores cache
  /// has not been filled yet.
  /// </summary>
  public static double MinimumFactor = 0.5;
  public static double AverageFactor = 0.5;
  public static double MaximumToMinimumRatioFactor = 0.5;
  public static double AreaFactor = 1.5;
  public static double HeightFactor = 0.75;

}
