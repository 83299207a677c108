/*
 * Compresses and extracts 7-Zip data through the SevenZip library's 7z.dll, and updates existing
 * archives by running the 7za.exe tool; both are found in an ExternalDependencies folder beside
 * the assembly. Results written to files go through SaveFileSafely, which has the work write a
 * temporary file and swaps it in afterwards, so a failed write leaves the old file in place. Each
 * library call creates a compressor or extractor, attaches the shared empty handlers, runs, and
 * detaches them. The string and byte[] overloads work on in-memory streams, and the string forms
 * add UTF-16 encoding and Base64.
 */
namespace Valrefen.Core;

using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Runtime.CompilerServices;
using SevenZip;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;

[ExcludeFromCodeCoverage]
public static partial class Compression7Z
{
	/// <summary>
	/// Full paths of the native library and the command-line tool, resolved once in the static
	/// constructor.
	/// </summary>
	private static readonly string LibraryFilePath;
	private static readonly string ProcessFilePath;

	private const string LibraryRelativeFilePath = @"ExternalDependencies\7z.dll";
	private const string ProcessRelativeFilePath = @"ExternalDependencies\7za.exe";

	/// <summary>
	/// Runs before the class is first used; a failure to register the library path is only logged,
	/// not thrown, so the class still initializes.
	/// </summary>
	static Compression7Z()
	{
		LibraryFilePath = Path.Combine(Path.GetDirectoryName(AssemblyData.Location), LibraryRelativeFilePath);
		ProcessFilePath = Path.Combine(Path.GetDirectoryName(AssemblyData.Location), ProcessRelativeFilePath);

		try
		{
			SevenZipBase.SetLibraryPath(LibraryFilePath);
			SevenZipBase.SetLibraryPath(LibraryFilePath);
		}
		catch (SevenZipLibraryException e)
		{
			e.Log(ExceptionMode.Log, "Failed to set SevenZipLibraryPath");
		}
	}

	/// <summary>
	/// Reads the whole file and returns the compressed stream as a byte array held in memory.
	/// </summary>
	public static byte[] Compress(FileInfo file, Options options = Options.Default)
	{
		using (var input = file.OpenRead())
		{
			using (var output = new MemoryStream())
			{
				Compress(input, output, options);
				return output.ToArray();
			}
		}
	}

	/// <summary>
	/// Writes the first entry of the in-memory archive to the file, replacing any existing file.
	/// </summary>
	public static FileInfo Decompress(byte[] data, FileInfo file)
	{
		return SaveFileSafely(file, SaveMode.Overwrite, save =>
		{
			using (var stream = new MemoryStream(data))
			{
				using (var fileSteam = save.Create())
				{
					Decompress(stream, fileSteam);
				}
			}
		});
	}

	/// <summary>
	/// Builds a new archive from the directory's contents, replacing any existing archive at the
	/// output path.
	/// </summary>
	public static FileInfo Compress(DirectoryInfo input, FileInfo output, Options options)
	{
		return SaveFileSafely(output, SaveMode.Overwrite, save =>
		{
			var compressor = CreateCompressor(options);
			compressor.CompressDirectory(input.FullName, save.FullName);
			DestroyCompressor(compressor);
		});
	}

	public static FileInfo Compress(FileInfo input, FileInfo output, Options options)
	{
		return SaveFileSafely(output, SaveMode.Overwrite, save =>
		{
			var compressor = CreateCompressor(options);
			compressor.CompressFiles(save.FullName, new[] { input.FullName });
			DestroyCompressor(compressor);
		});
	}

	public static FileInfo Compress(IEnumerable<FileInfo> input, FileInfo output, Options options)
	{
		return SaveFileSafely(output, SaveMode.Overwrite, save =>
		{
			var compressor = CreateCompressor(options);
			compressor.CompressFiles(save.FullName, input.Select(i => i.FullName).ToArray());
			DestroyCompressor(compressor);
		});
	}

