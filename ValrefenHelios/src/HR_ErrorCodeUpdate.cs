namespace Valrefen.Helios
{
    public enum HR_ErrorCodeUpdate
    {
        None = -1,
        /// <summary>Input file was successfully converted</summary>
        ConvertedSuccessfully = 0,
        /// <summary>An attempt has been made to convert a file that does not exist.</summary>
        InputFileDoesNotExistError = 1,
        /// <summary>The input file could not be opened.</summary>
        InputFileOpenError = 2,
        /// <summary>The output file could not be opened</summary>
        OutputFileOpenError = 3,
        /// <summary>AN error occurred while trying to read the input file</summary>
        InputFileReadError = 4,
        /// <summary>AN error occurred while trying to write the output file.</summary>
        OutputFileWriteError = 5,
        /// <summary>Input file is already in converted format</summary>
        ConversionUnnecessary = 6,
        /// <summary>Input file is either pre-3.0 or not an environment file.</summary>
        UnrecognizedFileFormatError = 7
    }
}
