using System;
using System.IO;
using System.Reflection;

public static class AssemblyData
{
    /// <summary>
    /// Cached on first access; racing first calls just store the same assembly.
    /// </summary>
    private static Assembly? _Assembly;

    /// <summary>
    /// Returns the currently executing assembly: Assembly.GetExecutingAssembly();
    /// </summary>
    public static Assembly Assembly
    {
        get
        {
            if (_Assembly == null)
                _Assembly = Assembly.GetExecutingAssembly();
            return _Assembly;
        }
    }

    /// <summary>
    /// Returns the name: Assembly.GetExecutingAssembly().GetName().Name
    /// </summary>
    public static string Name { get { return Assembly.GetName().Name; } }

    /// <summary>
    /// Returns the current assembly file name: Path.GetFileName(Location).
    /// </summary>
    public static string FileName => Path.GetFileName(Location);

    /// <summary>
    /// Returns the full path of the current assembly: Path.GetFullPath(Assembly.Location).
    /// </summary>
    public static string Location => Path.GetFullPath(Assembly.Location);

    /// <summary>
    /// Returns the assembly version: System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
    /// </summary>
    public static Version AssemblyVersion { get { return Assembly.GetName().Version; } }

    /// <summary>
    /// Returns the file version: AssemblyFileVersionAttribute.Version
    /// </summary>
    public static Version FileVersion { get { return new Version(Assembly.GetCustomAttribute<AssemblyFileVersionAttribute>().Version); } }

    /// <summary>
    /// Gets information associated with an assembly or application.
    /// </summary>
    public static string InformationalVersion
    {
        get
        {
            // Attribute getters here throw NullReferenceException when the attribute is absent
            // from the assembly.
            return Assembly.GetCustomAttribute<AssemblyInformationalVersionAttribute>().InformationalVersion;
        }
    }

    public static string NameAndAssemblyVersion
    {
        get { return $"{Name} {AssemblyVersion}"; }
    }

    public static string NameAndFileVersion
    {
        get { return $"{Name} {FileVersion}"; }
    }

    public static string Title
    {
        get
        {
            return Assembly.GetCustomAttribute<AssemblyTitleAttribute>().Title;
        }
    }

    public static string Product
    {
        get
        {
            return Assembly.GetCustomAttribute<AssemblyProductAttribute>().Product;
        }
    }

}
