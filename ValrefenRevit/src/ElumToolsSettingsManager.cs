/*
 * Packs application and exception settings into one JSON object, stamps it with a SHA-256 hash,
 * encrypts it with a key and IV derived from an optional passphrase, and writes the bytes to a
 * file; import runs the same steps in reverse. Export and import must use the same passphrase, and
 * the hash must be computed over the compact JSON before the Hash field is added, because
 * validation strips that field and re-hashes what remains. Every failure is shown to the user in a
 * message box rather than thrown. On import, any failure returns (null, null), while version
 * differences in property sets only produce an informational message.
 */
using Valrefen.Core;
using Valrefen.Core.Serialization;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class ElumToolsSettingsManager
    {
        /// <summary>
        /// Builds the JSON, hashes it, appends the hash, encrypts, and writes. Any exception is
        /// reported in a dialog and swallowed, so callers get no signal of failure.
        /// </summary>
        public static void ExportSettings(ApplicationSettings settings, ExceptionSettings exceptionSettings, string filePath, string passphrase = null)
        {
            try
            {
                string json = BuildSettingsJson(settings, exceptionSettings);
                // The hash covers the JSON without the Hash property, so ValidateHash must remove
                // that property before recomputing.
                string hash = ComputeHash(json);
                byte[] encryptedBytes = EncryptJson(AddHashToJson(json, hash), passphrase);
                WriteFile(filePath, encryptedBytes);

                // Check if the file was successfully created and has content
                if (File.Exists(filePath) && new FileInfo(filePath).Length > 0)
                {
                    MessageBox.Show($"ElumTools Settings exported to {filePath}", "Export Successful", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    MessageBox.Show("Failed to export settings: File was not created or is empty.", "Export Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Failed to export settings: " + ex.Message, "Export Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Reads, decrypts, parses, checks the hash, then deserializes both parts. It returns
        /// (null, null) on a missing file, an exception, a hash mismatch or any deserialization
        /// error. A blank Settings section is not an error and yields a null ApplicationSettings.
        /// </summary>
        public static (ApplicationSettings, ExceptionSettings) ImportSettings(string filePath, string passphrase = null)
        {
            try
            {
                byte[] encryptedBytes = GetFile(filePath);
                string json = DecryptJson(encryptedBytes, passphrase);
                JObject jObject = JObject.Parse(json);

                // Validate hash
                if (!ValidateHash(jObject))
                {
                    // ValidateHash has already shown the mismatch dialog, so the method returns
                    // here without another message.
                    return (null, null);
                }

                ApplicationSettings appSettings = null;
                ExceptionSettings exceptionSettings = null;

                // Deserialize with error handling for missing properties
                List<string> errorMessages = new List<string>();
                var deserializationResult = DeserializeSettingsWithErrors(jObject);
                appSettings = deserializationResult.Item1;
                exceptionSettings = deserializationResult.Item2;
                errorMessages = deserializationResult.Item3;

                // Only exceptions count as errors here; missing or unknown properties were
                // reported as information inside DeserializeSettingsWithErrors.
                if (errorMessages.Count > 0)
                {
                    MessageBox.Show(string.Join("\r\n", errorMessages), "Settings Import Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return (null, null);
                }
                else
                {
                    return (appSettings, exceptionSettings);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Failed to import settings: " + ex.Message, "Import Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return (null, null);
            }
        }

        /// <summary>
        /// Produces a compact JSON object with Settings, ExceptionSettings and AssemblyVersion.
        /// Each settings part is the serializer's own output, parsed back into a token so it nests
        /// as an object rather than as a string.
        /// </summary>
        private static string BuildSettingsJson(ApplicationSettings settings, ExceptionSettings exceptionSettings)
        {
            ValrefenDataContractSerializer<ApplicationSettings> serializerSettings = new ValrefenDataContractSerializer<ApplicationSettings>();
            serializerSettings.SerializationMode = Mode.JsonDotNetJson;

            // This assigns to the caller's object, so a null override path becomes an empty string
            // on that object as well as in the file.
            if (settings.FendavexFilePathOverride == null)
            {
                settings.FendavexFilePathOverride = string.Empty;
            }

            string settingsString = serializerSettings.Serialize(AssemblyData.AssemblyVersion, settings, true);

            string exceptionSettingsString;

            if (exceptionSettings != null)
            {
                ValrefenDataContractSerializer<ExceptionSettings> serializerException = new ValrefenDataContractSerializer<ExceptionSettings>();
                serializerException.SerializationMode = Mode.JsonDotNetJson;
                exceptionSettingsString = serializerException.Serialize(AssemblyData.AssemblyVersion, exceptionSettings, true);
            }
            else
            {
                // With no exception settings, an empty object is written. On import, it parses
                // without a DataObject, so every ExceptionSettings property is listed as missing.
                exceptionSettingsString = "{}";
            }

            JObject jsonObject = new JObject
            {
                ["Settings"] = JToken.Parse(settingsString),
                ["ExceptionSettings"] = JToken.Parse(exceptionSettingsString),
                ["AssemblyVersion"] = AssemblyData.AssemblyVersion.ToString()
            };

            // Compact formatting is the form hashed here and re-created in ValidateHash. Both
            // sides must agree on it for the hashes to match.
            return jsonObject.ToString(Formatting.None);
        }

        private static string ComputeHash(string json)
        {
            return ElumToolsHashHelper.ComputeSha256Hash(json);
        }

        /// <summary>
        /// Re-parses the JSON and appends Hash as the last property, so removing it later restores
        /// the hashed text.
        /// </summary>
        private static string AddHashToJson(string json, string hash)
        {
            JObject jObject = JObject.Parse(json);
            jObject["Hash"] = hash;
            return jObject.ToString(Formatting.None);
        }

        /// <summary>
        /// The key and IV come from the passphrase through the same helper call used in
        /// DecryptJson, so a file only decrypts with the passphrase it was exported with.
        /// </summary>
        private static byte[] EncryptJson(string json, string passphrase)
        {
            byte[] key = null;
            byte[] iv = null;
            ElumToolsCryptoHelper.DeriveKeyAndIV(ref key, ref iv, passphrase);
            byte[] jsonBytes = Encoding.UTF8.GetBytes(json);
            return ElumToolsCryptoHelper.Encrypt(jsonBytes, key, iv);
        }

        private static void WriteFile(string filePath, byte[] data)
        {
            File.WriteAllBytes(filePath, data);
        }

        /// <summary>
        /// Shows its own dialog for a missing file and then throws; ImportSettings catches the
        /// exception and returns (null, null).
        /// </summary>
        private static byte[] GetFile(string filePath)
        {
            if (!File.Exists(filePath))
            {
                MessageBox.Show($"Settings file not found: {filePath}", "Import Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
                throw new FileNotFoundException();
            }

            return File.ReadAllBytes(filePath);
        }

        private static string DecryptJson(byte[] encryptedBytes, string passphrase)
        {
            byte[] key = null;
            byte[] iv = null;
            ElumToolsCryptoHelper.DeriveKeyAndIV(ref key, ref iv, passphrase);
            byte[] decryptedBytes = ElumToolsCryptoHelper.Decrypt(encryptedBytes, key, iv);
            return Encoding.UTF8.GetString(decryptedBytes);
        }

        /// <summary>
        /// Removes Hash from the parsed object, which changes the caller's JObject, re-serializes
        /// the rest compactly and compares. A missing Hash is treated as an empty string, which a
        /// computed SHA-256 string will not equal, so the check fails.
        /// </summary>
        private static bool ValidateHash(JObject jObject)
        {
            string storedHash = jObject["Hash"]?.ToString();
            jObject.Remove("Hash");
            string computedHash = ElumToolsHashHelper.ComputeSha256Hash(jObject.ToString(Formatting.None));

            // If storedHash is null, treat as empty string
            if (storedHash == null) storedHash = "";
            if (storedHash != (computedHash ?? ""))
            {
                MessageBox.Show("Settings file integrity check failed (hash mismatch). The file may have been modified.", "Import Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Deserializes each section in its own try block, so a failure in one does not skip the
        /// other. It compares writable property names of each type with the names under the file's
        /// DataObject, and returns any exception messages as errors.
        /// </summary>
        private static (ApplicationSettings, ExceptionSettings, List<string>) DeserializeSettingsWithErrors(JObject jObject)
        {
            ApplicationSettings appSettings = null;
            ExceptionSettings exceptionSettings = null;
            List<string> statusMessages = new List<string>();
            List<string> errorMessages = new List<string>();

            // Get versions
            string settingsVersion = jObject["AssemblyVersion"]?.ToString();
            string currentVersion = AssemblyData.AssemblyVersion.ToString();
            // These two version lines mean statusMessages is never empty. The information dialog
            // below therefore appears on every import that has no errors.
            statusMessages.Add($"Current assembly version: {currentVersion}");
            statusMessages.Add($"Settings file assembly version: {settingsVersion}");

            // Try to deserialize ApplicationSettings and check for missing properties
            try
            {
                string appSettingsString = jObject["Settings"]?.ToString();
                if (!string.IsNullOrWhiteSpace(appSettingsString))
                {
                    // The serializer output wraps the settings under a DataObject property; the
                    // property comparison looks only inside it.
                    JObject appSettingsJObject = JObject.Parse(appSettingsString)["DataObject"] as JObject;
                    Type type = typeof(ApplicationSettings);
                    // Names are compared case-insensitively. For example, if the type has writable
                    // A and B and the file has b and C, then A is reported missing and C unknown.
                    HashSet<string> allProperties = type.GetProperties().Where(p => p.CanWrite).Select(p => p.Name).ToHashSet(StringComparer.OrdinalIgnoreCase);
                    HashSet<string> jsonProperties = appSettingsJObject != null ? appSettingsJObject.Properties().Select(p => p.Name).ToHashSet(StringComparer.OrdinalIgnoreCase) : new HashSet<string>(StringComparer.OrdinalIgnoreCase);

                    List<string> missingProperties = allProperties.Except(jsonProperties).ToList();
                    List<string> unknownProperties = jsonProperties.Except(allProperties).ToList();

                    if (missingProperties.Count > 0)
                    {
                        statusMessages.Add($"The following properties are present in this version of ElumTools but missing from the imported settings file. Default values will be used for these properties: {string.Join(", ", missingProperties)}");
                    }
                    if (unknownProperties.Count > 0)
                    {
                        statusMessages.Add($"The following properties are present in the imported settings file but do not exist in this version of ElumTools. These properties will be ignored: {string.Join(", ", unknownProperties)}");
                    }

                    ValrefenDataContractSerializer<ApplicationSettings> serializer = new ValrefenDataContractSerializer<ApplicationSettings>();
                    serializer.SerializationMode = Mode.JsonDotNetJson;
                    // Deserialization runs on the full section string, including the wrapper, and
                    // the object is taken from its DataObject.
                    appSettings = serializer.Deserialize(appSettingsString).DataObject;
                }
            }
            catch (Exception ex)
            {
                // The message is collected rather than thrown so that ExceptionSettings is still
                // attempted.
                errorMessages.Add($"Failed to import ApplicationSettings: {ex.Message}");
            }

            // Try to deserialize ExceptionSettings and check for missing properties
            try
            {
                string exSettingsString = jObject["ExceptionSettings"]?.ToString();
                if (!string.IsNullOrWhiteSpace(exSettingsString))
                {
                    JObject exSettingsJObject = JObject.Parse(exSettingsString)["DataObject"] as JObject;
                    Type type = typeof(ExceptionSettings);
                    HashSet<string> allProperties = type.GetProperties().Where(p => p.CanWrite).Select(p => p.Name).ToHashSet(StringComparer.OrdinalIgnoreCase);
                    HashSet<string> jsonProperties = exSettingsJObject != null ? exSettingsJObject.Properties().Select(p => p.Name).ToHashSet(StringComparer.OrdinalIgnoreCase) : new HashSet<string>(StringComparer.OrdinalIgnoreCase);

                    List<string> missingProperties = allProperties.Except(jsonProperties).ToList();
                    List<string> unknownProperties = jsonProperties.Except(allProperties).ToList();

                    if (missingProperties.Count > 0)
                    {
                        statusMessages.Add($"The following ExceptionSettings properties are present in this version of ElumTools but missing from the imported settings file. Default values will be used for these properties: {string.Join(", ", missingProperties)}");
                    }
                    if (unknownProperties.Count > 0)
                    {
                        statusMessages.Add($"The following ExceptionSettings properties are present in the imported settings file but do not exist in this version of ElumTools. These properties will be ignored: {string.Join(", ", unknownProperties)}");
                    }

                    ValrefenDataContractSerializer<ExceptionSettings> serializerEx = new ValrefenDataContractSerializer<ExceptionSettings>();
                    serializerEx.SerializationMode = Mode.JsonDotNetJson;
                    exceptionSettings = serializerEx.Deserialize(exSettingsString).DataObject;
                }
            }
            catch (Exception ex)
            {
                errorMessages.Add($"Failed to import ExceptionSettings: {ex.Message}");
            }

            // Show information if there are warnings but no errors
            if (errorMessages.Count == 0 && statusMessages.Count > 0)
            {
                // Errors suppress this dialog because ImportSettings shows the error list instead.
                MessageBox.Show(string.Join("\r\n", statusMessages), "Settings Import Info", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }

            return (appSettings, exceptionSettings, errorMessages);
        }

        /// <summary>
        /// Yields a file-dialog filter such as "Settings Files (*.etSettings)|*.etSettings",
        /// following the description|pattern format.
        /// </summary>
        internal static string GetFilterString()
        {
            return $"Settings Files (*{SettingsFileExtension})|*{SettingsFileExtension}";
        }

        /// <summary>
        /// The filter string reads this at call time, so changing it also changes dialog filters
        /// built afterwards.
        /// </summary>
        public static string SettingsFileExtension { get; set; } = ".etSettings";
    }
}
