using System.Collections;
using System.Reflection;

namespace Valrefen.Core;

/// <summary>
/// Compares two objects by Equals, and two sequences item by item, so arrays and immutable arrays
/// held in fields compare by content. A default immutable array counts as null.
/// </summary>
public class MemberwiseSingleObjectComparer : IEqualityComparer<object>
{
    public new bool Equals(object x, object y)
    {
        x = NullIfDefault(x);
        y = NullIfDefault(y);
        if (ReferenceEquals(x, y)) return true;
        if (x is null || y is null) return false;
        if (x is string || y is string || x is not IEnumerable a || y is not IEnumerable b) return x.Equals(y);

        var ea = a.GetEnumerator();
        var eb = b.GetEnumerator();
        while (true)
        {
            var hasA = ea.MoveNext();
            if (hasA != eb.MoveNext()) return false;
            if (!hasA) return true;
            if (!Equals(ea.Current, eb.Current)) return false;
        }
    }

    public int GetHashCode(object obj)
    {
        obj = NullIfDefault(obj);
        if (obj is null) return 0;
        if (obj is string || obj is not IEnumerable items) return obj.GetHashCode();
        var hash = 17;
        foreach (var item in items) hash = hash * 31 + GetHashCode(item);
        return hash;
    }

    private static object NullIfDefault(object value)
    {
        if (value is null || !value.GetType().IsValueType) return value;
        var isDefault = value.GetType().GetProperty("IsDefault", BindingFlags.Public | BindingFlags.Instance);
        return isDefault?.PropertyType == typeof(bool) && (bool)isDefault.GetValue(value) ? null : value;
    }
}
