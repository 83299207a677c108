/*
 * Chooses the compression level and, for the NonSolid members, turns off 7-Zip solid mode.
 */
namespace Valrefen.Core;

using System.Runtime.CompilerServices;
using SevenZip;

public static partial class Compression7Z
{
	public enum Options
	{
		Default,
		Fast,
		Normal,
		Ultra,
		FastNonSolid,
		NormalNonSolid,
		UltraNonSolid,
		ArithmeticCoder
	}
}
