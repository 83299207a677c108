namespace Valrefen.Core;

/// <summary>
/// Holds fixed company strings; CompanyNameId is the form meant for registry key names.
/// </summary>
public static class Globals
{
    /// <summary>
    /// Company name
    /// </summary>
    public static string CompanyName => "Contoso Photometrics, Inc.";

    /// <summary>
    /// Company name for Registry Keys
    /// </summary>
    public static string CompanyNameId => "Contoso Photometrics";
}
