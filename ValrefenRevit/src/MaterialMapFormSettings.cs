namespace Valrefen.Revit;

/// <summary>
/// What the material map form keeps between sessions besides its position: whether category
/// overrides and the advanced properties are shown.
/// </summary>
public class MaterialMapFormSettings : Valrefen.Utilities.GeneralFormSettings
{
    public bool CategoryOverride { get; set; }

    public bool AdvancedProperties { get; set; }
}
