namespace Valrefen.Helios
{
    public enum HR_ErrorCodeConvert
    {
        NoError = 0,
        /// <summary>An attempt has been made to convert a file that does not exist.</summary>
        InputFileDoesNotExistError = 1,
        InputFileOpenError = 2,
        OutputFileOpenError = 3,
        InputFileReadError = 4,
        OutputFileWriteError = 5,
        /// <summary>No converter for 64/32-bit architectures.</summary>
        FileArchitectureError = 6,
        UnrecognizedFileFormatError = 7
    }
}
