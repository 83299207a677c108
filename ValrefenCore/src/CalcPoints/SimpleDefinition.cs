/*
 * Defines the calculation points of a simple definition from three kinds of geometry (regions,
 * lines and points). Alongside the geometry it holds per-kind options, metrics, observers and
 * calculation parameters. Construction replaces every missing piece with an empty or default
 * value, so a freshly constructed instance exposes no null geometry, options or collections.
 * Changes go through ShallowCopyWith, which also resets the lazily computed maximum recommended
 * spacing kept in another part of the class.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    /// <summary>
    /// A simple definition with calcuation points derived from geometric primitives points, lines, and regions.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public partial class SimpleDefinition : Definition
    {
        #region Properties

        [DataMember(Name = "Metrics")]
        private Metric _Metrics;

        [DataMember(Name = "Geometry")]
        private SimpleGeometry _Geometry;

        /// <summary>
        /// Starts empty and changes only through WithMaskElementIdCache; nothing here derives it
        /// from the geometry.
        /// </summary>
        [DataMember(Name = "MaskElementIdCache")]
        private ImmutableArray<string> _MaskElementIdCache;

        [DataMember(Name = "Options")]
        private SimpleOptions _Options;

        [DataMember(Name = "Observers")]
        private ImmutableArray<Observer> _Observers;

        [DataMember(Name = "CalculationParameters")]
        private ImmutableDictionary<CalculationParameter, string> _CalculationParameters;

        #endregion Properties

        /// <summary>
        /// Yields no name, id or layers, Metric.None, and default geometry and options.
        /// </summary>
        public SimpleDefinition() : this(null, null, null, Metric.None, null, null) { }

        public SimpleDefinition(string name, string id, IEnumerable<string> layers, Metric metrics, SimpleGeometry geometry,
            SimpleOptions options) : this(name, id, layers, metrics, geometry, options, null) { }

        public SimpleDefinition(string name, string id, IEnumerable<string> layers, Metric metrics, SimpleGeometry geometry,
            SimpleOptions options, IDictionary<CalculationParameter, string> calculationParameters)
            : this(name, id, layers, metrics, geometry, options, null, calculationParameters)
        { }

        public SimpleDefinition(string name, string id, IEnumerable<string> layers, Metric metrics, SimpleGeometry geometry,
            SimpleOptions options, IEnumerable<Observer> observers, IDictionary<CalculationParameter, string> calculationParameters)
            : base(name, id, layers)
        {
            _Metrics = metrics;
            _Geometry = geometry ?? new SimpleGeometry();
            _Options = options ?? new SimpleOptions();
            _Observers = (observers ?? Enumerable.Empty<Observer>()).ToImmutableArray();
            // ToImmutableDictionary copies the entries, so later changes to the caller's
            // dictionary do not reach this definition.
            _CalculationParameters = (calculationParameters == null
                ? new Dictionary<CalculationParameter, string>()
                : calculationParameters).ToImmutableDictionary();

            // Set to an empty array rather than left at its default, so MaskElementIdCache can be
            // enumerated right away.
            _MaskElementIdCache = ImmutableArray.ToImmutableArray(Enumerable.Empty<string>());
        }

        /// <summary>
        /// Shallow copies the instance and then applies the specified action to the copy before finally
        /// returning the copy.
        /// </summary>
        private SimpleDefinition ShallowCopyWith(Action<SimpleDefinition> action)
        {
            // The copy drops the cached recommended spacing, so it is computed for the copy's own
            // geometry.
            SimpleDefinition copy = (SimpleDefinition)MemberwiseClone();
            // Zero is the value that GetOrCalculateMaximumRecommendedCalcPointSpacing reads as not
            // yet computed.
            copy._MaximumRecommendedCalcPointSpacing = 0;
            action(copy);
            return copy;
        }
    }
}
