/*
 * Reports name, location and version data for the assembly that contains this code. The Assembly
 * object is fetched once and cached, and the other properties are derived from it on every read.
 */
using System;
using System.Reflection;

static public class AssemblyData
{
    /// <summary>
    /// Stays null until the first read of Assembly.
    /// </summary>
    static Assembly _Assembly;
    static public Assembly Assembly 
    {
        get 
        {
            if (_Assembly == null) 
            {
                // Returns the assembly containing this class, not the assembly of the caller.
                _Assembly = Assembly.GetExecutingAssembly();
            }
            return _Assembly;
        }
    }

    static public string Name
    {
        get
        {
            return Assembly.GetName().Name;
        }
    }

    static public string FileName
    {
        get
        {
            // Strips the directory from the full path and keeps the extension.
            return System.IO.Path.GetFileName(Location);
        }
    }

    static public string Location
    {
        get
        {
            return System.IO.Path.GetFullPath(Assembly.Location);
        }
    }

    static public Version AssemblyVersion
    {
        get
        {
            return Assembly.GetName().Version;
        }
    }

    static public Version FileVersion
    {
        get
        {
            // GetCustomAttribute returns null when the attribute is absent, so this property and
            // the other attribute-based ones would then throw.
            var aFileVersionAttribute = Assembly.GetCustomAttribute<AssemblyFileVersionAttribute>();
            string sVersion = aFileVersionAttribute.Version;
            // Throws unless the string has the form major.minor with optional build and revision
            // parts.
            return new Version(sVersion);
        }
    }

    static public string InformationalVersion
    {
        get
        {
            return Assembly.GetCustomAttribute<AssemblyInformationalVersionAttribute>().InformationalVersion;
        }
    }

    static public string NameAndAssemblyVersion
    {
        get
        {
            return $"{Name} {AssemblyVersion}";
        }
    }

    static public string NameAndFileVersion
    {
        get
        {
            return $"{Name} {FileVersion}";
        }
    }

    static public string Title
    {
        get
        {
            return Assembly.GetCustomAttribute<AssemblyTitleAttribute>().Title;
        }
    }

    static public string Product
    {
        get
        {
            return Assembly.GetCustomAttribute<AssemblyProductAttribute>().Product;
        }
    }
}
