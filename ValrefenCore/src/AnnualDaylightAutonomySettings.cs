/*
 * Holds the thresholds and pass criterion for one annual daylight metric as an immutable,
 * data-contract-serializable value, and turns them into display text, a pass/fail result and
 * unit-converted criteria strings. The With methods clone the instance through ShallowCopyWith and
 * change one field on the clone, leaving the original untouched. MetricAbbreviation reads the
 * footcandle thresholds and renders them in the caller's units, and EvaluateCriteria parses
 * CriteriaExpression with DevExpress criteria and runs it against a CalcPoints.Statistics object.
 * The two static Convert methods build maps from bracketed statistic names to units and hand them
 * to ExpressionUnitConversion, which rewrites the numbers in an expression.
 */
using DevExpress.Data.Filtering;
using DevExpress.Data.Filtering.Helpers;
using System.ComponentModel;
using System.Globalization;
using System.Runtime.Serialization;
using System.Text.RegularExpressions;

namespace Valrefen.Core
{
    [DataContract(Namespace = ""), ImmutableObject(true)]
    public class AnnualDaylightAutonomySettings : IEquatable<AnnualDaylightAutonomySettings>
    {
        /// <summary>
        /// Serialized under fixed names. The fields are not readonly because ShallowCopyWith and
        /// the serializer write them after construction. Minimum and Maximum are held in
        /// footcandles, since MetricAbbreviation converts them from Units.Footcandles.
        /// </summary>
        [DataMember(Name = "Minimum")]
        private double _Minimum;

        [DataMember(Name = "Maximum")]
        private double _Maximum;

        /// <summary>
        /// A fraction of time for most metrics, shown through ToPercent, but printed unchanged with
        /// an hours unit for AnnualSunlightExposure, where the presets use 250.
        /// </summary>
        [DataMember(Name = "Temporal")]
        private double _Temporal;

        /// <summary>
        /// A DevExpress criteria string over CalcPoints.Statistics members, such as "[Spatial]
        /// &gt;= 0.75". Null or empty means there is no criterion.
        /// </summary>
        [DataMember(Name = "CriteriaExpression")]
        private string _CriteriaExpression;

        /// <summary>
        /// Zero thresholds and no criterion, so EvaluateCriteria returns 0 for a default instance.
        /// </summary>
        public AnnualDaylightAutonomySettings() : this(0, 0, 0, null)
        { 
        }

        public AnnualDaylightAutonomySettings(double minimum, double maximum, double temporal, string criteriaExpression)
        {
            _Minimum = minimum;
            _Maximum = maximum;
            _Temporal = temporal;
            _CriteriaExpression = criteriaExpression;
        }

        private AnnualDaylightAutonomySettings ShallowCopyWith(Action<AnnualDaylightAutonomySettings> action)
        {
            // MemberwiseClone copies every field, including the source's cached hash.
            var result = (AnnualDaylightAutonomySettings)MemberwiseClone();
            // Clear the copied cache so the clone computes its hash from the changed field.
            // Keeping it would pair the new field values with the old hash.
            result._hashCodeCache = null;
            // The change is applied before the clone is returned, so no caller ever sees the copy
            // in its unchanged state.
            action(result);
            return result;
        }

        public double Minimum => _Minimum;

        /// <summary>
        /// Returns a copy with the new Minimum and leaves the current instance as it is. The other
        /// With methods follow the same rule.
        /// </summary>
        public AnnualDaylightAutonomySettings WithMinimum(double value)
        {
            return ShallowCopyWith(copy => copy._Minimum = value);
        }

        public double Maximum => _Maximum;

        public AnnualDaylightAutonomySettings WithMaximum(double value)
        {
            return ShallowCopyWith(copy => copy._Maximum = value);
        }

        public double Temporal => _Temporal;

        public AnnualDaylightAutonomySettings WithTemporal(double value)
        {
            return ShallowCopyWith(copy => copy._Temporal = value);
        }

        public string CriteriaExpression => _CriteriaExpression;

        public AnnualDaylightAutonomySettings WithCriteriaExpression(string value)
        {
            return ShallowCopyWith(copy => copy._CriteriaExpression = value);
        }

