using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
	/// <summary>
	/// Definition of one or more calculation point series. This is an inheritence base class for concrete definition types.
	/// </summary>
	[DataContract(Namespace = "")]
	[System.ComponentModel.ImmutableObject(true)]
	public abstract class Definition : IEquatable<Definition>
	{
		/// <summary>
		/// Definition name. It is only used for display purposes and uniqueness is not enforced.
		/// </summary>
		[DataMember(Name = "Name")]
		private string _Name;

		/// <summary>
		/// Unique id for a <see cref="Definition"/>.
		/// </summary>
		[DataMember(Name = "Id")]
		private string _Id;

		/// <summary>
		/// Collection of unique ids that identify layers in a design to which the <see cref="Definition"/> should apply. If it is empty, the <see cref="Definition"/> applies to all layers in a design.
		/// </summary>
		[DataMember(Name = "Layers")]
		private ImmutableHashSet<string> _Layers;

		/// <summary>
		/// When implemented in a derived class, creates calc points resulting from the <see cref="Definition"/>.
		/// </summary>
		protected abstract ImmutableArray<Series> CreateCalcPointSeriesInternal();

		protected abstract ImmutableDictionary<CalculationParameter, string> CalculationParametersInternal { get; }

		protected abstract CalcPointsDisplayStyle CalcPointsDisplayStyleInternal(string seriesId);

		/// <summary>
		/// Used by DataContractSerializer
		/// </summary>
		protected Definition() : this(null, null) { }

		protected Definition(string name, string id)
			: this(name, id, null)
		{ }

		protected Definition(string name, string id, IEnumerable<string> layers)
		{
			// Null name and id are stored as empty strings, so the parameterless serializer
			// constructor produces empty rather than null values.
			_Name = name.EmptyIfNull();
			_Id = id.EmptyIfNull();
			// Duplicate layer ids collapse into a single entry; a null layer list becomes the
			// empty set, meaning all layers.
			_Layers = (layers ?? Enumerable.Empty<string>()).ToImmutableHashSet();
		}

		/// <summary>
		/// Clones keep the concrete derived type, because MemberwiseClone copies the runtime type.
		/// </summary>
		private Definition ShallowCopyWith(Action<Definition> action)
		{
			var copy = (Definition)MemberwiseClone();
			copy._hashCodeCache = null;
			action(copy);
			return copy;
		}

		public string Name => _Name;
		public Definition WithName(string value) => ShallowCopyWith(copy => copy._Name = value);

		public string Id => _Id;
		public Definition WithId(string value) => ShallowCopyWith(copy => copy._Id = value);

		public ImmutableHashSet<string> Layers => _Layers;
		/// <summary>
		/// A null value throws here, unlike the constructor, which accepts a null layer list.
		/// </summary>
		public Definition WithLayers(IEnumerable<string> value) => ShallowCopyWith(copy => copy._Layers = value.ToImmutableHashSet());

		/// <summary>
		/// Create new calculation points from the <see cref="Definition"/>.
		/// </summary>
		public ImmutableArray<Series> CreateCalcPoints()
		{
			return CreateCalcPointSeriesInternal();
		}

		/// <summary>
		/// Calculation parameters for a concrete inheritence of <see cref="Definition"/>.
		/// </summary>
		public ImmutableDictionary<CalculationParameter, string> CalculationParameters
		{
			get
			{
				// A derived class may return null; callers then get an empty dictionary instead.
				return CalculationParametersInternal ?? (new Dictionary<CalculationParameter, string>()).ToImmutableDictionary();
			}
		}

		/// <summary>
		/// Display properties for calculation point series resulting from the <see cref="Definition"/>. If a display property is <see langword="null"/>, the property value is taken from parent <see cref="DefinitionGroup"/> or <see cref="CalculationPackage"/>.
		/// </summary>
		public CalcPointsDisplayStyle CalcPointsDisplayStyle(string seriesId)
		{

			// A derived class returning null yields a fresh default style.
			return CalcPointsDisplayStyleInternal(seriesId) ?? new CalcPointsDisplayStyle();
		}

		/// <summary>
		/// Helper function to add and subtract metrics to a flag variable.
		/// </summary>
		/// <param name="previous">Previous metrics.</param>
		/// <param name="enabledMetrics">Set of metrics to enable.</param>
		/// <param name="disabledMetrics">Set of metrics to disable.</param>
		/// <returns>Updated metrics.</returns>
		public static Metric SetMetrics(Metric previous, Metric enabledMetrics, Metric disabledMetrics)
		{
			// Disabling is applied after enabling, so a metric named in both sets ends up cleared.
			return previous.SetEnumFlag(enabledMetrics, true).SetEnumFlag(disabledMetrics, false);
		}

		public override bool Equals(object? other)
		{
			if (this == other) { return true; }
			if (other == null) { return false; }
			if (this.GetType() != other.GetType()) { return false; }
			return Equals((Definition)other);
		}

		public bool Equals(Definition? other)
		{
			if (other == null) { return false; }
			var comparer = new MemberwiseSingleObjectComparer();
			if (comparer.Equals(_Name, other._Name) == false) { return false; }
			if (comparer.Equals(_Id, other._Id) == false) { return false; }
			if (comparer.Equals(_Layers, other._Layers) == false) { return false; }
			return true;
		}

		private int? _hashCodeCache;
		public override int GetHashCode()
		{
			if (_hashCodeCache.HasValue) { return _hashCodeCache.Value; }
			// Layers are left out of the hash while Equals compares them; definitions with equal
			// hashes may still differ.
			var code = HashCodeCreator.Create(
				_Name?.GetHashCode() ?? 0,
				_Id?.GetHashCode() ?? 0
			);
			_hashCodeCache = code;
			return code;
		}

		public const string CategoryIdPrefix = "Category_";
	}
}
