/*
 * Compresses text to Base64-encoded GZIP and decompresses it back, and reads a text entry out of a
 * zip archive. Text is always turned into bytes as UTF-16 (Encoding.Unicode), so Compress and
 * Decompress only round-trip when both sides use that encoding. Decompress tries GZIP first and
 * falls back to zlib through DecompressZLib, DecompressZLibData and CopyStream when the bytes are
 * not GZIP. Every public method catches its own exceptions, logs them and returns null instead of
 * throwing.
 */
using System;
using System.IO;
using System.IO.Compression;

namespace Valrefen.Core
{
    public static class CompressionZip
    {
        /// <summary>
        /// Compresses the specified text data in GZIP and converts to Base64.
        /// </summary>
        /// <param name="text">Text  to be compressed in GZIP and converted to Base64.</param>
        public static string Compress(string text)
        {
            try
            {
                // Encoding.Unicode is UTF-16 little-endian, so "ab" becomes 4 bytes; Decompress
                // and DecompressZLib decode with the same encoding.
                var buffer = System.Text.Encoding.Unicode.GetBytes(text);
                using var memoryStream = new MemoryStream();

                // leaveOpen is true so memoryStream stays readable after the GZIP stream is
                // disposed, and that disposal at the end of this block writes the final compressed
                // block before ToArray runs.
                using (var gzipStream = new GZipStream(memoryStream, CompressionMode.Compress, true))
                {
                    gzipStream.Write(buffer, 0, buffer.Length);
                }

                return Convert.ToBase64String(memoryStream.ToArray());
            }
            catch (Exception e)
            {
                e.Log("Could not compress text.");
                // Any failure, including a null text, is logged and reported to the caller as
                // null.
                return null;
            }
        }

        /// <summary>
        /// Decompresses the specified text.
        /// </summary>
        /// <param name="compressedText">The text to be decompressed.</param>
        public static string Decompress(string compressedText)
        {
            try
            {
                // A null or malformed Base64 string throws here and is handled by the outer catch,
                // which returns null.
                using (var inputStream = new MemoryStream(Convert.FromBase64String(compressedText)))
                using (var outputStream = new MemoryStream())
                {
                    try
                    {
                        using (var gzipStream = new GZipStream(inputStream, CompressionMode.Decompress))
                        {
                            gzipStream.CopyTo(outputStream);
                        }
                    }
                    catch (InvalidDataException)
                    {
                        // GZipStream throws InvalidDataException when the bytes do not look like
                        // GZIP, so the original Base64 string is decoded again as zlib data.
                        return DecompressZLib(compressedText);
                    }
                    
                    return System.Text.Encoding.Unicode.GetString(outputStream.ToArray());
                }
            }
            catch (Exception e)
            {
                e.Log("Could not decompress text.");
                return null;
            }
        }

        /// <summary>
        /// Decompresses the specified text.
        /// </summary>
        /// <param name="text">The text to be decompressed.</param>
        public static string DecompressZLib(string text)
        {
            try
            {
                byte[] data;
                // DecompressZLibData returns null on failure, and GetString then throws on the
                // null array, so the catch below logs a second time and returns null.
                data = DecompressZLibData(Convert.FromBase64String(text));
                return System.Text.Encoding.Unicode.GetString(data);
            }
            catch (Exception e)
            {
                e.Log("Could not decompress text.");
                return null;
            }
        }

        private static byte[] DecompressZLibData(byte[] data)
        {
            try
            {
                using (Stream stInput = new MemoryStream(data))
                {
                    using (var memoryStream = new MemoryStream())
                    {
                        // The ZlibStream wraps the output stream: compressed bytes written into it
                        // come out inflated in memoryStream.
                        using (var input = new Ionic.Zlib.ZlibStream(memoryStream, Ionic.Zlib.CompressionMode.Decompress))
                        {
                            CopyStream(stInput, input);
                            // Closing finishes inflation and pushes any remaining output into
                            // memoryStream before its bytes are copied out.
                            input.Close();
                            return memoryStream.ToArray();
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

        private static void CopyStream(Stream input, Stream output)
        {
            // 2 to the 15th gives a 32768-byte copy buffer.
            byte[] buffer = new byte[Convert.ToInt32(Math.Pow(2, 15))];
            int leidos = input.Read(buffer, 0, buffer.Length);
            // Read returns 0 only at the end of the input, which ends the loop.
            while (leidos > 0)
            {
                output.Write(buffer, 0, leidos);
                leidos = input.Read(buffer, 0, buffer.Length);
            }
            output.Flush();
        }

        /// <summary>
        /// Gets the contents of a file from an archive.
        /// </summary>
        /// <param name="archiveFilePath">The archive file path.</param>
        /// <param name="embeddedFileName">Name of the embedded file.</param>
        public static string GetFileContentsFromArchive(string archiveFilePath, string embeddedFileName)
        {
            try
            {
                using (var archive = ZipFile.OpenRead(archiveFilePath))
                {
                    // GetEntry matches the entry's full path inside the archive, such as
                    // "folder/file.txt", and returns null when there is no such entry.
                    var entry = archive.GetEntry(embeddedFileName);
                    if (entry == null)
                    {
                        // Thrown inside the try, so a missing entry is logged and the caller gets
                        // null rather than an exception.
                        throw new FileNotFoundException(
                            $"File '{embeddedFileName}' not found in archive '{archiveFilePath}'.");
                    }

                    using (var stream = entry.Open())
                    using (var reader = new StreamReader(stream))
                    {
                        return reader.ReadToEnd();
                    }
                }
            }
            catch (Exception e)
            {
                e.Log("Could not extract file contents from archive.");
                return null;
            }
        }
    }
}