	/// <summary>
	/// Adds or refreshes entries with the 7za "u" command on a copy of the existing archive; the
	/// directory becomes the working directory and "*.*" selects its contents, so entries are named
	/// relative to it.
	/// </summary>
	public static FileInfo Update(DirectoryInfo directory, FileInfo archive, Options options)
	{
		return SaveFileSafely(archive, SaveMode.Update, save =>
		{
			RunProcess("u", GetOptionsSwitches(options), save.FullName.WithQuotes(), directory.FullName, new[] { "*.*" });
		});
	}

	/// <summary>
	/// The same update as the directory overload, but with the listed files as arguments and no
	/// working directory set.
	/// </summary>
	public static FileInfo Update(IEnumerable<FileInfo> files, FileInfo archive, Options options)
	{
		return SaveFileSafely(archive, SaveMode.Update, save =>
		{
			RunProcess("u", GetOptionsSwitches(options), save.FullName.WithQuotes(), null, files.Select(f => f.FullName.WithQuotes()));
		});
	}

	/// <summary>
	/// Extracts only the archive's first entry, index 0, into the output file; any other entries
	/// are ignored.
	/// </summary>
	public static FileInfo Decompress(FileInfo archive, FileInfo output)
	{
		return SaveFileSafely(output, SaveMode.Overwrite, save =>
		{
			var extractor = CreateExtractor(archive.FullName);
			using (var ext = save.Create())
			{
				extractor.ExtractFile(0, ext);
			}
			DestroyExtractor(extractor);
		});
	}

	/// <summary>
	/// Extracts every entry straight into the folder without a temporary copy, then refreshes the
	/// DirectoryInfo so its state matches the disk.
	/// </summary>
	public static DirectoryInfo Decompress(FileInfo archive, DirectoryInfo folder)
	{
		var extractor = CreateExtractor(archive.FullName);
		extractor.ExtractArchive(folder.FullName);
		DestroyExtractor(extractor);
		folder.Refresh();
		return folder;
	}

	/// <summary>
	/// Encodes the text as UTF-16, compresses it and returns Base64; any failure is logged and
	/// yields null, and Decompress(string) reverses these steps.
	/// </summary>
	public static string Compress(string text, Options options)
	{
		try
		{
			return Convert.ToBase64String(Compress(System.Text.Encoding.Unicode.GetBytes(text), options));
		}
		catch (Exception e)
		{
			e.Log("Could not compress text.");
			return null;
		}
	}

	public static string Decompress(string text)
	{
		try
		{
			var data = Decompress(Convert.FromBase64String(text));
			return System.Text.Encoding.Unicode.GetString(data);
		}
		catch (Exception e)
		{
			e.Log("Could not decompress text.");
			return null;
		}
	}

	public static byte[] Compress(byte[] data, Options options)
	{
		using (var input = new MemoryStream(data))
		{
			using (var output = new MemoryStream())
			{
				Compress(input, output, options);
				return output.ToArray();
			}
		}
	}

	public static byte[] Decompress(byte[] data)
	{
		using (var input = new MemoryStream(data))
		{
			using (var output = new MemoryStream())
			{
				Decompress(input, output);
				return output.ToArray();
			}
		}
	}

	/// <summary>
	/// This method does not dispose either stream; the caller owns both.
	/// </summary>
	public static void Compress(Stream input, Stream output, Options options)
	{
		var compressor = CreateCompressor(options);
		compressor.CompressStream(input, output);
		DestroyCompressor(compressor);
	}

	public static void Decompress(Stream input, Stream output)
	{
		var extractor = CreateExtractor(input);
		extractor.ExtractFile(0, output);
		DestroyExtractor(extractor);
	}

	/// <summary>
	/// The compression level comes from GetCompressionLevel and solid mode is not set here, so the
	/// NonSolid options differ from their solid pair only when passed to RunProcess.
	/// </summary>
	private static SevenZipCompressor CreateCompressor(Options options)
	{
		var compressor = new SevenZipCompressor();

		compressor.Compressing += Progress;
		compressor.CompressionFinished += CompressionFinished;
		compressor.FileCompressionStarted += FileCompressionStarted;
		compressor.FileCompressionFinished += FileCompressionFinished;
		compressor.CompressionLevel = GetCompressionLevel(options);

		return compressor;
	}

