/*
 * Numbers error codes, with zero meaning no error and codes running without gaps from 1 to 10.
 */
namespace Valrefen.Helios
{
    public enum HR_ErrorCode
    {
        NoError = 0,
        OutOfMemoryError = 1,
        FileParseError = 2,
        FileOpenError = 3,
        FileReadError = 4,
        FileWriteError = 5,
        FileCloseError = 6,
        IllegalPolygon = 7,
        SaveEnvironmentError = 8,
        MissingOpenGLContext = 9,
        IllegalBillboard = 10

    }
}
