/*
 * Holds horizontal and vertical beam spread values as doubles.
 */
namespace Valrefen.Core.ValrefenDex {
    public class BeamSpread {
        public double Horizontal { get; set; }
        public double Vertical { get; set; }
    }
}
