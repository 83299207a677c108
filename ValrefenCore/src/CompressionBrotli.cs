/*
 * Compresses data with Brotli through BrotliSharpLib, turning text into encoded bytes and then
 * Base64, and back. Every public method catches its own exceptions, logs them and returns null, so
 * callers must check for null rather than catch.
 */
namespace Valrefen.Core;

using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.IO.Compression;
using BrotliStream = BrotliSharpLib.BrotliStream;
using System.Text;

[ExcludeFromCodeCoverage]
public static class CompressionBrotli
{
	/// <summary>
	/// Unicode encoding (UTF-16, UCS-2)
	/// </summary>
	public static string Compress(string text)
	{
		return Compress(text, Encoding.Unicode);
	}

	/// <summary>
	/// Decompress must be given the same encoding; a failed byte compression yields null, which
	/// makes ToBase64String throw, so this method then returns null too.
	/// </summary>
	public static string Compress(string text, Encoding encoding)
	{
		try
		{
			return Convert.ToBase64String(Compress(encoding.GetBytes(text)));
		}
		catch (Exception e)
		{
			e.Log("Could not compress text.");
			return null;
		}
	}

	/// <summary>
	/// Unicode encoding (UTF-16, UCS-2)
	/// </summary>
	public static string Decompress(string text)
	{
		return Decompress(text, Encoding.Unicode);
	}

	public static string Decompress(string text, Encoding encoding)
	{
		try
		{
			var bytes = Decompress(Convert.FromBase64String(text));
			return encoding.GetString(bytes);
		}
		catch (Exception e)
		{
			e.Log("Could not decompress text.");
			return null;
		}
	}

	/// <summary>
	/// Reads the input array through one MemoryStream and collects the output in another, both held
	/// whole in memory.
	/// </summary>
	public static byte[] Compress(byte[] data)
	{
		try
		{
			using (var memoryStream = new MemoryStream(data))
			{
				using (var outputStream = new MemoryStream())
				{
					using (var brotliStream = new BrotliStream(outputStream, CompressionMode.Compress))
					{
						memoryStream.CopyTo(brotliStream);
						brotliStream.Close(); //this is important, otherwise ToArray() seems to sometimes output an empty set
						return outputStream.ToArray();
					}
				}
			}
		}
		catch (Exception e)
		{
			e.Log("Could not compress data.");
			return null;
		}
	}

	/// <summary>
	/// Mirrors Compress(byte[]): it reads Brotli data from the array and returns the decoded bytes,
	/// or null after logging a failure.
	/// </summary>
	public static byte[] Decompress(byte[] data)
	{
		try
		{
			using (var memoryStream = new MemoryStream(data))
			{
				using (var outputStream = new MemoryStream())
				{
					using (var brotliStream = new BrotliStream(memoryStream, CompressionMode.Decompress))
					{
						brotliStream.CopyTo(outputStream);
						outputStream.Close(); //this is important, otherwise ToArray() seems to sometimes output an empty set
						return outputStream.ToArray();
					}
				}
			}
		}
		catch (Exception e)
		{
			e.Log("Could not decompress data.");
			return null;
		}
	}
}
