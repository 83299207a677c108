/*
 * Holds the outcome of reading one photometric file: its path, name, raw text, any parse errors
 * and the parsed PhotometricData, all as a DataContract-serializable object. The static Parse
 * overloads hand the work to the IES or TM-33 parsers on PhotometricData, which build the
 * instance. GetKind reports the format from the file extension. The error members turn the
 * collected messages into a display string or an exception.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections.Immutable;
using System.Linq;
using System.IO;
using System.Runtime.Serialization;

namespace Valrefen.Core.Photometry
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class PhotometricFile
    {
        /// <summary>
        /// The lowercased extension picks the parser: ".xml" goes to the TM-33 parser, ".json"
        /// throws NotImplementedException, and ".ies" and any other extension go to the IES parser.
        /// </summary>
        public static PhotometricFile Parse(string filePath)
        {
            switch (Path.GetExtension(filePath).ToLowerInvariant() ?? "")
            {
                case ".ies":
                    return PhotometricData.FileParserIes.Parse(filePath);

                case ".xml":
                    return PhotometricData.FileParserTM33.Parse(filePath);

                case ".json":
                    throw new NotImplementedException();

                default:
                    return PhotometricData.FileParserIes.Parse(filePath);
            }
        }

        public static PhotometricFile Parse(string fileName, string fileData)
        {
            return Parse(null, fileName, fileData);
        }

        /// <summary>
        /// Always uses the IES parser, whatever extension filePath or fileName carries.
        /// </summary>
        public static PhotometricFile Parse(string filePath, string fileName, string fileData)
        {
            return PhotometricData.FileParserIes.Parse(filePath, fileName, fileData);
        }

        public enum Kind
        {
            LM63,
            TM33,
        }

        #region Constructors

        public PhotometricFile(
            string fileName,
            string fileData,
            IEnumerable<string> parseErrors,
            PhotometricData data)
            : this(null, fileName, fileData, parseErrors, data)
        {
        }

        public PhotometricFile(
            string filePath,
            string fileName,
            string fileData,
            IEnumerable<string> parseErrors,
            PhotometricData data)
        {
            _FilePath = filePath;
            _FileName = fileName;
            _FileData = fileData;
            // The errors are copied into an ImmutableArray, so later changes to the caller's
            // collection do not reach this object.
            _ParseErrors = parseErrors.EmptyIfNullValrefen().ToImmutableArray();
            _Data = data;
        }

        #endregion

        #region Properties

        public string? FilePath => _FilePath;

        public string? FileName => _FileName;

        public string? FileData => _FileData;

        public ImmutableArray<string> ParseErrors
        {
            get
            {
                // A default ImmutableArray throws when Length is read. Deserialization does not
                // run the constructors, so this lazy swap to an empty array keeps HasParseErrors
                // and ThrowParseError working.
                if (_ParseErrors.IsDefault)
                {
                    _ParseErrors = ImmutableArray.Create<string>();
                }

                return _ParseErrors;
            }
        }

        public bool HasParseErrors => ParseErrors.Length > 0;

        /// <summary>
        /// Puts FileName first, then one error per line: name "a.ies" with errors "x" and "y" gives
        /// "a.ies", "x", "y" separated by Environment.NewLine.
        /// </summary>
        public string? ParseErrorsMessage => HasParseErrors ? string.Join(Environment.NewLine, new[] { FileName }.Concat(ParseErrors)) : null;

        public PhotometricData? Data => _Data;

        #endregion

        #region Methods

        public Kind GetKind()
        {
            // Mirrors the extension mapping in Parse, but the null-conditional means a null
            // FilePath, as set by the constructor without a path, reports LM63.
            switch (Path.GetExtension(FilePath)?.ToLowerInvariant())
            {
                case ".ies":
                    return PhotometricFile.Kind.LM63;

                case ".xml":
                    return PhotometricFile.Kind.TM33;

                case ".json":
                    throw new NotImplementedException();

                default:
                    return PhotometricFile.Kind.LM63;
            }
        }
        #endregion

        #region Other Methods

        public void ThrowParseError()
        {
            if (ParseErrors.Length > 0)
            {
                // Each Prepend goes in front of the previous one, so the message reads "Could not
                // parse photometric file.", then the FileName line, then the FilePath line, then
                // the errors. With no errors the method returns without throwing.
                throw new InvalidOperationException(string.Join(
                    Environment.NewLine,
                    ParseErrors
                    .Prepend("FilePath:  " + FilePath)
                    .Prepend("FileName:  " + FileName)
                    .Prepend("Could not parse photometric file.")));
            }
        }

        public override string? ToString()
        {
            // Returns null when there are no errors and FileName is null.
            return HasParseErrors ? ParseErrorsMessage : FileName;
        }

        #endregion

        /// <summary>
        /// The DataMember names fix the serialized element names, so renaming them breaks reading
        /// data written under the old names.
        /// </summary>
        [DataMember(Name = "FilePath")]
        private string? _FilePath;

        [DataMember(Name = "FileName")]
        private string? _FileName;

        [DataMember(Name = "FileData")]
        private string? _FileData;

        [DataMember(Name = "ParseErrors")]
        private ImmutableArray<string> _ParseErrors;

        [DataMember(Name = "PhotometricData")]
        private PhotometricData? _Data;
    }
}
