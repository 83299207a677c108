using Valrefen.Core.Serialization;

namespace Valrefen.Core;

/// <summary>
/// Loads and saves one settings object of type T, a data contract, in the file the info names.
/// </summary>
public class ValrefenSettingsProvider<T> where T : new()
{
    public ValrefenSettingsProvider(ValrefenSettingsProviderInfo info)
    {
        Info = info;
    }

    public ValrefenSettingsProviderInfo Info { get; }

    /// <summary>
    /// The current file first, then the previous version's when Upgrade is set (saved to the
    /// current path), then defaults (saved too).
    /// </summary>
    public T Load()
    {
        var settings = LoadSettings(Info.SettingsPath);
        if (settings is not null) return settings;
        if (Info.Upgrade) settings = LoadSettings(Info.PreviousVersionSettingsPath);
        if (settings is null) return ResetToDefaults();
        Save(settings);
        return settings;
    }

    /// <summary>
    /// The stored settings, or default when none are stored; nothing is created or saved.
    /// </summary>
    public T LoadIfAvailable(Mode mode) => LoadSettings(Info.SettingsPath, mode);

    private static T LoadSettings(string path, Mode mode = Mode.Automatic)
    {
        try
        {
            return path is not null && File.Exists(path) ? new ValrefenDataContractSerializer<T> { DeserializationMode = mode }.LoadFile(path).DataObject : default;
        }
        catch
        {
            return default;
        }
    }

    public void Save(T settings) => Save(settings, Mode.DataContractSerializerXml);

    /// <summary>
    /// Saves in the given serialization mode; null removes the stored settings.
    /// </summary>
    public void Save(T settings, Mode mode)
    {
        if (settings is null)
        {
            if (File.Exists(Info.SettingsPath)) File.Delete(Info.SettingsPath);
            return;
        }
        var folder = Path.GetDirectoryName(Info.SettingsPath);
        if (!string.IsNullOrEmpty(folder)) Directory.CreateDirectory(folder);
        new ValrefenDataContractSerializer<T> { SerializationMode = mode }.SaveFile(Info.ProductVersion ?? new Version(), settings, Info.SettingsPath);
    }

    public T ResetToDefaults()
    {
        var settings = new T();
        Save(settings);
        return settings;
    }
}

/// <summary>
/// Where a settings file lives: LocalApplicationData\Company\Product\Version[\Folder]\File, or an
/// override path.
/// </summary>
public class ValrefenSettingsProviderInfo
{
    public ValrefenSettingsProviderInfo() { }

    public ValrefenSettingsProviderInfo(string companyName, string productName, Version productVersion, string relativeSettingsPath, bool upgrade)
        : this(companyName, productName, productVersion, null, relativeSettingsPath, upgrade) { }

    public ValrefenSettingsProviderInfo(string companyName, string productName, Version productVersion, string folderName, string relativeSettingsPath, bool upgrade)
    {
        CompanyName = companyName;
        ProductName = productName;
        ProductVersion = productVersion;
        RelativeFolderPath = folderName;
        Upgrade = upgrade;
        Filename = relativeSettingsPath;
    }

    public ValrefenSettingsProviderInfo(string overrideFilePath)
    {
        OverrideFilePath = overrideFilePath;
    }

    public string OverrideFilePath { get; set; }
    public string CompanyName { get; set; }
    public string ProductName { get; set; }
    public Version ProductVersion { get; set; }
    public string RelativeFolderPath { get; set; }
    public bool Upgrade { get; set; }
    public string Filename { get; set; }

    private string BasePath => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), CompanyName, ProductName);

    public string SettingsPath => string.IsNullOrEmpty(OverrideFilePath) ? BuildFullPath(ProductVersion) : OverrideFilePath;

    /// <summary>
    /// Null when no earlier version's folder exists.
    /// </summary>
    public string PreviousVersionSettingsPath
    {
        get
        {
            var version = GetPreviousVersion(ProductVersion);
            return version is null || version == new Version() ? null : BuildFullPath(version);
        }
    }

    private string BuildFullPath(Version version)
    {
        return string.IsNullOrEmpty(RelativeFolderPath)
            ? Path.Combine(BasePath, version.ToString(), Filename)
            : Path.Combine(BasePath, version.ToString(), RelativeFolderPath, Filename);
    }

    /// <summary>
    /// The highest version folder below startVersion; 0.0 when there is none.
    /// </summary>
    public Version GetPreviousVersion(Version startVersion)
    {
        if (startVersion is null) return null;
        var result = new Version();
        var folder = new DirectoryInfo(BasePath);
        if (!folder.Exists) return result;
        foreach (var versionFolder in folder.GetDirectories())
        {
            if (versionFolder.Name.Contains(".") && Version.TryParse(versionFolder.Name, out var version) && version > result && version < startVersion)
                result = version;
        }
        return result;
    }
}
