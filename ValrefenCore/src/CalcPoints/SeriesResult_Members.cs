/*
 * Exposes each SeriesResult field through a read-only property paired with a With method. The With
 * method returns a modified copy through ShallowCopyWith and leaves the original untouched. Unit
 * conversion builds on WithValues, so a converted result keeps every id, the metric and the
 * original timestamp.
 */
using System;
using System.Collections.Immutable;

namespace Valrefen.Core.CalcPoints
{
    partial class SeriesResult
    {
        #region Values

        public ImmutableArray<double> Values
        {
            get { return _Values; }
        }

        /// <summary>
        /// The array is stored as given. Unlike the constructor, this does not replace a default
        /// ImmutableArray with an empty one.
        /// </summary>
        public SeriesResult WithValues(ImmutableArray<double> value)
        {
            return ShallowCopyWith((x) => x._Values = value);
        }

        public SeriesResult ConvertUnits(Units fromUnits, Units toUnits)
        {
            // Only the values are replaced; every other field, including CalculatedUniversal, is
            // carried over unchanged.
            return WithValues(ValrefenUnitConversion.ConvertUnits(this.Values, fromUnits, toUnits).ToImmutableArray());
        }

        public SeriesResult ConvertToDisplayUnits(Units illuminanceUnits)
        {
            // The source units come from the result's own Metric and the target from that metric's
            // display units for the given illuminance units. The values must therefore still be in
            // the metric's ValueUnits when this is called.
            return ConvertUnits(this.Metric.ValueUnits(), this.Metric.DisplayUnits(illuminanceUnits));
        }
        #endregion Values

        #region ResultId

        public string ResultId
        {
            get { return _ResultId; }
        }

        /// <summary>
        /// Like every With method here, this stores the value as given; unlike the constructor, it
        /// does not normalize a null id.
        /// </summary>
        public SeriesResult WithResultId(string value)
        {
            return ShallowCopyWith((x) => x._ResultId = value);
        }

        #endregion ResultId

        #region SeriesId

        public string SeriesId
        {
            get { return _SeriesId; }
        }

        public SeriesResult WithSeriesId(string value)
        {
            return ShallowCopyWith((x) => x._SeriesId = value);
        }

        #endregion SeriesId

        #region DefinitionId

        public string DefinitionId
        {
            get { return _DefinitionId; }
        }

        public SeriesResult WithDefinitionId(string value)
        {
            return ShallowCopyWith((x) => x._DefinitionId = value);
        }

        #endregion DefinitionId

        #region CalculationId

        public string CalculationId
        {
            get { return _CalculationId; }
        }

        public SeriesResult WithCalculationId(string value)
        {
            return ShallowCopyWith((x) => x._CalculationId = value);
        }

        #endregion CalculationId

        #region LayerId

        public string LayerId
        {
            get { return _LayerId; }
        }

        public SeriesResult WithLayerId(string value)
        {
            return ShallowCopyWith((x) => x._LayerId = value);
        }

        #endregion LayerId

        #region Metric

        public Metric Metric
        {
            get { return _Metric; }
        }

        public SeriesResult WithMetric(Metric value)
        {
            return ShallowCopyWith((x) => x._Metric = value);
        }

        #endregion Metric

        #region CalculatedUniversal

        public DateTime CalculatedUniversal
        {
            get { return _CalculatedUniversal; }
        }

        public DateTime CalculatedLocal
        {
            // Treats the stored value as UTC. TimeZoneInfo.ConvertTimeFromUtc throws when the
            // DateTime's Kind is Local, and a caller can supply such a value through the
            // eight-argument constructor or WithCalculatedUniversal.
            get { return TimeZoneInfo.ConvertTimeFromUtc(CalculatedUniversal, TimeZoneInfo.Local); }
        }

        public SeriesResult WithCalculatedUniversal(DateTime value)
        {
            // The value is stored without checking or changing its Kind.
            return ShallowCopyWith((x) => x._CalculatedUniversal = value);
        }

        #endregion CalculatedUniversal
    }
}
