/*
 * Gives SimpleDefinition a read-only property and a copying With method for each of its own
 * fields. It also re-declares the base class's With methods so they return SimpleDefinition.
 * WithSpacing sets both region and line spacing in one step.
 */
using System.Collections.Immutable;

namespace Valrefen.Core.CalcPoints
{
    partial class SimpleDefinition
    {
        #region Name

        /// <summary>
        /// Hides the base method with new, so a call made through a Definition reference still
        /// binds to the base method. The cast succeeds only if the base returns a SimpleDefinition.
        /// </summary>
        public new SimpleDefinition WithName(string value)
        {
            return (SimpleDefinition)base.WithName(value);
        }

        #endregion Name

        #region Id

        public new SimpleDefinition WithId(string value)
        {
            return (SimpleDefinition)base.WithId(value);
        }

        #endregion Id

        #region Layers

        public new SimpleDefinition WithLayers(System.Collections.Generic.IEnumerable<string> value)
        {
            return (SimpleDefinition)base.WithLayers(value);
        }

        #endregion Layers

        #region Metrics

        public Metric Metrics
        {
            get { return _Metrics; }
        }

        public SimpleDefinition WithMetrics(Metric value)
        {
            return ShallowCopyWith((copy) => copy._Metrics = value);
        }

        #endregion Metrics

        #region Geometry

        public SimpleGeometry Geometry
        {
            get { return _Geometry; }
        }

        public SimpleDefinition WithGeometry(SimpleGeometry value)
        {
            // Going through ShallowCopyWith resets the cached maximum recommended spacing, which
            // depends on the geometry being replaced here.
            return ShallowCopyWith((copy) => copy._Geometry = value);
        }

        public ImmutableArray<string> MaskElementIdCache
        {
            get { return _MaskElementIdCache; }
        }

        /// <summary>
        /// Stored as given; nothing checks it against the current geometry or mask region.
        /// </summary>
        public SimpleDefinition WithMaskElementIdCache(ImmutableArray<string> value)
        {
            return ShallowCopyWith((copy) => copy._MaskElementIdCache = value);
        }

        #endregion Geometry

        #region Options

        public SimpleOptions Options
        {
            get { return _Options; }
        }

        public SimpleDefinition WithOptions(SimpleOptions value)
        {
            return ShallowCopyWith((copy) => copy._Options = value);
        }

        #endregion Options

        #region Observers
        public ImmutableArray<Observer> Observers
        {
            get { return _Observers; }
        }

        public SimpleDefinition WithObservers(ImmutableArray<Observer> value)
        {
            // A default ImmutableArray passed here is stored as is, whereas the constructor turns
            // a null sequence into an empty array.
            return ShallowCopyWith((copy) => copy._Observers = value);
        }

        #endregion Observers

        #region CalculationParameters

        /// <summary>
        /// Supplies this definition's parameters to the base class through the override.
        /// </summary>
        protected override ImmutableDictionary<CalculationParameter, string> CalculationParametersInternal
        {
            get { return _CalculationParameters; }
        }

        public SimpleDefinition WithCalculationParameters(ImmutableDictionary<CalculationParameter, string> value)
        {
            return ShallowCopyWith((copy) => copy._CalculationParameters = value);
        }
        #endregion CalculationParameters

        /// <summary>
        /// For s = 0.5, region spacing becomes (0.5, 0.5) and line spacing becomes 0.5, while point
        /// options are left as they are. The new region and line options are first folded into a
        /// new SimpleOptions, and a single WithOptions call then produces the returned copy.
        /// </summary>
        public SimpleDefinition WithSpacing(double s)
        {
            var regionOptions = Options.RegionOptions.WithPointSpacing(new Vector2(s, s));
            var lineOptions = Options.LineOptions.WithPointSpacing(s);
            return WithOptions(Options.WithRegionOptions(regionOptions).WithLineOptions(lineOptions));
        }
    }
}
