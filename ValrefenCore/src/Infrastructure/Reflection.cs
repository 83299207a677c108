using System.Reflection;

namespace Valrefen.Core;

public static class Reflection
{
    /// <summary>
    /// Reads a property by name, public or not, from the object's run-time type.
    /// </summary>
    public static TProperty PrivatePropertyGet<TObject, TProperty>(TObject obj, string propertyName)
    {
        var property = obj.GetType().GetProperty(propertyName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
        return (TProperty)property.GetValue(obj);
    }
}
