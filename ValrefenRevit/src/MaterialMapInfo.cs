using Autodesk.Revit.DB;
using System.Runtime.Serialization;
using System.Runtime.Versioning;
using Valrefen.Core;
using Valrefen.Helios;
using Color = Autodesk.Revit.DB.Color;
using Material = Autodesk.Revit.DB.Material;

namespace Valrefen.Revit;

/// <summary>
/// One row of a material or category map: the lighting properties of a Revit material (keyed by
/// its name) or of a category override (keyed by the category id), with the Revit colour and
/// transparency it was last synchronised with.
/// </summary>
[SupportedOSPlatform("windows")]
[DataContract(Namespace = "")]
public class MaterialMapInfo
{
    public MaterialMapInfo(Material material)
    {
        MaterialId = material.Id.Value.ToString();
        UpdateProperties(this, material);
        // A new row takes its lighting colour from the Revit material.
        ReflectanceColor = new Color4(GraphicsColor.R, GraphicsColor.G, GraphicsColor.B, 1 - GraphicsTransparency);
        if (GraphicsTransparency > 0) SurfaceType = SurfaceType.Transparent;
    }

    public MaterialMapInfo(Category category) : this(category.Name, category.Id.Value.ToString())
    {
        Category = category;
        CategoryType = category.ElumToolsCategoryType(true);
    }

    public MaterialMapInfo(string name, string id)
    {
        MaterialName = name;
        MaterialId = id;
    }

    [DataMember] public string MaterialName { get; set; }
    /// <summary>
    /// The material's element id, or for category rows the category id (custom rows: their GUID).
    /// </summary>
    [DataMember] public string MaterialId { get; set; }
    [DataMember] public string DocumentName { get; set; }
    [DataMember] public CategoryType CategoryType { get; set; }
    [DataMember] public bool CategoryOverride { get; set; }
    [DataMember] public MaterialLinkBehavior LinkBehavior { get; set; } = MaterialLinkBehavior.Unidirectional;
    [DataMember] public SurfaceType SurfaceType { get; set; } = SurfaceType.Opaque;
    [DataMember] public SurfaceDaylightType SurfaceDaylightType { get; set; }
    /// <summary>
    /// Holds the reflectance (its colour) and the transmittance (its transparency).
    /// </summary>
    [DataMember] public Color4 ReflectanceColor { get; set; } = new Color4(0.5, 0.5, 0.5, 1);
    [DataMember] public Helios.MeshLevelModifier MeshLevel { get; set; }
    [DataMember] public double ColorBleed { get; set; } = 1;
    [DataMember] public double Luminance { get; set; }
    [DataMember] public Color4 LuminanceColor { get; set; } = new Color4(1, 1, 1, 1);
    [DataMember] public bool LuminaireLuminous { get; set; }
    [DataMember] public double Specularity { get; set; }
    [DataMember] public double Glossiness { get; set; }
    [DataMember] public Color4 GraphicsColor { get; set; } = new Color4(0.5, 0.5, 0.5, 1);
    [DataMember] public double GraphicsTransparency { get; set; }

    public string LocalName => MaterialName;
    public bool InUse { get; set; }
    public bool ResidesOnUserSelectedElement { get; set; }
    public Material Material { get; set; }
    public Category Category { get; set; }

    public double Reflectance
    {
        get => ReflectanceColor.Reflectance;
        set => ReflectanceColor = ReflectanceColor.WithReflectance(value);
    }

    public double Transmittance
    {
        get => ReflectanceColor.Transmittance;
        set => ReflectanceColor = ReflectanceColor.WithTransmittance(value);
    }

    public bool IsTransmissive() => SurfaceType is SurfaceType.Transparent or SurfaceType.Translucent;

    /// <summary>
    /// The map row takes the Revit material's name, colour and transparency; a linked row also
    /// takes them as its reflectance colour and transmittance.
    /// </summary>
    public static void UpdateProperties(MaterialMapInfo map, Material material)
    {
        map.Material = material;
        map.MaterialName = material.Name;
        map.DocumentName = material.Document?.Title;
        map.GraphicsColor = new Color4(material.Color.Red / 255d, material.Color.Green / 255d, material.Color.Blue / 255d, 1);
        map.GraphicsTransparency = material.Transparency / 100d;
        if (map.LinkBehavior != MaterialLinkBehavior.None)
        {
            map.ReflectanceColor = new Color4(map.GraphicsColor.R, map.GraphicsColor.G, map.GraphicsColor.B, 1 - map.GraphicsTransparency);
        }
    }

    /// <summary>
    /// The Revit material takes the row's reflectance colour and transmittance.
    /// </summary>
    public static void UpdateProperties(Material material, MaterialMapInfo map)
    {
        var c = map.ReflectanceColor;
        material.Color = new Color(c.ByteR, c.ByteG, c.ByteB);
        material.Transparency = (int)Math.Round(map.Transmittance * 100);
        UpdateProperties(map, material);
    }

    /// <summary>
    /// True when the row still holds the material's current colour and transparency.
    /// </summary>
    public static bool SameRevitProperties(MaterialMapInfo map, Material material) =>
        map.MaterialName == material.Name
        && map.GraphicsColor.ByteR == material.Color.Red && map.GraphicsColor.ByteG == material.Color.Green && map.GraphicsColor.ByteB == material.Color.Blue
        && (int)Math.Round(map.GraphicsTransparency * 100) == material.Transparency;

    /// <summary>
    /// True when two rows would light a surface differently.
    /// </summary>
    public static bool MaterialsAreUnequal(MaterialMapInfo a, MaterialMapInfo b) =>
        a.SurfaceType != b.SurfaceType || a.SurfaceDaylightType != b.SurfaceDaylightType || a.ReflectanceColor != b.ReflectanceColor
        || a.MeshLevel != b.MeshLevel || a.ColorBleed != b.ColorBleed || a.Luminance != b.Luminance || a.LuminanceColor != b.LuminanceColor
        || a.LuminaireLuminous != b.LuminaireLuminous || a.Specularity != b.Specularity || a.Glossiness != b.Glossiness;
}
