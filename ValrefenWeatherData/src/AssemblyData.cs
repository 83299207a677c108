/*
 * Exposes name, path, version and title metadata of the assembly containing this code, all derived
 * on each access from one cached Assembly.
 */
using System.IO;
using System.Reflection;

public static class AssemblyData
{
    private static Assembly _Assembly;
    public static Assembly Assembly
    {
        get
        {
            // Looked up on first access, then reused by every other property.
            if (_Assembly is null)
            {
                _Assembly = Assembly.GetExecutingAssembly();
            }
            return _Assembly;
        }
    }
    public static string Name => Assembly.GetName().Name;
	public static string FileName => Path.GetFileName(Location);
	public static string Location => Path.GetFullPath(Assembly.Location);
	public static System.Version AssemblyVersion => Assembly.GetName().Version;
	/// <summary>
	/// Parses the attribute text into a Version, so text like "1.2.3-beta" throws; a missing
	/// attribute throws too, since GetCustomAttribute returns null.
	/// </summary>
	public static System.Version FileVersion => new System.Version(Assembly.GetCustomAttribute<AssemblyFileVersionAttribute>().Version);
	public static string InformationalVersion => Assembly.GetCustomAttribute<AssemblyInformationalVersionAttribute>().InformationalVersion;
	public static string NameAndAssemblyVersion => $"{Name} {AssemblyVersion}";
    public static string NameAndFileVersion => $"{Name} {FileVersion}";

    public static string Title => Assembly.GetCustomAttribute<AssemblyTitleAttribute>().Title;
    public static string Product => Assembly.GetCustomAttribute<AssemblyProductAttribute>().Product;
}
