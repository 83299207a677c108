/*
 * Names the kind of calculation task; zero means no task.
 */
namespace Valrefen.Helios
{
    public enum CalculationTaskMode
    {
        None = 0,
        Radiosity = 1,
        LayoutAssistant = 2,
        AnnualDaylight = 3
    }
}
