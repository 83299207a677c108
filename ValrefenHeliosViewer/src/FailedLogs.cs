/*
 * Empty class with a no-argument constructor and no state or behavior.
 */
namespace Valrefen.HeliosViewer
{
    public class FailedLogs
    {
        public FailedLogs()
        {
        }
    }
}
