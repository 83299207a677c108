/*
 * Bundles a definition group, a series group and a result group into one immutable, serializable
 * value. Equality requires the same runtime type and compares the three groups pairwise with
 * MemberwiseSingleObjectComparer. The hash combines the groups' hashes and is computed once, which
 * is valid because nothing changes the groups after construction.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
	[DataContract(Namespace = "")]
	[System.ComponentModel.ImmutableObject(true)]
	public class CalcPointsPackage : IEquatable<CalcPointsPackage>
	{
		[DataMember(Name = "Definitions")]
		private DefinitionGroup _Definitions;
		[DataMember(Name = "Series")]
		private SeriesGroup _Series;
		[DataMember(Name = "Results")]
		private ResultGroup _Results;

		/// <summary>
		/// Leaves all three groups null, which GetHashCode handles through its zero fallbacks.
		/// </summary>
		private CalcPointsPackage() { }

		public CalcPointsPackage(IEnumerable<Definition> definitions, IEnumerable<Series> series, IEnumerable<SeriesResult> results)
			: this(new DefinitionGroup(definitions), new SeriesGroup(series), new ResultGroup(results)) { }

		public CalcPointsPackage(DefinitionGroup definitions, SeriesGroup series, ResultGroup results)
		{
			_Definitions = definitions;
			_Series = series;
			_Results = results;
		}

		public DefinitionGroup Definitions => _Definitions;
		public SeriesGroup Series => _Series;
		public ResultGroup Results => _Results;

		public override bool Equals(object? other)
		{
			// Both operands are typed object here, so == tests reference identity only.
			if (this == other) { return true; }
			if (other == null) { return false; }
			if (this.GetType() != other.GetType()) { return false; }
			return Equals((CalcPointsPackage)other);
		}

		public bool Equals(CalcPointsPackage? other)
		{
			if (other == null) { return false; }
			var comparer = new MemberwiseSingleObjectComparer();
			if (comparer.Equals(_Definitions, other._Definitions) == false) { return false; }
			if (comparer.Equals(_Series, other._Series) == false) { return false; }
			if (comparer.Equals(_Results, other._Results) == false) { return false; }
			return true;
		}

		/// <summary>
		/// This field is not a DataMember, so it is never serialized and starts empty.
		/// </summary>
		private int? _hashCodeCache;
		public override int GetHashCode()
		{
			if (_hashCodeCache.HasValue) { return _hashCodeCache.Value; }
			var code = HashCodeCreator.Create(
				_Definitions?.GetHashCode() ?? 0,
				_Series?.GetHashCode() ?? 0,
				_Results?.GetHashCode() ?? 0
			);
			_hashCodeCache = code;
			return code;
		}
	}
}
