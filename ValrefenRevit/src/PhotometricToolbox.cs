using System.Diagnostics;
using Valrefen.Utilities;

namespace Valrefen.Revit;

/// <summary>
/// Opens photometric files in the separately installed Photometric Toolbox program, or tells the
/// user that it is missing or older than the version this add-in works with.
/// </summary>
public static class PhotometricToolbox
{
    /// <summary>
    /// The program's executable: PHOTOMETRIC_TOOLBOX_PATH when set, else its Program Files folder.
    /// </summary>
    public static string ExecutablePath =>
        Environment.GetEnvironmentVariable("PHOTOMETRIC_TOOLBOX_PATH") is { Length: > 0 } path
            ? path
            : Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "Photometric Toolbox", "PhotometricToolbox.exe");

    public static void Open(string fileName, Version minimumVersion) => Open([fileName], minimumVersion);

    public static void Open(string[] fileNames, Version minimumVersion)
    {
        var path = ExecutablePath;
        if (!File.Exists(path))
        {
            ShowMessage(PhotometricToolboxInfoMsgForm.PTBInfoMessageType.NotInstalled, null, minimumVersion);
            return;
        }

        var info = FileVersionInfo.GetVersionInfo(path);
        var installed = new Version(info.FileMajorPart, info.FileMinorPart);
        if (installed < minimumVersion)
        {
            ShowMessage(PhotometricToolboxInfoMsgForm.PTBInfoMessageType.WrongVersion, installed, minimumVersion);
            return;
        }

        var arguments = string.Join(" ", fileNames.Where(f => !string.IsNullOrEmpty(f)).Select(f => $"\"{f}\""));
        Process.Start(path, arguments);
    }

    static void ShowMessage(PhotometricToolboxInfoMsgForm.PTBInfoMessageType type, Version installed, Version required)
    {
        using var form = new PhotometricToolboxInfoMsgForm(type, installed?.ToString(), required.ToString());
        form.ShowDialog();
    }
}
