/*
 * Combines SeriesResults element by element with a binary operation. Only operands whose five ids
 * and value count match the first operand take part. The others are skipped, or in the pairwise
 * form they cause the first operand to be returned unchanged. A combined result keeps the first
 * operand's ids and metric and gets a fresh UTC timestamp.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace Valrefen.Core.CalcPoints
{
    partial class SeriesResult
    {
        #region Methods

        /// <summary>
        /// Each element of operand0 yields a result combining that element with all of operand1.
        /// </summary>
        public static IEnumerable<SeriesResult> Operate(Func<double, double, double> operation,
            IReadOnlyList<SeriesResult> operand0, IReadOnlyList<SeriesResult> operand1)
        {
            // The sequence is deferred, so the operation runs, and a new timestamp is taken, each
            // time the sequence is enumerated.
            return operand0.Select((o) => SeriesResult.Operate(operation, new[] { o }.Concat(operand1).ToList()));
        }

        public static SeriesResult Operate(Func<double, double, double> operation,
            IReadOnlyList<SeriesResult> operands)
        {
            // First throws on an empty list, so at least one operand is required.
            SeriesResult operand0 = operands.First();
            // Operands that do not match are dropped silently and do not affect the result.
            List<SeriesResult> others = operands.
                Skip(1).Where((o) => ResultsMatch(operand0, o)).ToList();

            // For each index, the matching values fold left starting from the first operand's
            // value. With addition, [1, 2] combined with [10, 20] and [100, 200] gives [111, 222].
            ImmutableArray<double> resultValues = Enumerable.Range(0, operand0.Values.Length).
                Select((i) => others.Select((o) => o.Values[i]).
                Aggregate(operand0.Values[i], operation)).ToImmutableArray();

            return operand0.WithValues(resultValues).WithCalculatedUniversal(DateTime.UtcNow);
        }

        public static SeriesResult Operate(Func<double, double, double> operation,
            SeriesResult operand0, SeriesResult operand1)
        {
            if (!ResultsMatch(operand0, operand1))
            {
                // The same instance is returned, still carrying its original timestamp.
                return operand0;
            }

            // ResultsMatch has already checked that both arrays have the same length, so Zip pairs
            // every element.
            ImmutableArray<double> resultValues = operand0.Values.Zip(operand1.Values, operation).ToImmutableArray();
            return operand0.WithValues(resultValues).WithCalculatedUniversal(DateTime.UtcNow);
        }

        /// <summary>
        /// Metric and the timestamp are not compared, so results with different metrics can still
        /// be combined.
        /// </summary>
        private static bool ResultsMatch(SeriesResult a, SeriesResult b)
        {
            if (!StringComparer.Ordinal.Equals(a.ResultId, b.ResultId))
            {
                return false;
            }
            if (!StringComparer.Ordinal.Equals(a.SeriesId, b.SeriesId))
            {
                return false;
            }
            if (!StringComparer.Ordinal.Equals(a.DefinitionId, b.DefinitionId))
            {
                return false;
            }
            if (!StringComparer.Ordinal.Equals(a.CalculationId, b.CalculationId))
            {
                return false;
            }
            if (!StringComparer.Ordinal.Equals(a.LayerId, b.LayerId))
            {
                return false;
            }
            if (a.Values.Length != b.Values.Length)
            {
                return false;
            }
            return true;
        }
        #endregion Methods
    }
}
