/*
 * Holds point options, which at present are only the meter-aiming setting, as an immutable value
 * with copy-on-write updates and value equality. A null aiming argument to the constructor becomes
 * a HorizontalUp aiming object, so constructed instances never hold null. WithMeterAiming copies
 * the object and assigns the value as given, null included. Equality compares the aiming objects
 * memberwise, and the hash is computed once and then cached per instance.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Collections.Immutable;
using MoreLinq;

namespace Valrefen.Core.CalcPoints
{
	[ImmutableObject(true)]
	[DataContract(Namespace = "")]
	public class PointOptions : IEquatable<PointOptions>
	{
#pragma warning disable CS0649
		[DataMember(Name = "MeterAiming")]
		private MeterAimingOptions _MeterAiming;
#pragma warning restore CS0649

		private int? _hashCodeCache;

		public PointOptions() : this(null)
		{
		}

		public PointOptions(MeterAimingOptions meterAiming)
		{
			this._MeterAiming = meterAiming ?? new MeterAimingOptions(MeterAimingMode.HorizontalUp);
		}

		private PointOptions ShallowCopyWith(Action<PointOptions> action)
		{
			var copy = (PointOptions)this.MemberwiseClone();
			// The clone inherits the source's cached hash. Clearing it lets the copy compute its
			// own hash after the action changes fields.
			copy._hashCodeCache = null;
			action(copy);

			return copy;
		}

		public MeterAimingOptions MeterAiming => this._MeterAiming;
		public PointOptions WithMeterAiming(MeterAimingOptions value) => ShallowCopyWith(copy => copy._MeterAiming = value);



		#region IEquatable

		public override bool Equals(object other)
		{
			if (ReferenceEquals(this, other)) { return true; }
			if (other == null) { return false; }
			if (this.GetType() != other.GetType()) { return false; }
			return this.Equals((PointOptions)other);
		}

		public bool Equals(PointOptions other)
		{
			if (other == null) { return false; }

			var mc = new MemberwiseSingleObjectComparer();

			if (!mc.Equals(this._MeterAiming, other._MeterAiming)) { return false; }

			return true;
		}

		public override int GetHashCode()
		{
			if (this._hashCodeCache.HasValue)
			{
				return this._hashCodeCache.Value;
			}

			this._hashCodeCache = HashCodeCreator.Create
			(
				this._MeterAiming?.GetHashCode() ?? 0
			);

			return this._hashCodeCache.Value;
		}

		#endregion
	}
}
