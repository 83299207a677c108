using System;
using System.Drawing;

namespace Valrefen.Revit;

public static class EnumerationExtensions
{
    /// <summary>
    /// Gets the resource key of the given enum.
    /// </summary>
    public static string ResourceKey(this Enum enumeration)
    {
        // The key is the enum's type name and value name joined by an underscore, e.g. an enum
        // Mode with value Fast gives "Mode_Fast".
        return string.Format("{0}_{1}", enumeration.GetType().Name, enumeration.ToString());
    }

    /// <summary>
    /// Gets the description for the given enum from the resources.
    /// </summary>
    public static string ResourceDescription(this Enum enumeration)
    {
        string? s = My.Resources.Enumerations.ResourceManager.GetString(enumeration.ResourceKey());
        // A missing resource falls back to the value name, so the result is never null.
        return s ?? enumeration.ToString();
    }

    /// <summary>
    /// Gets the image for the given enum from the resources.
    /// </summary>
    public static Image? ResourceImage(this Enum enumeration)
    {
        // Returns null when no image is stored under the key.
        Image? img = (Image?)My.Resources.Images.ResourceManager.GetObject(enumeration.ResourceKey());
        return img;
    }
}
