using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
	/// <summary>
	/// Storage of calc point definitions for a <see cref="Package"/>.
	/// </summary>
	[DataContract(Namespace = "")]
	[System.ComponentModel.ImmutableObject(true)]
	public class DefinitionGroup : IEquatable<DefinitionGroup>
	{
		[DataMember(Name = "Definitions")]
		private ImmutableArray<Definition> _Definitions;

		/// <summary>
		/// Used by DataContractSerializer
		/// </summary>
		private DefinitionGroup() { }

		public DefinitionGroup(IEnumerable<Definition> definitions)
		{
			// A null sequence gives an empty group, never a default array.
			_Definitions = (definitions ?? Enumerable.Empty<Definition>()).ToImmutableArray();
		}

		/// <summary>
		/// Definitions in the group.
		/// </summary>
		public ImmutableArray<Definition> Definitions => _Definitions;

		private ImmutableDictionary<string, Definition> _DefinitionLookup;
		/// <summary>
		/// The lookup is built lazily on first use. ToImmutableDictionary throws if two definitions
		/// share an id, so duplicate ids fail at the first lookup rather than at construction.
		/// </summary>
		private ImmutableDictionary<string, Definition> DefinitionLookup =>
			_DefinitionLookup ?? (_DefinitionLookup = Definitions.ToImmutableDictionary(d => d.Id));

		/// <summary>
		/// Find a <see cref="Definition"/> in the group. Return <see langword="null"/> if the <see cref="Definition"/> is not found.
		/// </summary>
		/// <param name="definitionId">Definition id.</param>
		/// <returns>The <see cref="Definition"/> with the corresponding id.</returns>
		public Definition FindDefinition(string definitionId)
		{
			// An unknown id yields null instead of throwing.
			return DefinitionLookup.GetValueOrDefaultValrefen(definitionId);
		}

		public IEnumerable<Definition> FindDefinitions(IEnumerable<SeriesResult> results)
		{
			// Each definition id is looked up once; ids with no match appear as null entries in
			// the result.
			return results.Select(r => r.DefinitionId).Distinct().Select(FindDefinition);
		}

		public bool HasDefinition(string definitionId)
		{
			return DefinitionLookup.ContainsKey(definitionId);
		}

		public override bool Equals(object? other)
		{
			if (this == other) { return true; }
			if (other == null) { return false; }
			if (this.GetType() != other.GetType()) { return false; }
			return Equals((DefinitionGroup)other!);
		}

		public bool Equals(DefinitionGroup? other)
		{
			if (other == null) { return false; }
			var comparer = new MemberwiseSingleObjectComparer();
			if (comparer.Equals(_Definitions, other._Definitions) == false) { return false; }
			return true;
		}

		private int? _hashCodeCache;
		public override int GetHashCode()
		{
			if (_hashCodeCache.HasValue) { return _hashCodeCache.Value; }
			// Every group has the same hash, which stays consistent with Equals because equal
			// groups then always hash alike.
			var code = HashCodeCreator.Create(new int[] { 0 });
			_hashCodeCache = code;
			return code;
		}
	}
}
