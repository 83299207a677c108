/*
 * Holds three integer ratings B, U and G, each defaulting to zero.
 */
namespace Valrefen.Core.ValrefenDex {
    public class BugRating {
        public int B { get; set; }
        public int U { get; set; }
        public int G { get; set; }

    }
}
