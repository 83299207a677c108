/*
 * Static extension helpers for string parsing and trimming, null-tolerant sequence operations,
 * flag-enum bit arithmetic, unit abbreviations and classification, and small number, file and
 * process helpers. No class here keeps fields, so each method works only from its arguments, apart
 * from the calls that write a file, create a directory, start a process or write to Trace. Several
 * helpers build on each other: GetUniqueName drops nulls with WhereNotNullValrefen, and
 * SelectManyIgnoreNullsValrefen chains EmptyIfNullValrefen with it. Failures from writing a file
 * or starting a process are caught and passed to Log rather than thrown, while the daylight-metric
 * helpers delegate their units to Metric.
 */
using System.Collections.Immutable;
using System.Diagnostics;
using System.Globalization;
using System.Linq.Expressions;
using System.Reflection;
using System.Text;
using Valrefen.Core.CalcPoints;

namespace Valrefen.Core;

public static class StringExtensions
{
    public static bool IsNullOrEmpty(this string text) => string.IsNullOrEmpty(text);

    public static string EmptyIfNull(this string text) => text ?? string.Empty;

    public static string WithQuotes(this string text) => "\"" + text + "\"";

    /// <summary>
    /// "true"/"false" in any case, or a number that is not zero.
    /// </summary>
    public static bool ToBoolean(this string text)
    {
        // Trims only for the boolean test, since NumberStyles.Float already allows leading and
        // trailing white space. A null text fails both parses and gives false; "0.5" gives true,
        // while "0" and "abc" give false.
        if (bool.TryParse(text?.Trim(), out var result)) return result;
        return double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out var number) && number != 0;
    }

    /// <summary>
    /// Writes the text to the file, replacing it; false when the file can't be written.
    /// </summary>
    public static bool WriteToFile(this string text, string path)
    {
        // Any exception, such as a missing directory or a denied path, is caught, passed to Log
        // with the path, and turned into false.
        try
        {
            File.WriteAllText(path, text);
            return true;
        }
        catch (Exception ex)
        {
            ex.Log("WriteToFile: " + path);
            return false;
        }
    }

    public static T ParseEnumOrDefault<T>(this string text, T defaultValue) where T : struct, Enum
    {
        // Matches ignoring case and surrounding white space; a null text or an unknown name gives
        // defaultValue. Enum.TryParse also accepts numeric text, so "7" parses even where no
        // member has that value.
        return Enum.TryParse<T>(text?.Trim(), true, out var result) ? result : defaultValue;
    }

    public static string RemoveLeft(this string text, string left)
    {
        // StartsWith(string) compares by the current culture; a null text or prefix, or no match,
        // returns text unchanged, and an empty prefix matches and removes nothing.
        return text is not null && left is not null && text.StartsWith(left) ? text.Substring(left.Length) : text;
    }

    /// <summary>
    /// The first character that is neither white space nor a control character, as a string; empty
    /// when there is none.
    /// </summary>
    public static string FirstNonWhiteSpaceAndNonControlCharacter(this string text)
    {
        // A null text is read as empty. U+FEFF, the byte-order mark, is skipped as well, because
        // neither IsWhiteSpace nor IsControl reports it.
        foreach (var c in text ?? string.Empty)
            if (!char.IsWhiteSpace(c) && !char.IsControl(c) && c != '\uFEFF') return c.ToString();
        return string.Empty;
    }

    public static string RemoveRight(this string text, string right)
    {
        // An empty suffix is turned away up front; otherwise the match is culture-sensitive as in
        // RemoveLeft, and a miss returns text unchanged.
        return text is not null && !string.IsNullOrEmpty(right) && text.EndsWith(right) ? text.Substring(0, text.Length - right.Length) : text;
    }

    public static string TrimWhiteSpaceAndControlCharacters(this string text)
    {
        return text?.Trim().Trim(text.Where(char.IsControl).Distinct().ToArray()).Trim();
    }

    /// <summary>
    /// Accented letters lose their accents; other characters outside ASCII are dropped.
    /// </summary>
    public static string ToAscii(this string text)
    {
        if (text is null) return null;
        // FormD splits an accented letter into its base letter and combining marks, and the filter
        // keeps only code units below 128, so "é" becomes "e" while "ß" or "€" vanish.
        return new string(text.Normalize(NormalizationForm.FormD).Where(c => c < 128).ToArray());
    }

    /// <summary>
    /// The words in lines of at most the width; a longer word stands on its own line.
    /// </summary>
    public static IEnumerable<string> Wrap(this string text, int width)
    {
        var line = new StringBuilder();
        foreach (var word in (text ?? string.Empty).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
        {
            // A line breaks only when it already holds a word and a space plus the next word would
            // pass width. With width 10, "the quick brown fox" gives "the quick" (3+1+5 = 9), then
            // "brown fox". Only spaces split words, so tabs and line breaks stay inside them.
            if (line.Length > 0 && line.Length + 1 + word.Length > width)
            {
                yield return line.ToString();
                line.Clear();
            }
            if (line.Length > 0) line.Append(' ');
            line.Append(word);
        }
        // Emits the last line; a null or blank text yields no lines at all.
        if (line.Length > 0) yield return line.ToString();
    }

    /// <summary>
    /// Numbering starts at 2 with a space, so a taken "Room" becomes "Room 2".
    /// </summary>
    public static string GetUniqueName(this string name, IEnumerable<string> existingNames) => name.GetUniqueName(existingNames, 2, " ");

    /// <summary>
    /// The name itself when it is free, else the name with the first free number from start.
    /// </summary>
    public static string GetUniqueName(this string name, IEnumerable<string> existingNames, int start, string separator)
    {
        // existingNames itself must not be null; its null entries are dropped. The set uses the
        // default string comparer, so the check is case-sensitive.
        var taken = new HashSet<string>(existingNames.WhereNotNullValrefen());
        if (!taken.Contains(name)) return name;
        // The loop has no upper bound and ends at the first free candidate: with "A", "A 2" and "A
        // 3" taken, start 2 and separator " " give "A 4".
        for (var i = start; ; i++)
            if (!taken.Contains(name + separator + i)) return name + separator + i;
    }

    public static void Log(this string message)
    {
        // Writes through Trace, so the message reaches whatever trace listeners are configured.
        Trace.WriteLine(message);
    }
}

