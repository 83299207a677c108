/*
 * Test1 only constructs a TransformNode and discards it.
 */
namespace Valrefen.Core
{
    public class Test
    {
        public void Test1()
        {
            var node = new TransformNode();
        }
    }
}
