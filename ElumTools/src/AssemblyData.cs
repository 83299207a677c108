using System;
using System.IO;
using System.Reflection;
using System.Runtime.Versioning;

public static class AssemblyData
{
    /// <summary>
    /// Cached on the first read of Assembly, so later reads reuse the same Assembly object.
    /// </summary>
    static Assembly _Assembly;
    public static Assembly Assembly
    {
        get
        {
            if (_Assembly == null)
            {
                // GetExecutingAssembly returns the assembly containing this class, so every
                // property describes the assembly this code is compiled into.
                _Assembly = Assembly.GetExecutingAssembly();
            }
            return _Assembly;
        }
    }
    public static string Name => Assembly.GetName().Name;
    public static string FileName => Path.GetFileName(Location);
    /// <summary>
    /// FileName is derived from this normalized full path.
    /// </summary>
    public static string Location => Path.GetFullPath(Assembly.Location);
    public static Version AssemblyVersion => Assembly.GetName().Version;
    /// <summary>
    /// Requires an AssemblyFileVersion attribute; without one, GetCustomAttribute returns null and
    /// the access throws.
    /// </summary>
    public static Version FileVersion => new Version(Assembly.GetCustomAttribute<AssemblyFileVersionAttribute>().Version);
    public static string InformationalVersion => Assembly.GetCustomAttribute<AssemblyInformationalVersionAttribute>().InformationalVersion;
    public static string NameAndAssemblyVersion => $"{Name} {AssemblyVersion}";
    public static string NameAndFileVersion => $"{Name} {FileVersion}";
    public static string Title => Assembly.GetCustomAttribute<AssemblyTitleAttribute>().Title;
    public static string Product => Assembly.GetCustomAttribute<AssemblyProductAttribute>().Product;
}