	private static void DestroyCompressor(SevenZipCompressor compressor)
	{
		compressor.Compressing -= Progress;
		compressor.CompressionFinished -= CompressionFinished;
		compressor.FileCompressionStarted -= FileCompressionStarted;
		compressor.FileCompressionFinished -= FileCompressionFinished;
	}

	private static SevenZipExtractor CreateExtractor(string archiveFilePath)
	{
		return InitializeExtractor(new SevenZipExtractor(archiveFilePath));
	}

	private static SevenZipExtractor CreateExtractor(Stream archiveStream)
	{
		return InitializeExtractor(new SevenZipExtractor(archiveStream));
	}

	/// <summary>
	/// Attaches the shared handlers; every extractor created here should be passed to
	/// DestroyExtractor, which also disposes it.
	/// </summary>
	private static SevenZipExtractor InitializeExtractor(SevenZipExtractor extractor)
	{
		extractor.Extracting += Progress;
		extractor.ExtractionFinished += ExtractionFinished;
		extractor.FileExtractionStarted += FileExtractionStarted;
		extractor.FileExtractionFinished += FileExtractionFinished;
		extractor.FileExists += FileExists;

		return extractor;
	}

	private static void DestroyExtractor(SevenZipExtractor extractor)
	{
		extractor.Extracting -= Progress;
		extractor.ExtractionFinished -= ExtractionFinished;
		extractor.FileExtractionStarted -= FileExtractionStarted;
		extractor.FileExtractionFinished -= FileExtractionFinished;
		extractor.Dispose();
	}

	/// <summary>
	/// The event handlers are empty; they are attached and detached but do nothing with the events.
	/// </summary>
	private static void Progress(object sender, ProgressEventArgs e)
	{
	}

	private static void FileCompressionStarted(object sender, FileNameEventArgs e)
	{
	}

	private static void FileCompressionFinished(object sender, EventArgs e)
	{
	}

	private static void CompressionFinished(object sender, EventArgs e)
	{
	}

	private static void ExtractionFinished(object sender, EventArgs e)
	{
	}

	private static void FileExtractionStarted(object sender, FileInfoEventArgs e)
	{
	}

	private static void FileExtractionFinished(object sender, FileInfoEventArgs e)
	{
	}

	private static void FileExists(object sender, FileOverwriteEventArgs e)
	{
	}

	/// <summary>
	/// Arguments are joined with spaces, so callers must quote paths themselves. -mmt enables
	/// multithreading and -y answers all prompts yes. Failures, a nonzero exit code among them, are
	/// logged and thrown, so the caller does not put the temporary file in place.
	/// </summary>
	private static void RunProcess(string command, IEnumerable<string> switches, string archiveFilePath, string workingDirectoryPath, IEnumerable<string> arguments)
	{
		using (var process = new Process())
		{
			try
			{
				// For an UltraNonSolid directory update this gives u -mmt -y -mx9 -ms=off
				// "x.7z.tmp" *.*
				var allArguments = new List<string> { command, "-mmt", "-y" };
				allArguments.AddRange(switches.EmptyIfNullValrefen());
				allArguments.Add(archiveFilePath);
				allArguments.AddRange(arguments.EmptyIfNullValrefen());
				process.StartInfo.FileName = ProcessFilePath;
				if (!workingDirectoryPath.IsNullOrEmpty())
				{
					process.StartInfo.WorkingDirectory = workingDirectoryPath;
				}
				process.StartInfo.Arguments = string.Join(" ", allArguments);

				process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;

				process.Start();

				process.WaitForExit();

				if (process.ExitCode != 0)
				{
					throw new InvalidOperationException($"Exit code {process.ExitCode}");
				}
			}
			catch (Exception e)
			{
				var message = string.Join(Environment.NewLine, new[]
				{
					"Could not perform compression/decompression:",
					process.StartInfo.FileName,
					process.StartInfo.Arguments
				});
				e.Log(message);
				throw;
			}
		}
	}

