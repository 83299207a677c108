/*
 * Adds the DefinitionName property and value equality to SeriesResult. Equals compares the eight
 * data-contract fields one at a time. GetHashCode combines all of them except the values and
 * caches the result on the instance.
 */
using System;
using System.Collections.Immutable;

namespace Valrefen.Core.CalcPoints
{
    /// <summary>
    /// Results for a series of calculation points where only the values are expected to be different.
    /// </summary>
    partial class SeriesResult
    {
        #region DefinitionName

        public string DefinitionName
        {
            get { return _DefinitionName; }
        }

        public SeriesResult WithDefinitionName(string value)
        {
            // DefinitionName takes no part in Equals or GetHashCode, so two results that differ
            // only in this name compare equal.
            return ShallowCopyWith((x) => x._DefinitionName = value);
        }

        #endregion DefinitionName
    }

    partial class SeriesResult
    {
        #region Equality Members
        public override bool Equals(object other)
        {
            if (ReferenceEquals(this, other))
            {
                return true;
            }
            if (other is null)
            {
                return false;
            }
            // Requires the exact same runtime type, so an instance of a derived class never equals
            // a plain SeriesResult.
            if (this.GetType() != other.GetType())
            {
                return false;
            }
            return this.Equals((SeriesResult)other);
        }

        public bool Equals(SeriesResult other)
        {
            if (other is null)
            {
                return false;
            }

            // The comparison stops at the first field that differs.
            MemberwiseSingleObjectComparer objectComparer = new();

            if (!objectComparer.Equals(this._Values, other._Values)) return false;
            if (!objectComparer.Equals(this._ResultId, other._ResultId)) return false;
            if (!objectComparer.Equals(this._SeriesId, other._SeriesId)) return false;
            if (!objectComparer.Equals(this._DefinitionId, other._DefinitionId)) return false;
            if (!objectComparer.Equals(this._CalculationId, other._CalculationId)) return false;
            if (!objectComparer.Equals(this._LayerId, other._LayerId)) return false;
            if (!objectComparer.Equals(this._Metric, other._Metric)) return false;
            if (!objectComparer.Equals(this._CalculatedUniversal, other._CalculatedUniversal)) return false;
            return true;
        }

        public override int GetHashCode()
        {
            // The cached value stays valid because fields are not changed after construction, and
            // copies made by With methods start with a cleared cache.
            if (this._hashCodeCache != null)
            {
                return this._hashCodeCache.Value;
            }

            // Values are left out of the hash, so results that differ only in their values share a
            // hash code and are told apart by Equals alone. Null strings hash as 0.
            this._hashCodeCache = HashCodeCreator.Create(this._ResultId?.GetHashCode() ?? 0,
                this._SeriesId?.GetHashCode() ?? 0,
                this._DefinitionId?.GetHashCode() ?? 0,
                this._CalculationId?.GetHashCode() ?? 0,
                this._LayerId?.GetHashCode() ?? 0,
                this._Metric.GetHashCode(),
                this._CalculatedUniversal.GetHashCode());

            return this._hashCodeCache.Value;
        }

        #endregion Equality Members
    }
}