public static class EnumerableExtensions
{
    public static IEnumerable<T> EmptyIfNullValrefen<T>(this IEnumerable<T> items) => items ?? Enumerable.Empty<T>();

    /// <summary>
    /// A default ImmutableArray has no backing array and throws when enumerated, so these overloads
    /// test IsDefault where the others test null.
    /// </summary>
    public static IEnumerable<T> EmptyIfNullValrefen<T>(this ImmutableArray<T> items) => items.IsDefault ? Enumerable.Empty<T>() : items;

    /// <summary>
    /// Any() starts enumerating, so a lazy source runs again when the caller enumerates it
    /// afterwards.
    /// </summary>
    public static bool IsNullOrEmptyValrefen<T>(this IEnumerable<T> items) => items is null || !items.Any();

    public static bool IsNullOrEmptyValrefen<T>(this ImmutableArray<T> items) => items.IsDefaultOrEmpty;

    public static IEnumerable<T> WhereNotNullValrefen<T>(this IEnumerable<T> items) => items.Where(item => item is not null);

    public static void ForEachValrefen<T>(this IEnumerable<T> items, Action<T> action)
    {
        foreach (var item in items) action(item);
    }

    public static void ForEachValrefen<T>(this IEnumerable<T> items, Action<T, int> action)
    {
        // The index counts from 0 in the order items arrive, matching their position in the
        // sequence.
        var index = 0;
        foreach (var item in items) action(item, index++);
    }

    public static IEnumerable<TResult> SelectManyIgnoreNullsValrefen<T, TResult>(this IEnumerable<T> items, Func<T, IEnumerable<TResult>> selector)
    {
        // Both the source and each selector result may be null: null items are skipped before the
        // selector is called, and a null result adds nothing.
        return items.EmptyIfNullValrefen().WhereNotNullValrefen().SelectMany(item => selector(item).EmptyIfNullValrefen());
    }

    /// <summary>
    /// A null from the predicate counts as false, so only items it answers true for are kept.
    /// </summary>
    public static IEnumerable<T> WhereNullable<T>(this IEnumerable<T> items, Func<T, bool?> predicate) => items.Where(item => predicate(item) == true);

