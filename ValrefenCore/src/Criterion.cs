/*
 * Holds one immutable pass/fail rule for a measured value and tests values against it. A value
 * arrives in its own units, is converted into the criterion's units and rounded with the
 * criterion's precision settings. It then has to meet three checks: the mode bound, the variance
 * limit and the criterion's Or/And children, with each child testing the raw value again under its
 * own settings. Changes go through the With methods, which return altered copies. The rounded
 * target and the hash code are cached per instance and dropped in every copy. Equality compares
 * every serialized field, children included.
 */
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Properties;
using Newtonsoft.Json;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System;
using System.ComponentModel;
using System.Collections.Immutable;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
   /// <summary>
   /// Only fields marked DataMember are serialized, so the two caches are never written, and an
   /// instance read back computes them again on first use.
   /// </summary>
   [ImmutableObject(true)]
   [DataContract(Namespace = "")]
   public class Criterion : IEquatable<Criterion?>
   {
      [DataMember(Name = "TargetValue")]
      private double _TargetValue;
      [DataMember(Name = "Mode")]
      private CriterionMode _Mode;
      [DataMember(Name = "Statistic")]
      private StatisticType _Statistic;
      [DataMember(Name = "Metric")]
      private Metric _Metric;
      [DataMember(Name = "Units")]
      private Units _Units;
      [DataMember(Name = "PrecisionMode")]
      private DisplayPrecisionMode _PrecisionMode;
      [DataMember(Name = "Precision")]
      private int _Precision;
      [DataMember(Name = "AllowedVariance")]
      private double _AllowedVariance;
      [DataMember(Name = "VarianceMode")]
      private VarianceMode _VarianceMode;
      [DataMember(Name = "Operator")]
      private CriterionOperator _Operator;
      [DataMember(Name = "Children")]
      private ImmutableArray<Criterion> _Children;

      /// <summary>
      /// Parameterless form: a zero target in Target mode with no statistic, metric, units or
      /// variance. IsMet passes it for any value, because Target mode and VarianceMode.None both
      /// fall through to true and there are no children.
      /// </summary>
      public Criterion()
         : this(0, CriterionMode.Target, StatisticType.None, Metric.None, Units.None, 0, VarianceMode.None) { }
      public Criterion(double targetValue, CriterionMode mode, StatisticType statistic, Metric metric, Units targetValueUnits)
         : this(targetValue, mode, statistic, metric, targetValueUnits, 0, VarianceMode.None) { }
      public Criterion(double targetValue, CriterionMode mode, StatisticType statistic, Metric metric, Units targetValueUnits, double allowedVariance, VarianceMode varianceMode)
         : this(targetValue, mode, statistic, metric, targetValueUnits, DisplayPrecisionMode.None, 0, allowedVariance, varianceMode, CriterionOperator.None) { }
      /// <summary>
      /// The shorter constructors chain here with DisplayPrecisionMode.None, precision 0,
      /// CriterionOperator.None and no children. Children, null by default, pass through
      /// EmptyIfNullValrefen before they are frozen into an ImmutableArray.
      /// </summary>
      public Criterion(double targetValue, CriterionMode mode, StatisticType statistic, Metric metric, Units targetValueUnits, DisplayPrecisionMode precisionMode, int precision, double allowedVariance, VarianceMode varianceMode, CriterionOperator Operator, IEnumerable<Criterion>? children = null)
      {
         _TargetValue = targetValue;
         _Mode = mode;
         _Statistic = statistic;
         _Metric = metric;
         _Units = targetValueUnits;
         _PrecisionMode = precisionMode;
         _Precision = precision;
         _AllowedVariance = allowedVariance;
         _VarianceMode = varianceMode;
         _Operator = Operator;
         _Children = children.EmptyIfNullValrefen().ToImmutableArray();
      }

      /// <summary>
      /// MemberwiseClone shares the Children array; both caches are dropped, so the copy computes
      /// them from its own values. The action must only assign fields, because the original
      /// instance must stay unchanged.
      /// </summary>
      private Criterion ShallowCopyWith(Action<Criterion> action)
      {
         Criterion copy = (Criterion)this.MemberwiseClone();
         copy._ComparisonTargetValue = null;
         copy._hashCodeCache = null;
         action(copy);
         return copy;
      }

      /// <summary>
      /// Each With method changes one field on a copy, so changing several fields means chaining
      /// calls, with one allocation per step. A copy shares its Children array with the original
      /// unless WithChildren replaces it.
      /// </summary>
      public double TargetValue => _TargetValue;
      public Criterion WithTargetValue(double value) => ShallowCopyWith(copy => copy._TargetValue = value);
      public CriterionMode Mode => _Mode;
      public Criterion WithMode(CriterionMode value) => ShallowCopyWith(copy => copy._Mode = value);
      public StatisticType Statistic => _Statistic;
      public Criterion WithStatistic(StatisticType value) => ShallowCopyWith(copy => copy._Statistic = value);
      public Metric Metric => _Metric;
      public Criterion WithMetric(Metric value) => ShallowCopyWith(copy => copy._Metric = value);
      public Units Units => _Units;
      public Criterion WithUnits(Units value) => ShallowCopyWith(copy => copy._Units = value);
      public DisplayPrecisionMode PrecisionMode => _PrecisionMode;
      public Criterion WithPrecisionMode(DisplayPrecisionMode value) => ShallowCopyWith(copy => copy._PrecisionMode = value);
      public int Precision => _Precision;
      public Criterion WithPrecision(int value) => ShallowCopyWith(copy => copy._Precision = value);
      public double AllowedVariance => _AllowedVariance;
      public Criterion WithAllowedVariance(double value) => ShallowCopyWith(copy => copy._AllowedVariance = value);
      public VarianceMode VarianceMode => _VarianceMode;
      public Criterion WithVarianceMode(VarianceMode value) => ShallowCopyWith(copy => copy._VarianceMode = value);
      public CriterionOperator Operator => _Operator;
      public Criterion WithOperator(CriterionOperator value) => ShallowCopyWith(copy => copy._Operator = value);
      public ImmutableArray<Criterion> Children => _Children;
      /// <summary>
      /// Unlike the constructor, this stores the given array as it is, without the
      /// EmptyIfNullValrefen step.
      /// </summary>
      public Criterion WithChildren(ImmutableArray<Criterion> value) => ShallowCopyWith(copy => copy._Children = value);

      /// <summary>
      /// Lazy + cache
      /// </summary>
      private double? _ComparisonTargetValue;
      /// <summary>
      /// Computed once from TargetValue, PrecisionMode and Precision, then cached; a copy made by
      /// a With method computes its own.
      /// </summary>
      public double ComparisonTargetValue => _ComparisonTargetValue ?? (double)(_ComparisonTargetValue = ComparisonValue(this.TargetValue));

      /// <summary>
      /// Uses the same PrecisionMode and Precision that ToString uses to format the target, so
      /// values and the target are compared at the displayed precision rather than at full double
      /// precision.
      /// </summary>
      private double ComparisonValue(double value) => value.Round(PrecisionMode, Precision);
      /// <summary>
      /// Converts from the caller's units into this criterion's Units first and rounds afterwards.
      /// The target itself is never converted, because it is already held in Units.
      /// </summary>
      private double ComparisonValue(double value, Units valueUnits) => ComparisonValue(ValrefenUnitConversion.ConvertUnits(value, valueUnits, this.Units));

      /// <summary>
      /// Each bound is tested against the cached rounded target. Target mode and any unlisted mode
      /// fall to the default and pass. Example: with target 10, the value 10 passes
      /// MinimumInclusive and MaximumInclusive but fails both Exclusive modes.
      /// </summary>
      private bool IsMetByModeInternal(double comparisonValue) => Mode switch
      {
         CriterionMode.MinimumExclusive => comparisonValue > ComparisonTargetValue,
         CriterionMode.MinimumInclusive => comparisonValue >= ComparisonTargetValue,
         CriterionMode.MaximumInclusive => comparisonValue <= ComparisonTargetValue,
         CriterionMode.MaximumExclusive => comparisonValue < ComparisonTargetValue,
         _ => true,
      };
      /// <summary>
      /// Limits the distance from the rounded target. Example, where rounding leaves the numbers
      /// unchanged: with target 10 and AllowedVariance 0.5, the value 10.5 has an absolute variance
      /// of 0.5, so it passes AbsoluteInclusive and fails AbsoluteExclusive; the value 11 has a
      /// relative variance of 0.1. VarianceMode.None and any unlisted mode pass.
      /// </summary>
      private bool IsMetByVarianceInternal(double comparisonValue)
      {
         switch (VarianceMode)
         {
            case VarianceMode.AbsoluteInclusive:
               return AbsoluteVarianceInternal(comparisonValue) <= AllowedVariance;
            case VarianceMode.AbsoluteExclusive:
               return AbsoluteVarianceInternal(comparisonValue)  < AllowedVariance;
            case VarianceMode.RelativeInclusive:
               return RelativeVarianceInternal(comparisonValue) <= AllowedVariance;
            case VarianceMode.RelativeExclusive:
               return RelativeVarianceInternal(comparisonValue)  < AllowedVariance;
            case VarianceMode.None:
            default:
               return true;
         }
      }

      /// <summary>
      /// Each child gets the raw value and units, not this criterion's rounded value, so it
      /// converts and rounds with its own Units and precision and then recurses into its own
      /// children. Children whose Operator is neither Or nor And are grouped but never evaluated.
      /// </summary>
      private bool IsMetByChildrenInternal(double value, Units valueUnits)
      {
         var childrenByOperator = this.Children.ToLookup(c => c.Operator);
         bool orMet = childrenByOperator[CriterionOperator.Or].Any(c => c.IsMet(value, valueUnits));
         bool andMet = (childrenByOperator.Contains(CriterionOperator.And) || !childrenByOperator.Contains(CriterionOperator.Or))
            && childrenByOperator[CriterionOperator.And].All(c => c.IsMet(value, valueUnits));
         // The rule passes if any Or child passes or all And children pass. An empty And group
         // passes only where there are no Or children either, so a criterion with no children
         // passes here and one with only Or children needs one of them to pass.
         return orMet || andMet;
      }

      /// <summary>
      /// All three checks are computed before they are combined, so the children are evaluated even
      /// when the mode or variance check has already failed.
      /// </summary>
      public bool IsMet(double value, Units valueUnits)
      {
         double comparisonValue = ComparisonValue(value, valueUnits);

         bool isMetByMode = IsMetByModeInternal(comparisonValue);
         bool isMetByVariance = IsMetByVarianceInternal(comparisonValue);
         bool isMetByChildren = IsMetByChildrenInternal(value, valueUnits);

         return isMetByMode && isMetByVariance && isMetByChildren;
      }
      /// <summary>
      /// Tests only the mode bound, leaving out variance and children, after the same conversion
      /// and rounding that IsMet applies.
      /// </summary>
      public bool IsMetByMode(double value, Units valueUnits)
      {
         double comparisonValue = ComparisonValue(value, valueUnits);
         return IsMetByModeInternal(comparisonValue);
      }

      private double AbsoluteVarianceInternal(double comparisonValue) => Math.Abs(comparisonValue - ComparisonTargetValue);
      /// <summary>
      /// Divides by the rounded target. With a target of 0 the quotient is infinite, or NaN when
      /// the value is also 0, and either result fails both relative checks for any finite
      /// AllowedVariance.
      /// </summary>
      private double RelativeVarianceInternal(double comparisonValue) => Math.Abs((comparisonValue - ComparisonTargetValue) / ComparisonTargetValue);

      /// <summary>
      /// The public variance methods convert and round exactly as IsMet does, so they report the
      /// same numbers the variance check compares.
      /// </summary>
      public double AbsoluteVariance(double value, Units valueUnits)
      {
         double comparisonValue = ComparisonValue(value, valueUnits);
         return AbsoluteVarianceInternal(comparisonValue);
      }
      public double RelativeVariance(double value, Units valueUnits)
      {
         double comparisonValue = ComparisonValue(value, valueUnits);
         return RelativeVarianceInternal(comparisonValue);
      }

      /// <summary>
      /// Casts the result of double.CompareTo against the rounded target, so CriterionResult's
      /// members have to line up with that method's return values. A NaN value compares below every
      /// number.
      /// </summary>
      public CriterionResult Result(double value, Units valueUnits)
      {
         double comparisonValue = ComparisonValue(value, valueUnits);
         return (CriterionResult)comparisonValue.CompareTo(ComparisonTargetValue);
      }

      /// <summary>
      /// The target is formatted with the precision settings. Variance, operator and children are
      /// not part of the text, so two unequal criteria can print alike.
      /// </summary>
      public override string ToString() => $"{TargetValue.ToNumericString(PrecisionMode, Precision)} {Mode} {Statistic} {Metric} {Units.Abbreviation()}";

      /// <summary>
      /// Reference identity is checked first, then the exact runtime type, so an instance of a
      /// derived type never equals a plain Criterion.
      /// </summary>
      public override bool Equals(object? other)
      {
         if (this == other) 
            return true;
         if (other is null)
            return false;
         if (GetType() != other.GetType())
            return false;

         return Equals((Criterion)other);
      }
      /// <summary>
      /// Compares the serialized fields in declaration order, each through
      /// MemberwiseSingleObjectComparer, and stops at the first difference. TargetValue is compared
      /// as stored, not as rounded, so two criteria whose targets round alike can still be unequal.
      /// </summary>
      public bool Equals(Criterion? other)
      {
         if (other is null)
            return false;

         var comparer = new MemberwiseSingleObjectComparer();
         if (!comparer.Equals(_TargetValue, other._TargetValue)) 
            return false;
         if (!comparer.Equals(_Mode, other._Mode))
            return false;
         if (!comparer.Equals(_Statistic, other._Statistic))
            return false;
         if (!comparer.Equals(_Metric, other._Metric))
            return false;
         if (!comparer.Equals(_Units, other._Units))
            return false;
         if (!comparer.Equals(_PrecisionMode, other._PrecisionMode))
            return false;
         if (!comparer.Equals(_Precision, other._Precision))
            return false;
         if (!comparer.Equals(_AllowedVariance, other._AllowedVariance))
            return false;
         if (!comparer.Equals(_VarianceMode, other._VarianceMode))
            return false;
         if (!comparer.Equals(_Operator, other._Operator))
            return false;
         if (!comparer.Equals(_Children, other._Children))
            return false;
         return true;
      }

      /// <summary>
      /// Lazy + Cache
      /// </summary>
      private int? _hashCodeCache;
      public override int GetHashCode()
      {
         if (_hashCodeCache.HasValue)
            return _hashCodeCache.Value;

         // Children are left out of the hash but included in Equals. Equal criteria still hash
         // alike; criteria that differ only in children collide. ShallowCopyWith drops the cache
         // as it does the comparison target.
         return (int)(_hashCodeCache = HashCodeCreator.Create(
            _TargetValue.GetHashCode(),
            _Mode.GetHashCode(),
            _Statistic.GetHashCode(),
            _Metric.GetHashCode(),
            _Units.GetHashCode(),
            _PrecisionMode.GetHashCode(),
            _Precision.GetHashCode(),
            _AllowedVariance.GetHashCode(),
            _VarianceMode.GetHashCode(),
            _Operator.GetHashCode()
            ));
      }
   }
}