        /// <summary>
        /// Builds a short label from the metric name, a threshold converted from footcandles into
        /// illuminanceUnits, and the temporal value. DA, cDA, maxDA, UDI-e and ASE show Minimum,
        /// minDA and UDI-s show Maximum, and UDI-a shows both converted thresholds joined by a
        /// hyphen.
        /// </summary>
        public string MetricAbbreviation(DaylightMetric metric, Units illuminanceUnits)
        {
            switch (metric)
            {
                case DaylightMetric.BasicDaylightAutonomy:
                    return $"DA ({ValrefenUnitConversion.ConvertUnits(Minimum, Units.Footcandles, illuminanceUnits).ToNumericString()}{illuminanceUnits.Abbreviation()}, {ValrefenUnitConversion.ToPercent(Temporal)}{Units.Percent.Abbreviation()})";
                case DaylightMetric.ContinuousDaylightAutonomy:
                    return $"cDA ({ValrefenUnitConversion.ConvertUnits(Minimum, Units.Footcandles, illuminanceUnits).ToNumericString()}{illuminanceUnits.Abbreviation()}, {ValrefenUnitConversion.ToPercent(Temporal)}{Units.Percent.Abbreviation()})";
                case DaylightMetric.MinimumDaylightAutonomy:
                    return $"minDA ({ValrefenUnitConversion.ConvertUnits(Maximum, Units.Footcandles, illuminanceUnits).ToNumericString()}{illuminanceUnits.Abbreviation()}, {ValrefenUnitConversion.ToPercent(Temporal)}{Units.Percent.Abbreviation()})";
                case DaylightMetric.MaximumDaylightAutonomy:
                    return $"maxDA ({ValrefenUnitConversion.ConvertUnits(Minimum, Units.Footcandles, illuminanceUnits).ToNumericString()}{illuminanceUnits.Abbreviation()}, {ValrefenUnitConversion.ToPercent(Temporal)}{Units.Percent.Abbreviation()})";
                case DaylightMetric.UsefulDaylightAutonomySupplementary:
                    return $"UDI-s ({ValrefenUnitConversion.ConvertUnits(Maximum, Units.Footcandles, illuminanceUnits).ToNumericString()}{illuminanceUnits.Abbreviation()}, {ValrefenUnitConversion.ToPercent(Temporal)}{Units.Percent.Abbreviation()})";
                case DaylightMetric.UsefulDaylightAutonomy:
                    return $"UDI-a ({ValrefenUnitConversion.ConvertUnits(Minimum, Units.Footcandles, illuminanceUnits).ToNumericString()}-{ValrefenUnitConversion.ConvertUnits(Maximum, Units.Footcandles, illuminanceUnits).ToNumericString()}{illuminanceUnits.Abbreviation()}, {ValrefenUnitConversion.ToPercent(Temporal)}{Units.Percent.Abbreviation()})";
                case DaylightMetric.UsefulDaylightAutonomyExcessive:
                    return $"UDI-e ({ValrefenUnitConversion.ConvertUnits(Minimum, Units.Footcandles, illuminanceUnits).ToNumericString()}{illuminanceUnits.Abbreviation()}, {ValrefenUnitConversion.ToPercent(Temporal)}{Units.Percent.Abbreviation()})";
                // ASE prints Temporal as it is, with the hours abbreviation, so a value of 250
                // appears as 250 hours rather than as a percentage.
                case DaylightMetric.AnnualSunlightExposure:
                    return $"ASE ({ValrefenUnitConversion.ConvertUnits(Minimum, Units.Footcandles, illuminanceUnits).ToNumericString()}{illuminanceUnits.Abbreviation()}, {Temporal}{Units.Hours.Abbreviation()})";
            }

            // Any metric not handled by the switch yields null, so callers must allow for a
            // missing label.
            return null;
        }

        /// <summary>
        /// Returns 1 when the criterion holds and -1 when it fails. It returns 0 when there is no
        /// criterion or when the criterion cannot be evaluated.
        /// </summary>
        public int EvaluateCriteria(CalcPoints.Statistics statistics)
        {
            try
            {
                if (CriteriaExpression.IsNullOrEmpty())
                    return 0;

                // The expression is parsed again on every call, and nothing is cached.
                var criteria = CriteriaOperator.Parse(CriteriaExpression);
                // Bracketed names resolve against the properties of CalcPoints.Statistics. A null
                // or non-boolean result makes the cast throw, and the catch below handles it.
                return (bool)new ExpressionEvaluator(new EvaluatorContextDescriptorDefault(typeof(CalcPoints.Statistics)), criteria).Evaluate(statistics) ? 1 : -1;
            }
            catch
            {
                // Parse errors, unknown properties and cast failures all map to 0, the same result
                // as having no criterion.
                return 0;
            }
        }

        /// <summary>
        /// Rewrites the numeric literals in a criterion from each statistic's value units to its
        /// display units for the given metric and illuminance units. Null or empty input is
        /// returned unchanged.
        /// </summary>
        public static string ConvertExpressionToDisplayUnits(string expression, DaylightMetric metric, Units illuminanceUnits)
        {
            if (expression.IsNullOrEmpty())
                return expression;

            // Casting ulong.MaxValue sets every bit, so the flag list is taken from a value with
            // nothing masked out.
            var stats = EnumExtensions.GetEnumFlags((StatisticType)ulong.MaxValue);
            // Keys are bracketed statistic names, such as "[Spatial]", which is how they appear in
            // criteria text.
            var fromUnits = stats.ToDictionary(k => $"[{k}]", v => v.ValueUnits(metric.ValueUnits()));
            var toUnits = stats.ToDictionary(k => $"[{k}]", v => v.DisplayUnits(metric.DisplayUnits(illuminanceUnits)));

            return ExpressionUnitConversion(expression, fromUnits, toUnits);
        }

