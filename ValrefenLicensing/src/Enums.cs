namespace Valrefen.Licensing;

/// <summary>
/// The products that hold a licence of their own.
/// </summary>
public enum LicensedProduct
{
    ElumTools,
    ElamentsSoftware2D,
    AnnualDaylight,
    HeliosBatchCalc
}

/// <summary>
/// How a licence is renewed; the licence server decides from it when a renewal is due.
/// </summary>
public enum RenewalMode
{
    AsNeeded,
    AnyFuture,
    ProcessOrMachine
}

/// <summary>
/// The updates the licence server offers for the running version.
/// </summary>
[Flags]
public enum UpdateType
{
    None = 0,
    MajorUpdate = 1,
    MinorPatch = 2
}