	/// <summary>
	/// Runs saveAction against a temporary file next to saveFile, then deletes saveFile and moves
	/// the temporary file into its place. It returns the moved FileInfo, which now points at the
	/// destination; if the swap fails, the failure is logged, the temporary file is deleted and the
	/// refreshed saveFile is returned.
	/// </summary>
	private static FileInfo SaveFileSafely(FileInfo saveFile, SaveMode mode, Action<FileInfo> saveAction)
	{
		var tempFile = new FileInfo(saveFile.FullName + ".tmp");

		if (tempFile.Exists)
		{
			// A leftover temporary file is not reused; a random part is inserted instead, as in
			// "out.7z.abcd1234.efg.tmp".
			tempFile = new FileInfo(saveFile.FullName + "." + Path.GetRandomFileName() + ".tmp");
		}

		// Update mode starts from a copy so that the 7za "u" command changes the existing entries
		// instead of building a fresh archive.
		if ((mode == SaveMode.Update) && saveFile.Exists)
		{
			tempFile = saveFile.CopyTo(tempFile.FullName);
		}

		try
		{
			saveAction.Invoke(tempFile);
			// Mono's FileInfo keeps the state read by Exists above and MoveTo checks it.
			tempFile.Refresh();

			try
			{
				// Deleting first is needed because FileInfo.MoveTo does not overwrite an existing
				// destination.
				saveFile.Delete();
				tempFile.MoveTo(saveFile.FullName);
				return tempFile;
			}
			catch (Exception e)
			{
				var message = string.Join(Environment.NewLine, new[]
				{
					"Could not save file:",
					"Destination:  " + saveFile.FullName,
					$"TempFile:  {tempFile.FullName}"
				});
				e.Log(message);
				tempFile.Delete();
			}
		}
		catch (Exception e)
		{
			var message = string.Join(Environment.NewLine, new[]
			{
				"Could not invoke save action:",
				"Destination:  " + saveFile.FullName,
				$"Caller:  {CallerName.Property}  {CallerName.Method}  {CallerName.File}"
			});
			e.Log(message);
			// Failures of the save action are rethrown, and saveFile has not yet been deleted at
			// this point.
			throw;
		}

		saveFile.Refresh();
		return saveFile;
	}

	/// <summary>
	/// Maps options to the library's compression level; Default and ArithmeticCoder fall back to
	/// Normal.
	/// </summary>
	private static CompressionLevel GetCompressionLevel(Options options)
	{
		switch (options)
		{
			case Options.Fast:
			case Options.FastNonSolid:
				return CompressionLevel.Fast;
			case Options.Normal:
			case Options.NormalNonSolid:
				return CompressionLevel.Normal;
			case Options.Ultra:
			case Options.UltraNonSolid:
				return CompressionLevel.Ultra;
			default:
				return CompressionLevel.Normal;
		}
	}

	/// <summary>
	/// Maps options to 7za switches: -mx1, -mx5 or -mx9 set the level and -ms=off turns off solid
	/// mode; Default and ArithmeticCoder add none, which leaves 7za's own defaults.
	/// </summary>
	private static string[] GetOptionsSwitches(Options options)
	{
		switch (options)
		{
			case Options.Fast:
				return new[] { "-mx1" };
			case Options.Normal:
				return new[] { "-mx5" };
			case Options.Ultra:
				return new[] { "-mx9" };
			case Options.FastNonSolid:
				return new[] { "-mx1", "-ms=off" };
			case Options.NormalNonSolid:
				return new[] { "-mx5", "-ms=off" };
			case Options.UltraNonSolid:
				return new[] { "-mx9", "-ms=off" };
			default:
				return new string[] { };
		}
	}
}
