/*
 * Holds an error message with an optional code. The one-argument constructor leaves ErrorCode
 * null, and ToString then prints only the prefix and the message. ValrefenDexData.ErrorMessage
 * joins these strings line by line.
 */
namespace Valrefen.Core.ValrefenDex {
    public class ValrefenDexError {
        public ValrefenDexError(string errorMessage) : this(null, errorMessage) { }
        public ValrefenDexError(string? errorCode, string errorMessage) {
            ErrorCode = errorCode;
            ErrorMessage = errorMessage;
        }
        public string? ErrorCode { get; }
        public string ErrorMessage { get; }

        /// <summary>
        /// Example: code "E1" and message "bad" give "ValrefenDexError:    E1    bad".
        /// </summary>
        public override string ToString() {
            if (ErrorCode != null) {
                return "ValrefenDexError:    " + ErrorCode + "    " + ErrorMessage;
            }
            else
                return "ValrefenDexError:    " + ErrorMessage;
        }
    }
}
