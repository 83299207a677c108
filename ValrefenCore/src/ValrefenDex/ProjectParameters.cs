/*
 * Holds three integer project settings: environment units, entity units and transfer type.
 */
namespace Valrefen.Core.ValrefenDex {
    public class ProjectParameters {
        public int EnvironmentUnits { get; set; }
        public int EntityUnits { get; set; }
        public int TransferType { get; set; }
    }
}