        /// <summary>
        /// Reverses ConvertExpressionToDisplayUnits: it builds the same two maps but passes them
        /// swapped, turning display-unit numbers back into value units.
        /// </summary>
        public static string ConvertExpresstionToValueUnits(string expression, DaylightMetric metric, Units illuminanceUnits)
        {
            if (expression.IsNullOrEmpty())
                return expression;

            var stats = EnumExtensions.GetEnumFlags((StatisticType)ulong.MaxValue);
            var fromUnits = stats.ToDictionary(k => $"[{k}]", v => v.ValueUnits(metric.ValueUnits()));
            var toUnits = stats.ToDictionary(k => $"[{k}]", v => v.DisplayUnits(metric.DisplayUnits(illuminanceUnits)));

            return ExpressionUnitConversion(expression, toUnits, fromUnits);
        }

        /// <summary>
        /// Converts the units for a criteria filter
        /// adapted from https://www.devexpress.com/Support/Center/Example/Details/DXE3375 and https://www.devexpress.com/Support/Center/Example/Details/DXE3517
        /// </summary>
        /// <param name="filter">a filter</param>
        /// <param name="fromUnits">units to convert from</param>
        /// <param name="toUnits">units to convert to</param>
        public static string ExpressionUnitConversion(string filter, Dictionary<string, Units> fromUnits, Dictionary<string, Units> toUnits)
        {
            // Holds the bracketed name seen most recently, or null when that name was not a key of
            // fromUnits. It applies to every number that follows until the next bracketed token.
            string currentSku = null;
            // Builds the pattern (\ |\(|\)|,). The capture group makes Regex.Split keep the
            // delimiters in its output, so the join at the end restores the original spacing and
            // punctuation.
            var toArray = "(" + string.Join("|", " (),".Select(d => Regex.Escape(d.ToString())).ToArray()) + ")";
            // For "[Spatial] >= 0.75" the parts are "[Spatial]", " ", ">=", " " and "0.75".
            // Adjacent delimiters also leave empty strings between them.
            var criteriaOperatorParts = Regex.Split(filter, toArray);

            for (int i = 0; i < criteriaOperatorParts.Length; i++)
            {
                var criteria = criteriaOperatorParts[i];

                // Only a token that begins with a bracket changes the current name. A bracketed
                // name missing from fromUnits clears it, so the numbers after it are left alone.
                if (criteria.StartsWith("["))
                {
                    currentSku = fromUnits.ContainsKey(criteria) ? criteria : null;
                }
                else
                {
                    double unitValue;
                    // Operators, spaces and words fail to parse and pass through unchanged. A
                    // number is converted only when a known name came before it: in "[A] > 1 And
                    // [B] < 2", 1 uses A's units and 2 uses B's.
                    if (!currentSku.IsNullOrEmpty() && double.TryParse(criteria, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out unitValue))
                        criteriaOperatorParts[i] = ValrefenUnitConversion.ConvertUnits(unitValue, fromUnits[currentSku], toUnits[currentSku]).ToString(CultureInfo.InvariantCulture);
                }
            }

            // Joined without a separator because the delimiters are already in the array.
            return String.Join("", criteriaOperatorParts);
        }


        #region IEquatable

        public override bool Equals(Object? other)
        {
            // other is typed as object, so == compares references here.
            if (this == other)
                return true;

            if (other == null)
                return false;

            // Requires an exact type match, so an instance of a derived type never equals a base
            // instance.
            if (GetType() != other.GetType())
                return false;

            return Equals((AnnualDaylightAutonomySettings)other);
        }

        /// <summary>
        /// Compares the four serialized fields in turn and stops at the first difference. The hash
        /// cache takes no part in the comparison.
        /// </summary>
        public bool Equals(AnnualDaylightAutonomySettings? other)
        {
            if (other == null)
                return false;

            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_Minimum, other._Minimum))
                return false;

            if (!comparer.Equals(_Maximum, other._Maximum))
                return false;

            if (!comparer.Equals(_Temporal, other._Temporal))
                return false;

            if (!comparer.Equals(_CriteriaExpression, other._CriteriaExpression))
                return false;

            return true;
        }

        /// <summary>
        /// Null until first use and reset in every clone. The cache stays valid because no field
        /// changes once an instance is handed out.
        /// </summary>
        private int? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;

            // A null criterion contributes 0, so hashing does not throw on it.
            _hashCodeCache = HashCodeCreator.Create(
                _Minimum.GetHashCode(),
                _Maximum.GetHashCode(),
                _Temporal.GetHashCode(),
                _CriteriaExpression?.GetHashCode() ?? 0
                );
            return _hashCodeCache.Value;
        }

        #endregion
    }
}
