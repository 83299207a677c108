/*
 * Extension methods that pass any exception to ValrefenException.Log. The overloads with args
 * format the message with string.Format first, and those without a mode use ExceptionMode.All
 * through the static two-argument Log.
 */
namespace Valrefen.Core
{
    public static class ExceptionExtensions
    {
        public static void Log(this System.Exception ex, string message)
        {
            Valrefen.Core.ValrefenException.Log(ex, message);
        }

        public static void Log(this System.Exception ex, string message, params object[] args)
        {
            // string.Format throws FormatException when the message references an argument index
            // that args lacks, and it does so before any outlet is tried.
            Log(ex, string.Format(message, args));
        }

        public static void Log(this System.Exception ex, ExceptionMode mode, string message)
        {
            Valrefen.Core.ValrefenException.Log(ex, message, mode);
        }

        public static void Log(this System.Exception ex, ExceptionMode mode, string message, params object[] args)
        {
            Log(ex, mode, string.Format(message, args));
        }
    }
}