    /// <summary>
    /// Consecutive parts of at most the size; 2,500 items in parts of 1,000 give 1,000, 1,000 and 500.
    /// </summary>
    public static IEnumerable<List<T>> SplitValrefen<T>(this IEnumerable<T> items, int size)
    {
        // Runs only when the first part is requested, then buffers the whole source so GetRange
        // can copy each slice. The index advances by size, so size must be above zero.
        var list = items.ToList();
        for (var i = 0; i < list.Count; i += size)
            yield return list.GetRange(i, Math.Min(size, list.Count - i));
    }

    /// <summary>
    /// A null sequence gives null rather than an empty one, unlike the EmptyIfNull helpers; this
    /// holds for the LineString3 overload as well.
    /// </summary>
    public static IEnumerable<Region3> TransformValrefen(this IEnumerable<Region3> regions, Transform3 transform) => regions?.Select(r => r.Transform(transform));

    public static IEnumerable<LineString3> TransformValrefen(this IEnumerable<LineString3> lines, Transform3 transform) => lines?.Select(l => l.Transform(transform));

    public static void AddValrefen<T>(this List<T> list, IEnumerable<T> items) => list.AddRange(items);

    public static TValue GetValueOrDefaultValrefen<TKey, TValue>(this IReadOnlyDictionary<TKey, TValue> dictionary, TKey key) => dictionary.GetValueOrDefaultValrefen(key, default);

    public static TValue GetValueOrDefaultValrefen<TKey, TValue>(this IReadOnlyDictionary<TKey, TValue> dictionary, TKey key, TValue defaultValue)
    {
        // A null dictionary or a null key gives defaultValue instead of throwing, since
        // Dictionary's TryGetValue throws on a null key.
        return dictionary is not null && key is not null && dictionary.TryGetValue(key, out var value) ? value : defaultValue;
    }

    /// <summary>
    /// The cast routes to the IReadOnlyDictionary overload; called on the Dictionary itself,
    /// overload resolution would pick this same method again and recurse.
    /// </summary>
    public static TValue GetValueOrDefaultValrefen<TKey, TValue>(this Dictionary<TKey, TValue> dictionary, TKey key) => ((IReadOnlyDictionary<TKey, TValue>)dictionary).GetValueOrDefaultValrefen(key, default);

    public static TValue GetValueOrDefaultValrefen<TKey, TValue>(this Dictionary<TKey, TValue> dictionary, TKey key, TValue defaultValue) => ((IReadOnlyDictionary<TKey, TValue>)dictionary).GetValueOrDefaultValrefen(key, defaultValue);

    /// <summary>
    /// The one item, or the default when there are none or several.
    /// </summary>
    public static T SingleOrDefaultIfMultiple<T>(this IEnumerable<T> items)
    {
        // Take(2) stops after a second item, so even an endless sequence is read at most two items
        // deep. A single item equal to default cannot be told apart from none or several.
        var found = items.Take(2).ToList();
        return found.Count == 1 ? found[0] : default;
    }

    /// <summary>
    /// The predicate filters first, so the source may hold many items as long as exactly one
    /// matches.
    /// </summary>
    public static T SingleOrDefaultIfMultiple<T>(this IEnumerable<T> items, Func<T, bool> predicate) => items.Where(predicate).SingleOrDefaultIfMultiple();

    /// <summary>
    /// Indices are positions in the whole sequence, counted before filtering.
    /// </summary>
    public static IEnumerable<int> IndicesWhere<T>(this IEnumerable<T> items, Func<T, bool> predicate) => items.Select((item, i) => (item, i)).Where(x => predicate(x.item)).Select(x => x.i);

    /// <summary>
    /// The items at the indices, in their order; an index past the end is skipped.
    /// </summary>
    public static IEnumerable<T> TakeIndices<T>(this IEnumerable<T> items, IEnumerable<int> indices)
    {
        // A list is used as it is; any other sequence is buffered once, at the call, so indices
        // can be looked up directly. Negative indices are skipped too, and a repeated index gives
        // its item again.
        var list = items as IReadOnlyList<T> ?? items.ToList();
        return indices.Where(i => i >= 0 && i < list.Count).Select(i => list[i]);
    }

