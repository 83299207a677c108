/*
 * Chooses three-axis or four-axis rotation, with three-axis as zero.
 */
namespace Valrefen.Helios
{
    public enum RotationMode
    {
        ThreeAxis = 0,
        FourAxis = 1
    }
}
