using Valrefen.UI;
using System.Runtime.Versioning;

namespace Valrefen.Revit;

[SupportedOSPlatform("windows")]
public class ElumToolsHelpIdManager
{
    /// <summary>
    /// Gets 'the help id' for the given Locale. This currently mainly targets 'the German exceptions'.
    /// </summary>
    /// <param name="id">
    /// The original English help id.
    /// </param>
    public static ElumToolsHelpId GetCultureSpecificHelpId(ElumToolsHelpId id)
    {
        string? culture = Globals.GetCurrentSupportedCulture();
        // Only German gets a different result: it maps to None, so there is no help topic; every
        // other culture, including null, keeps the given id.
        if (culture != "deu")
        {
            return id;
        }

        return ElumToolsHelpId.None;
    }
}
