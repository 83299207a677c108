namespace Valrefen.Core;

public static class PathUtilities
{
    /// <summary>
    /// Joins the parts with single forward slashes.
    /// </summary>
    public static string UriCombine(params string[] parts)
    {
        return string.Join("/", parts.Where(p => !string.IsNullOrEmpty(p)).Select((p, i) => i == 0 ? p.TrimEnd('/', '\\') : p.Trim('/', '\\')));
    }

    public static string ProgramDataCompanyProductFolderPath(string productName)
    {
        return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), Globals.CompanyNameId, productName);
    }

    public static string ReplaceInvalidFileNameCharacters(this string fileName, string replacement)
    {
        return string.Join(replacement, fileName.Split(Path.GetInvalidFileNameChars()));
    }

    /// <summary>
    /// The path itself when no file is there, else the first free one with " (n)" before the extension.
    /// </summary>
    public static string GetUniqueSavePath(string path, string extension)
    {
        var basePath = Path.ChangeExtension(path, null);
        var result = basePath + extension;
        for (var i = 1; File.Exists(result); i++)
            result = $"{basePath} ({i}){extension}";
        return result;
    }
}
