/*
 * Chooses whether SaveFileSafely starts from an empty temporary file or a copied one.
 */
namespace Valrefen.Core;

using System.Runtime.CompilerServices;
using SevenZip;

public static partial class Compression7Z
{
	public enum SaveMode
	{
		Overwrite,
		Update
	}
}
