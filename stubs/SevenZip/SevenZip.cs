// Stands in for SevenZipSharp: the calls Compression7Z*.cs makes. 7z archives are read by SharpCompress and
// written by the 7-Zip command line (7zz from Debian's 7zip package, or 7z).
using System.Diagnostics;
using SharpCompress.Archives;
using SharpCompress.Archives.SevenZip;
using SharpCompress.Common;

namespace SevenZip
{
    /// <summary>
    /// SevenZipSharp's CompressionLevel also has None, Low and High. This stub keeps only three
    /// levels, which Run turns into 7-Zip's -mx1, -mx5 and -mx9.
    /// </summary>
    public enum CompressionLevel
    {
        Fast,
        Normal,
        Ultra
    }

    public class SevenZipLibraryException : Exception
    {
        public SevenZipLibraryException(string message) : base(message)
        {
        }
    }

    public class ProgressEventArgs : EventArgs
    {
    }

    public class FileNameEventArgs : EventArgs
    {
    }

    public class FileInfoEventArgs : EventArgs
    {
    }

    public class FileOverwriteEventArgs : EventArgs
    {
    }

    public abstract class SevenZipBase
    {
        /// <summary>
        /// The Windows 7z.dll has no use here: the command line does the writing.
        /// </summary>
        public static void SetLibraryPath(string libraryPath)
        {
        }
    }

    public class SevenZipCompressor : SevenZipBase
    {
        /// <summary>
        /// Of the compressor's events, this stub raises only CompressionFinished, once after each
        /// archive is written. SevenZipSharp also reports progress and each file through the other
        /// three.
        /// </summary>
        public event EventHandler<ProgressEventArgs> Compressing;
        public event EventHandler<EventArgs> CompressionFinished;
        public event EventHandler<FileNameEventArgs> FileCompressionStarted;
        public event EventHandler<EventArgs> FileCompressionFinished;

        public CompressionLevel CompressionLevel { get; set; } = CompressionLevel.Normal;

        /// <summary>
        /// The archive holds the stream as its one entry.
        /// </summary>
        public void CompressStream(Stream inStream, Stream outStream)
        {
            var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()));
            try
            {
                var file = Path.Combine(folder.FullName, "data");
                using (var stream = File.Create(file))
                    inStream.CopyTo(stream);
                var archive = Path.Combine(folder.FullName, "data.7z");
                CompressFiles(archive, file);
                using (var stream = File.OpenRead(archive))
                    stream.CopyTo(outStream);
            }
            finally
            {
                folder.Delete(true);
            }
        }

        /// <summary>
        /// Entries are named by the files' names, without their folders.
        /// </summary>
        public void CompressFiles(string archiveName, params string[] fileFullNames)
        {
            Run(null, archiveName, fileFullNames);
        }

        /// <summary>
        /// Entries are named by their paths inside the directory.
        /// </summary>
        public void CompressDirectory(string directory, string archiveName)
        {
            Run(directory, Path.GetFullPath(archiveName), "*");
        }

        private void Run(string workingDirectory, string archiveName, params string[] inputs)
        {
            var level = CompressionLevel switch { CompressionLevel.Fast => 1, CompressionLevel.Ultra => 9, _ => 5 };
            var program = new[] { "7zz", "7z" }.FirstOrDefault(name => (Environment.GetEnvironmentVariable("PATH") ?? "")
                .Split(Path.PathSeparator).Any(dir => File.Exists(Path.Combine(dir, name))))
                ?? throw new SevenZipLibraryException("The 7-Zip command line (7zz or 7z) is not installed.");
            var arguments = new[] { "a", "-t7z", "-mx" + level, "-y", "-bso0", "-bsp0", Quote(archiveName) }.Concat(inputs.Select(Quote));
            var start = new ProcessStartInfo(program, string.Join(" ", arguments))
            {
                UseShellExecute = false,
                RedirectStandardError = true,
                WorkingDirectory = workingDirectory ?? Environment.CurrentDirectory
            };
            using (var process = Process.Start(start))
            {
                var error = process.StandardError.ReadToEnd();
                process.WaitForExit();
                if (process.ExitCode != 0)
                    throw new IOException($"7-Zip failed ({process.ExitCode}): {error}");
            }
            CompressionFinished?.Invoke(this, EventArgs.Empty);
        }

        private static string Quote(string text) => "\"" + text.Replace("\"", "\\\"") + "\"";
    }

    public class SevenZipExtractor : SevenZipBase, IDisposable
    {
        private readonly SevenZipArchive Archive;

        /// <summary>
        /// Only ExtractionFinished is raised here. The progress, per-file and overwrite events are
        /// never raised, unlike SevenZipSharp, which raises them during extraction.
        /// </summary>
        public event EventHandler<ProgressEventArgs> Extracting;
        public event EventHandler<EventArgs> ExtractionFinished;
        public event EventHandler<FileInfoEventArgs> FileExtractionStarted;
        public event EventHandler<FileInfoEventArgs> FileExtractionFinished;
        public event EventHandler<FileOverwriteEventArgs> FileExists;

        public SevenZipExtractor(string archiveFullName)
        {
            Archive = SevenZipArchive.Open(archiveFullName);
        }

        public SevenZipExtractor(Stream archiveStream)
        {
            Archive = SevenZipArchive.Open(archiveStream);
        }

        public void ExtractFile(int index, Stream stream)
        {
            Archive.Entries.ElementAt(index).WriteTo(stream);
            ExtractionFinished?.Invoke(this, EventArgs.Empty);
        }

        public void ExtractArchive(string directory)
        {
            Directory.CreateDirectory(directory);
            Archive.WriteToDirectory(directory, new ExtractionOptions { ExtractFullPath = true, Overwrite = true });
            ExtractionFinished?.Invoke(this, EventArgs.Empty);
        }

        public void Dispose() => Archive.Dispose();
    }
}
