namespace Valrefen.Helios
{
    //   For all tasks:
    //      Reserve intervals for all possible tasks, such as radiosity interreflected
    //      components for daylight transition tasks and interior tasks, LAR for
    //      interior exposure, required. This will let us combine all of the task types
    //      into a unified progress message handler, even if we do handle radiosity and
    //      daylight transition with two different interior DLLs.
    //
    //  For radiosity tasks:
    //      Environment loading:        1-3
    //      Calculation points loading: 4-5
    //      Radiosity calculation:      6-99
    //
    //  For daylight tasks:
    //      Environment loading:        1-3
    //      Calculation points loading: 4-5
    //      Radiosity calculation:      6-99
    //
    //  For layout assistant tasks:
    //      Environment loading:        1-3
    //      Calculation points loading: 4-5
    //      Radiosity calculation:      6-99
    //
    public enum CalculationProgressState
    {
        // General
        NotStarted = -2,
        WaitingForUserInteraction = -1,
        None = 0,

        // Environment Loading
        EnvironmentUpgrading = 1,
        EnvironmentLoading = 2,
        EnvironmentLoaded = 3,

        // Calculation Point Loading
        CalcPointsLoading = 4,
        CalcPointsLoaded = 5,

        // Calculation
        InitializingCalculation = 6,

        // Radiosity
        DirectSunlight = 10,
        DirectElectric = 20,
        DirectSkylight = 30,
        RadiosityExterior = 40,
        DaylightTransition = 50,
        RadiosityElectric = 60,
        RadiosityInterior = 65,
        CalcPointsCalculating = 87,
        CalcPointsUpdating = 97,
        CalcPointSaving = 98,
        CalcPointSaved = 99,
        Complete = 100
    }
}
