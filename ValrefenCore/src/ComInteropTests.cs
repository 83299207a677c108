using System.Runtime.InteropServices;

namespace Valrefen.Core
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class ComInteropTests
    {
        public float[,] TestFunctionReturnArray2D()
        {
            return new float[,] {
                { 1,2,3 },
                { 4,5,6 }
            };
        }

        public void TestByValReturnArray2D(float[,] values)
        {
            // Only the local parameter is reassigned, so the caller's array reference is
            // unchanged.
            values = new float[,] {
                { 1,2,3 },
                { 4,5,6 }
            };
        }

        public void TestByRefReturnArray2D(ref float[,] values)
        {
            // ref lets the new array replace the caller's variable.
            values = new float[,] {
                { 1,2,3 },
                { 4,5,6 }
            };
        }
    }
}