    /// <summary>
    /// Wraps both ways: with 5 items, index 7 gives item 2, and index -1 gives item 4, because %
    /// keeps the sign of the dividend and adding Length first makes it non-negative. An empty or
    /// default array throws.
    /// </summary>
    public static T CircularItem<T>(this ImmutableArray<T> items, int index) => items[((index % items.Length) + items.Length) % items.Length];

    public static T[][] ToJaggedArray<T>(this IEnumerable<IEnumerable<T>> items) => items.Select(row => row.ToArray()).ToArray();

    public static IEnumerable<TResult> ZipValrefen<T1, T2, T3, TResult>(this IEnumerable<T1> first, IEnumerable<T2> second, IEnumerable<T3> third, Func<T1, T2, T3, TResult> selector)
    {
        // Stops at the end of the shortest of the three sequences, as Zip does.
        return first.Zip(second, (a, b) => (a, b)).Zip(third, (ab, c) => selector(ab.a, ab.b, c));
    }

    public static (List<T1>, List<T2>) UnzipValrefen<T1, T2>(this IEnumerable<(T1, T2)> items)
    {
        // The source is read once into a list and both lists are projected from it, so they share
        // length and order.
        var list = items.ToList();
        return (list.Select(x => x.Item1).ToList(), list.Select(x => x.Item2).ToList());
    }

    public static IEnumerable<Vector3> Transform(this IEnumerable<Vector3> points, Transform3 transform) => points.Select(p => p.Transform(transform));

    /// <summary>
    /// A default array is returned as it is, since enumerating it would throw.
    /// </summary>
    public static ImmutableArray<Vector3> Transform(this ImmutableArray<Vector3> points, Transform3 transform) => points.IsDefault ? points : points.Select(p => p.Transform(transform)).ToImmutableArray();
}

public static class EnumExtensions
{
    /// <summary>
    /// The defined one-bit members that the value holds.
    /// </summary>
    public static IEnumerable<T> GetEnumFlags<T>(this T value) where T : struct, Enum
    {
        var bits = Convert.ToUInt64(value);
        // Distinct drops aliases sharing a value, and bit & (bit - 1) == 0 keeps only single-bit
        // members. With members 1, 2, 4 and 6, value 6 returns 2 and 4 but not the composite 6.
        return Enum.GetValues(typeof(T)).Cast<T>().Distinct().Where(flag =>
        {
            var bit = Convert.ToUInt64(flag);
            return bit != 0 && (bit & (bit - 1)) == 0 && (bits & bit) == bit;
        });
    }

    public static T SetEnumFlag<T>(this T value, T flag, bool bIsOn = true) where T : struct, Enum
    {
        var bits = Convert.ToUInt64(value);
        var flagBits = Convert.ToUInt64(flag);
        // Works on a 64-bit mask: clearing flag 4 from value 5 gives 1, and clearing a composite
        // flag clears every one of its bits.
        return (T)Enum.ToObject(typeof(T), bIsOn ? bits | flagBits : bits & ~flagBits);
    }

    public static T SetEnumFlags<T>(this IEnumerable<T> flags) where T : struct, Enum
    {
        // Starts from 0, so an empty sequence gives the enum's zero value.
        return (T)Enum.ToObject(typeof(T), flags.Aggregate(0UL, (bits, flag) => bits | Convert.ToUInt64(flag)));
    }
}

