using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Valrefen.Core
{
	// http://stackoverflow.com/questions/107405/how-do-you-compute-the-hash-code-of-a-generic-list
	// Refer to Item 9 in Effective Java for more on this of interest.
	public class HashCodeCreator
	{
		#region CONSTRUCTORS

		/// <summary>
		///  Initializes a new instance of the HashCode class.
		/// </summary>
		public HashCodeCreator()
		{
			Code.Int64 = 17;
		}

		/// <summary>
		/// Initializes a new instance of the HashCode class.
		/// </summary>
		/// <param name="hashCodes">Values to base the Hash Code on.</param>
		public HashCodeCreator(IEnumerable<int> hashCodes)
			: this()
		{
			Update(hashCodes);
		}

		/// <summary>
		/// Initializes a new instance of the HashCode class.
		/// </summary>
		/// <param name="hashCodes">Values to base the Hash Code on.</param>
		public HashCodeCreator(params int[] hashCodes)
			: this()
		{
			Update(hashCodes);
		}

		#endregion

		#region FIELDS

		private HashCodeNoOverflow Code;

		#endregion

		#region PROPERTIES

		public int HashCode
		{
			get
			{
				return Code.Int32;
			}
		}

		#endregion

		#region METHODS

		/// <summary>
		/// Updates the HashCode with consecutive int values.
		/// </summary>
		/// <param name="hashCode">Value to update the HashCode with.</param>
		public void Update(int hashCode)
		{
			Code.Int64 = (Code.Int32 * 23L) + hashCode;
		}

		/// <summary>
		/// Updates the HashCode with consecutive int values.
		/// </summary>
		/// <param name="hashCodes">Values to update the HashCode with.</param>
		public void Update(IEnumerable<int> hashCodes)
		{
			foreach (var hashCode in hashCodes)
            {
                Code.Int64 = (Code.Int32 * 23L) + hashCode;
            }
		}

		/// <summary>
		/// Creates a HashCode value for an IEnumerable of int values.
		/// </summary>
		/// <param name="hashCodes">Values to base the Hash Code on.</param>
		/// <returns>HashCode value.</returns>
		public static int Create(IEnumerable<int> hashCodes)
		{
			return new HashCodeCreator(hashCodes).HashCode;
		}

		/// <summary>
		/// Creates a HashCode value for an IEnumerable of int values.
		/// </summary>
		/// <param name="hashCodes">Values to base the Hash Code on.</param>
		/// <returns>HashCode value.</returns>
		public static int Create(params int[] hashCodes)
		{
			return new HashCodeCreator(hashCodes).HashCode;
		}

		#endregion

		[StructLayout(LayoutKind.Explicit)]
		private struct HashCodeNoOverflow
		{
			[FieldOffset(0)]
			public long Int64; // < "Int64" declared before "Int32" since we need to set all fields of the union to ensure no CS0171.
			[FieldOffset(0)]
			public readonly int Int32;
		}
	}
}
