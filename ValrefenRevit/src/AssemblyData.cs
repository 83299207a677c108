/*
 * Reports the name, file location and version details of the assembly that holds this class,
 * caching only the Assembly object and reading attributes on each access.
 */
using System;
using System.IO;
using System.Reflection;

public static class AssemblyData
{
    private static Assembly? _Assembly;
    /// <summary>
    /// Resolved on first use and reused after that.
    /// </summary>
    public static Assembly Assembly => _Assembly ??= Assembly.GetExecutingAssembly();

    public static string Name => Assembly.GetName().Name!;

    public static string FileName => Path.GetFileName(Location);

    public static string Location => Path.GetFullPath(Assembly.Location);
    public static Version AssemblyVersion => Assembly.GetName().Version!;

    /// <summary>
    /// The attribute string is parsed into a Version, so a missing attribute or an unparsable
    /// string throws.
    /// </summary>
    public static Version FileVersion => new(Assembly.GetCustomAttribute<AssemblyFileVersionAttribute>()!.Version);

    public static string InformationalVersion => Assembly.GetCustomAttribute<AssemblyInformationalVersionAttribute>()!.InformationalVersion;

    public static string NameAndAssemblyVersion => $"{Name} {AssemblyVersion}";
    public static string NameAndFileVersion => $"{Name} {FileVersion}";
    public static string Title => Assembly.GetCustomAttribute<AssemblyTitleAttribute>()!.Title;

    public static string Product => Assembly.GetCustomAttribute<AssemblyProductAttribute>()!.Product;
}
