using System;
using System.Collections.Generic;

namespace Valrefen.Core
{
    /// <summary>
    /// Counts two vectors equal when each component matches at single precision.
    /// </summary>
    public class Vector3SinglePrecisionEqualityComparer : IEqualityComparer<Vector3>
    {
        private readonly ValueComparerSinglePrecision ValueComparer = new ValueComparerSinglePrecision();

        public bool Equals(Vector3 a, Vector3 b)
        {
            if (a is null || b is null)
                return a is null && b is null;
            return ValueComparer.Compare((float)a.X, (float)b.X) == 0
                && ValueComparer.Compare((float)a.Y, (float)b.Y) == 0
                && ValueComparer.Compare((float)a.Z, (float)b.Z) == 0;
        }

        /// <summary>
        /// One decimal coarser than the comparer's precision, so values it calls equal usually hash
        /// alike; values straddling a rounding boundary can still differ.
        /// </summary>
        public int GetHashCode(Vector3 vector)
        {
            int decimals = ValueComparer.Precision - 1;
            return HashCodeCreator.Create(
                ((float)Math.Round(vector.X, decimals, MidpointRounding.AwayFromZero)).GetHashCode(),
                ((float)Math.Round(vector.Y, decimals, MidpointRounding.AwayFromZero)).GetHashCode(),
                ((float)Math.Round(vector.Z, decimals, MidpointRounding.AwayFromZero)).GetHashCode());
        }
    }
}