public static class UnitsExtensions
{
    /// <summary>
    /// The rounded-to-tens units share their base unit's symbol, and Fraction and every unlisted
    /// member give an empty string.
    /// </summary>
    public static string Abbreviation(this Units units) => units switch
    {
        Units.Fraction => "",
        Units.Percent => "%",
        Units.Miles => "mi",
        Units.Feet => "ft",
        Units.Inches => "in",
        Units.Kilometers => "km",
        Units.Meters => "m",
        Units.Centimeters => "cm",
        Units.Millimeters => "mm",
        Units.Degrees => "°",
        Units.Radians => "rad",
        Units.Watts => "W",
        Units.Candela => "cd",
        Units.Lumens => "lm",
        Units.WattsPerSquareFoot => "W/ft²",
        Units.WattsPerSquareMeter => "W/m²",
        Units.CandelaPerSquareFoot => "cd/ft²",
        Units.CandelaPerSquareMeter => "cd/m²",
        Units.LumensPerSquareFoot => "lm/ft²",
        Units.LumensPerSquareMeter => "lm/m²",
        Units.Footcandles or Units.Footcandles10 => "fc",
        Units.Lux or Units.Lux10 => "lx",
        Units.FootcandleHours or Units.FootcandleHours10 => "fc·h",
        Units.LuxHours or Units.LuxHours10 => "lx·h",
        Units.KiloFootcandleHours or Units.KiloFootcandleHours10 => "kfc·h",
        Units.KiloLuxHours or Units.KiloLuxHours10 => "klx·h",
        Units.MicroMolesPerSecondPerSquareFoot => "µmol/s/ft²",
        Units.MicroMolesPerSecondPerSquareMeter => "µmol/s/m²",
        Units.Pixels => "px",
        Units.Bytes => "B",
        Units.Kilobytes => "KB",
        Units.Megabytes => "MB",
        Units.Gigabytes => "GB",
        Units.Terabytes => "TB",
        Units.Petabytes => "PB",
        Units.Exabytes => "EB",
        Units.Zettabytes => "ZB",
        Units.Yottabytes => "YB",
        Units.Fahrenheit => "°F",
        Units.Celsius => "°C",
        Units.Kelvin => "K",
        Units.Years => "yr",
        Units.Months => "mo",
        Units.Weeks => "wk",
        Units.Days => "d",
        Units.Hours => "h",
        Units.Minutes => "min",
        Units.Seconds => "s",
        Units.Milliseconds => "ms",
        Units.FramesPerSecond => "fps",
        _ => ""
    };

    /// <summary>
    /// The illuminance and exposure units whose values are rounded to tens; other units as they are.
    /// </summary>
    public static Units ToRoundedIlluminanceUnits(this Units units) => units switch
    {
        Units.Footcandles => Units.Footcandles10,
        Units.Lux => Units.Lux10,
        Units.FootcandleHours => Units.FootcandleHours10,
        Units.LuxHours => Units.LuxHours10,
        Units.KiloFootcandleHours => Units.KiloFootcandleHours10,
        Units.KiloLuxHours => Units.KiloLuxHours10,
        _ => units
    };

    /// <summary>
    /// Undoes ToRoundedIlluminanceUnits: each tens unit maps back to its base unit, and every other
    /// unit passes through.
    /// </summary>
    public static Units ToUnroundedIlluminanceUnits(this Units units) => units switch
    {
        Units.Footcandles10 => Units.Footcandles,
        Units.Lux10 => Units.Lux,
        Units.FootcandleHours10 => Units.FootcandleHours,
        Units.LuxHours10 => Units.LuxHours,
        Units.KiloFootcandleHours10 => Units.KiloFootcandleHours,
        Units.KiloLuxHours10 => Units.KiloLuxHours,
        _ => units
    };

    /// <summary>
    /// Only the imperial and metric units are listed; every other member except None, such as
    /// Percent, Degrees, Watts or Bytes, falls to Noncustomary. Kelvin counts as metric.
    /// </summary>
    public static UnitsSystem UnitsSystem(this Units units) => units switch
    {
        Units.None => Core.UnitsSystem.None,
        Units.Miles or Units.Feet or Units.Inches or Units.WattsPerSquareFoot or Units.CandelaPerSquareFoot or Units.LumensPerSquareFoot
            or Units.Footcandles or Units.Footcandles10 or Units.FootcandleHours or Units.FootcandleHours10 or Units.KiloFootcandleHours
            or Units.KiloFootcandleHours10 or Units.MicroMolesPerSecondPerSquareFoot or Units.Fahrenheit => Core.UnitsSystem.Imperial,
        Units.Kilometers or Units.Meters or Units.Centimeters or Units.Millimeters or Units.WattsPerSquareMeter or Units.CandelaPerSquareMeter
            or Units.LumensPerSquareMeter or Units.Lux or Units.Lux10 or Units.LuxHours or Units.LuxHours10 or Units.KiloLuxHours
            or Units.KiloLuxHours10 or Units.MicroMolesPerSecondPerSquareMeter or Units.Celsius or Units.Kelvin => Core.UnitsSystem.Metric,
        _ => Core.UnitsSystem.Noncustomary
    };

