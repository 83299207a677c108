using System.ComponentModel;
using System.Globalization;
using System.Resources;

namespace Valrefen.Core;

/// <summary>
/// A description read from Core's resources under the given key; the key itself where no such
/// string exists.
/// </summary>
[AttributeUsage(AttributeTargets.All)]
public class LocalizedDescriptionAttribute : DescriptionAttribute
{
    public LocalizedDescriptionAttribute(string resourceKey) : base(resourceKey) { }

    public override string Description => EnumResourceConverterModule.GetResourceString(DescriptionValue) ?? DescriptionValue;
}

/// <summary>
/// Shows a number as text in the invariant culture and reads it back from text.
/// </summary>
public class NumericStringTypeConverter : TypeConverter
{
    public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) => sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);

    public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
    {
        if (value is string text)
            return Convert.ChangeType(double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture), context?.PropertyDescriptor?.PropertyType ?? typeof(double), CultureInfo.InvariantCulture);
        return base.ConvertFrom(context, culture, value);
    }

    public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
    {
        if (destinationType == typeof(string) && value is IConvertible number)
            return number.ToString(CultureInfo.InvariantCulture);
        return base.ConvertTo(context, culture, value, destinationType);
    }
}

/// <summary>
/// Expands an object's properties in a property grid.
/// </summary>
public class SerializableExpandableObjectConverter : ExpandableObjectConverter
{
    /// <summary>
    /// No conversion to text, so serializers that honour type converters (Json.NET) write the
    /// object's members and read them back.
    /// </summary>
    public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        => destinationType != typeof(string) && base.CanConvertTo(context, destinationType);
}

/// <summary>
/// An enum converter that shows each member under the resource string named "EnumType_Member",
/// and falls back to the member name where no such string exists.
/// </summary>
public class EnumResourceConverter : EnumConverter
{
    private readonly ResourceManager _resourceManager;

    public EnumResourceConverter(Type type, ResourceManager resourceManager) : base(type)
    {
        _resourceManager = resourceManager;
    }

    private string GetDisplayName(object value, CultureInfo culture)
    {
        var name = Enum.GetName(EnumType, value);
        if (name is null) return value.ToString();
        return _resourceManager.GetString(EnumType.Name + "_" + name, culture) ?? name;
    }

    public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
    {
        if (destinationType == typeof(string) && value is not null && value.GetType() == EnumType) return GetDisplayName(value, culture);
        return base.ConvertTo(context, culture, value, destinationType);
    }

    public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
    {
        if (value is string text)
        {
            foreach (var member in Enum.GetValues(EnumType))
                if (GetDisplayName(member, culture) == text) return member;
        }
        return base.ConvertFrom(context, culture, value);
    }
}

/// <summary>
/// Binds the resource converter to Core's own resources.
/// </summary>
public class EnumLocalizationConverter : EnumResourceConverter
{
    public EnumLocalizationConverter(Type type) : base(type, Properties.Resources.ResourceManager) { }
}

/// <summary>
/// Resource strings for enum members, named "EnumType_Member". With LocalizeResources off the
/// neutral strings are used whatever the culture.
/// </summary>
public static class EnumResourceConverterModule
{
    public static ResourceManager ResourceManager { get; set; } = Properties.Resources.ResourceManager;

    public static CultureInfo Culture { get; set; }

    public static bool LocalizeResources { get; set; } = true;

    public static string ToResourceString(this Enum value)
    {
        var name = value.ToString();
        return GetResourceString(value.GetType().Name + "_" + name) ?? name;
    }

    internal static string GetResourceString(string key)
    {
        return ResourceManager?.GetString(key, LocalizeResources ? Culture : CultureInfo.InvariantCulture);
    }
}
