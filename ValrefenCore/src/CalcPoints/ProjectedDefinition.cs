/*
 * A Definition variant that wraps a SimpleDefinition together with projection options and its own
 * calculation parameters. Point series and display styles are not computed here. Both overrides
 * hand the wrapped definition's geometry, options, metrics and observers to helpers reached
 * through SimpleDefinition, with this definition's Id in place of the wrapped one and false as the
 * final flag. Each With method returns a shallow clone and leaves the original untouched. Setting
 * calculation parameters also pushes them into a new copy of the wrapped definition.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Collections.Immutable;

namespace Valrefen.Core.CalcPoints
{
	[DataContract(Namespace = "")]
	[ImmutableObject(true)]
	public class ProjectedDefinition : Definition
	{
		#pragma warning disable CS0649
		[DataMember(Name = "SimpleDefinition")]
		private SimpleDefinition _SimpleDefinition;
		[DataMember(Name = "Options")]
		private ProjectedOptions _Options;
		[DataMember(Name = "CalculationParameters")]
		private ImmutableDictionary<CalculationParameter, string> _CalculationParameters;
		#pragma warning restore CS0649


		#region Construction

		private ProjectedDefinition() : this(null, null, null, null, null)
		{
		}

		/// <summary>
		/// The constructor leaves _CalculationParameters null; only WithCalculationParameters sets
		/// it.
		/// </summary>
		public ProjectedDefinition(string name, string id,
				IEnumerable<string> layers, SimpleDefinition simpleDefinition, ProjectedOptions options) : base(name, id, layers)
		{
			this._SimpleDefinition = simpleDefinition;
			this._Options = options;
		}

		private ProjectedDefinition ShallowCopyWith(Action<ProjectedDefinition> action)
		{
			var copy = (ProjectedDefinition)this.MemberwiseClone();
			action(copy);

			return copy;
		}

		#endregion


		#region Properties

		public SimpleDefinition SimpleDefinition => this._SimpleDefinition;
		public ProjectedDefinition WithSimpleDefinition(SimpleDefinition value) => ShallowCopyWith(copy => copy._SimpleDefinition = value);

		public ProjectedOptions Options => this._Options;
		public ProjectedDefinition WithOptions(ProjectedOptions value) => ShallowCopyWith(copy => copy._Options = value);

		#endregion


		protected override ImmutableDictionary<CalculationParameter, string> CalculationParametersInternal => this._CalculationParameters;

		/// <summary>
		/// Trace: the first clone receives value, then WithSimpleDefinition clones that clone again
		/// with an updated wrapped definition. this.SimpleDefinition must be non-null or the call
		/// throws.
		/// </summary>
		public ProjectedDefinition WithCalculationParameters(ImmutableDictionary<CalculationParameter, string> value) => ShallowCopyWith(copy => copy._CalculationParameters = value).WithSimpleDefinition(this.SimpleDefinition.WithCalculationParameters(value));

		protected override ImmutableArray<Series> CreateCalcPointSeriesInternal()
		{
			// Passing this Id rather than the wrapped definition's Id ties the produced series to
			// this projected definition.
			return SimpleDefinition.CreateCalcPointSeriesInternal(this.SimpleDefinition.Geometry, this.SimpleDefinition.Options,
					Id, this.SimpleDefinition.Metrics, this.SimpleDefinition.Observers, false);
		}

		protected override CalcPointsDisplayStyle CalcPointsDisplayStyleInternal(string seriesId)
		{
			return SimpleDefinition.CalcPointsDisplayStyleInternal(this.SimpleDefinition.Geometry, this.SimpleDefinition.Options, seriesId);
		}

	}
}