    /// <summary>
    /// An unmatched value gives Metric.None; the two unit helpers below take their units from the
    /// Metric this returns.
    /// </summary>
    public static Metric ToMetric(this DaylightMetric metric) => metric switch
    {
        DaylightMetric.Illuminance => Metric.Illuminance,
        DaylightMetric.AverageIlluminance => Metric.AverageDaylightIlluminance,
        DaylightMetric.MinimumIlluminance => Metric.MinimumDaylightIlluminance,
        DaylightMetric.MaximumIlluminance => Metric.MaximumDaylightIlluminance,
        DaylightMetric.BasicDaylightAutonomy => Metric.BasicDaylightAutonomy,
        DaylightMetric.ContinuousDaylightAutonomy => Metric.ContinuousDaylightAutonomy,
        DaylightMetric.MinimumDaylightAutonomy => Metric.MinimumDaylightAutonomy,
        DaylightMetric.MaximumDaylightAutonomy => Metric.MaximumDaylightAutonomy,
        DaylightMetric.UsefulDaylightAutonomySupplementary => Metric.UsefulDaylightAutonomySupplementary,
        DaylightMetric.UsefulDaylightAutonomy => Metric.UsefulDaylightAutonomy,
        DaylightMetric.UsefulDaylightAutonomyExcessive => Metric.UsefulDaylightAutonomyExcessive,
        DaylightMetric.AnnualSunlightExposure => Metric.AnnualSunlightExposure,
        DaylightMetric.AnnualDaylightExposure => Metric.AnnualDaylightExposure,
        _ => Metric.None
    };

    public static Units ValueUnits(this DaylightMetric metric) => metric.ToMetric().ValueUnits();

    public static Units DisplayUnits(this DaylightMetric metric, Units illuminanceUnits) => metric.ToMetric().DisplayUnits(illuminanceUnits);
}

public static class NumberExtensions
{
    public static bool IsEven(this int value) => value % 2 == 0;

    /// <summary>
    /// For a negative odd number % gives -1, which is not 0, so IsOdd still holds.
    /// </summary>
    public static bool IsOdd(this int value) => !value.IsEven();

    public static bool ToBoolean(this int value) => value != 0;

    public static int ToInteger(this bool value) => value ? 1 : 0;

    /// <summary>
    /// Convert.ToInt32 rounds halves to even, so 2.5 gives 2 and 3.5 gives 4, unlike Round below,
    /// which rounds halves away from zero; values outside the int range throw.
    /// </summary>
    public static int ToInt(this double value) => Convert.ToInt32(value);

    public static double Round(this double value) => Math.Round(value, MidpointRounding.AwayFromZero);

    public static double Round(this double value, DisplayPrecisionMode mode) => value.Round(mode, 2);

    public static DirectoryInfo Acquire(this DirectoryInfo directory)
    {
        // Create does nothing when the directory exists already; Refresh reloads the cached state
        // such as Exists, so the returned object matches the disk.
        directory.Create();
        directory.Refresh();
        return directory;
    }
}

public static class MiscellaneousExtensions
{
    /// <summary>
    /// Expects a lambda whose body is a plain member access, such as x =&gt; x.Name; any other
    /// body, including a conversion wrapped around a member, makes the cast throw
    /// InvalidCastException.
    /// </summary>
    public static MemberInfo GetMemberInfoValrefen<T, TProperty>(Expression<Func<T, TProperty>> expression) => ((MemberExpression)expression.Body).Member;

    public static void OpenWithTextEditor(string filePath)
    {
        try
        {
            // UseShellExecute hands the path to the operating system's file association, so the
            // file opens in the program registered for its type.
            Process.Start(new ProcessStartInfo(filePath) { UseShellExecute = true });
        }
        catch (Exception e)
        {
            // Failures, such as a path with no associated program, are caught and passed to Log
            // with the path rather than thrown.
            e.Log("Could not open:  " + filePath);
        }
    }
}
