/*
 * Writes and removes the Revit add-in manifest file whose location comes from ApplicationData.
 * Creation writes a RevitAddIns root holding one Application add-in entry, which points Revit at
 * the loader assembly and class plus the ids and vendor text from ApplicationData. Both methods
 * catch every exception, so callers get no failure signal.
 */
using System;
using System.IO;
using System.Xml;
using System.Runtime.Versioning;
using Valrefen.Core;
using Valrefen.Revit;

namespace ElumTools
{
    [SupportedOSPlatform("windows")]
    public static class AddIn
    {
        public static void CreateAddInManifest()
        {
            try
            {
                var xws = new XmlWriterSettings
                {
                    Indent = true,
                };

                // Creating the writer from a path replaces any existing manifest, and the using
                // declaration closes the file when the try block ends.
                using var writer = XmlWriter.Create(ApplicationData.RevitAddInManifestFileInfo.FullName, xws);

                writer.WriteStartElement("RevitAddIns");
                writer.WriteStartElement("AddIn");
                {
                    writer.WriteAttributeString("Type", "Application");

                    writer.WriteElementString("Name", AssemblyData.Name);

                    // The manifest names the loader DLL in this assembly's own directory, not this
                    // assembly.
                    var assembly = Path.Combine(Path.GetDirectoryName(AssemblyData.Location), "ElumTools.Loader.dll");
                    writer.WriteElementString("Assembly", assembly);

                    writer.WriteElementString("FullClassName", "ElumTools.Loader.ElumToolsLoader");

                    writer.WriteElementString("AddInId", ApplicationData.RevitAddInId);
                    writer.WriteElementString("VendorId", ApplicationData.RevitVendorId);
                    writer.WriteElementString("VendorDescription", ApplicationData.RevitVendorDescription);
                }
                // Closes AddIn first, then the RevitAddIns root.
                writer.WriteEndElement();
                writer.WriteEndElement();
                writer.Flush();
            }
            catch (Exception ex)
            {
                // Failure is only logged and the caller carries on.
                ex.Log("Could not create add-in manifest." + Environment.NewLine + "Revit " + ApplicationData.RevitVersion + " must be installed AND started at least once to successfully complete this installation.");
            }
        }

        public static void DeleteAddInManifest()
        {
            try
            {
                // Any exception here is swallowed, so a file that could not be deleted stays
                // without notice.
                File.Delete(ApplicationData.RevitAddInManifestFileInfo.FullName);
            }
            catch (Exception)
            {
            }
        }

    }
}
