/*
 * Captures an exception together with product and assembly details, serializes it once, and sends
 * it to up to three outlets: an appended log file, an HTTP post and a UI callback. The static Log
 * entry point builds the record and tries each outlet selected by an ExceptionMode flag, failing
 * loudly only when every selected outlet fails. Process-wide configuration lives in the static
 * members of ValrefenExceptionSettings. Those members must be assigned before exceptions are
 * logged for product names, reporting and display to take effect.
 */
using System;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using Valrefen.Core.Serialization;

namespace Valrefen.Core
{
    [DataContract(Namespace = "")]
    public partial class ValrefenException
    {
        /// <summary>
        /// This property is not a DataMember. Its text is kept in ExceptionString instead, and that
        /// is what gets serialized.
        /// </summary>
        public System.Exception Exception { get; set; }
        
        [DataMember]
        public string ProductName { get; set; }
        
        [DataMember]
        public string ProductVersion { get; set; }

        [DataMember]
        public string AssemblyName { get; set; }

        [DataMember]
        public string AssemblyVersion { get; set; }

        [DataMember]
        public string AssemblyFileVersion { get; set; }

        [DataMember]
        public string AssemblyInformationalVersion { get; set; }

        [DataMember]
        public string AssemblyLocation { get; set; }

        [DataMember]
        public string ExceptionString { get; set; }

        [DataMember]
        public string Message { get; set; }

        [DataMember]
        public DateTime TimeStamp { get; set; }

        /// <summary>
        /// With a null exception nothing is set, not even Message or TimeStamp, and Initialize is
        /// skipped.
        /// </summary>
        public ValrefenException(System.Exception exception, string message)
        {
            if (exception != null)
            {
                Exception = exception;
                Message = message;
                TimeStamp = DateTime.Now;
                Initialize();
            }
        }

        private void Initialize()
        {
            this.ExceptionString = Exception.ToString();

            // Product fields are filled only when the settings hold a non-empty id, name and
            // version; otherwise they stay null.
            if (ValrefenExceptionSettings.HasProductInfo)
            {
                ProductName = ValrefenExceptionSettings.Settings.ProductName;
                ProductVersion = ValrefenExceptionSettings.Settings.ProductVersion;
            }

            // Assembly data comes from the module of the method that threw (TargetSite), not from
            // the calling assembly.
            var moduleAssembly = Exception.TargetSite.Module.Assembly;
            AssemblyName = moduleAssembly.GetName().Name;
            AssemblyVersion = moduleAssembly.GetName().Version.ToString();
            // A missing version attribute leaves the value null through the ?. chain instead of
            // throwing.
            AssemblyFileVersion = Convert.ToString(moduleAssembly.GetCustomAttribute<AssemblyFileVersionAttribute>()?.Version);
            AssemblyInformationalVersion = Convert.ToString(moduleAssembly.GetCustomAttribute<AssemblyInformationalVersionAttribute>()?.InformationalVersion);

            // Path.GetFullPath throws NotSupportedException or ArgumentException on some paths. In
            // that case the assembly's full name is recorded instead.
            try { AssemblyLocation = System.IO.Path.GetFullPath(moduleAssembly.Location); }
            catch (NotSupportedException) { AssemblyLocation = moduleAssembly.FullName; }
            catch (ArgumentException) { AssemblyLocation = moduleAssembly.FullName; }
        }
        private string _SerializedContent = null;

        /// <summary>
        /// The content is serialized on first access and cached, so property changes made after
        /// that point are not reflected. Log, Report and the failure message all share this text.
        /// </summary>
        public string SerializedContent => _SerializedContent ?? (_SerializedContent = Serializer.Serialize(AssemblyData.AssemblyVersion, this, true));
    }
}

#region Logging

namespace Valrefen.Core
{
    public partial class ValrefenException
    {
        /// <summary>
        /// The log file ends up as Logs/ExceptionLog.txt under the product's program-data folder.
        /// </summary>
        private const string LogFileName = "ExceptionLog.txt";
        private const string LogFolderName = "Logs";

        public bool Log()
        {
            try
            {
                // Each record is appended as one entry followed by a newline. Any failure,
                // including creating the folder in LogFilePath, returns false rather than
                // throwing.
                File.AppendAllLines(LogFilePath(), new[] { SerializedContent });
                return true;
            }
            catch { return false; }
        }

        public bool Report(bool userInitiatedReport)
        {
            try
            {
                // The | operator binds tighter than &&, so this reads CanReportExceptions &&
                // (ReportExceptions | userInitiatedReport). Reporting therefore needs a URL and a
                // key, and then either the setting or an explicit user request.
                if (ValrefenExceptionSettings.CanReportExceptions && ValrefenExceptionSettings.Settings.ReportExceptions | userInitiatedReport)
                {
                    string url = ValrefenExceptionSettings.Settings.ReportingUrl;
                    // When InstallationId is present, it is appended to the URL as an id query
                    // parameter.
                    if (!string.IsNullOrEmpty(ValrefenExceptionSettings.Settings.InstallationId)) { url = url + "?id=" + ValrefenExceptionSettings.Settings.InstallationId; }
                    // Any failure of the post is caught below and turned into false.
                    Web.Post(url, SerializedContent, true);
                    return true;
                }
                return false;
            }
            catch { return false; }
        }

        public bool Show()
        {
            try
            {
                // Exceptions thrown by the callback are caught and returned as false.
                if (ValrefenExceptionSettings.CanShowExceptions)
                {
                    ValrefenExceptionSettings.ShowCallback(this);
                    return true;
                }
                return false;
            }
            catch { return false; }
        }

        private static string LogFilePath()
        {
            // The folder name comes from ProductNameId when full product info is set, and
            // otherwise from AssemblyData.Name.
            var file = new FileInfo(Path.Combine(PathUtilities.ProgramDataCompanyProductFolderPath(ValrefenExceptionSettings.HasProductInfo ? ValrefenExceptionSettings.Settings.ProductNameId : AssemblyData.Name), LogFolderName, LogFileName));
            // Creates the directory chain if it is missing, so the append does not fail on an
            // absent folder.
            file.Directory?.Create();
            return file.FullName;
        }
    }
}
#endregion // Logging

#region Handling

namespace Valrefen.Core
{
    public partial class ValrefenException
    {
        /// <summary>
        /// One serializer instance is shared by all records and produces SerializedContent.
        /// </summary>
        private static readonly ValrefenDataContractSerializer<ValrefenException> Serializer = new ValrefenDataContractSerializer<ValrefenException>();

        public static void Log(System.Exception ex, string message)
        {
            // The default mode All tries every outlet.
            Log(ex, message, ExceptionMode.All);
        }

        public static void Log(System.Exception ex, string message, ExceptionMode mode)
        {
            var exception = new ValrefenException(ex, message);
            // Each flag is checked on its own, so a failing outlet does not stop the others from
            // being tried.
            bool logged = mode.HasFlag(ExceptionMode.Log) && exception.Log();
            bool reported = mode.HasFlag(ExceptionMode.Report) && exception.Report(userInitiatedReport: false);
            bool shown = mode.HasFlag(ExceptionMode.Show) && exception.Show();

            // Throws only when at least one outlet was requested and none succeeded. The message
            // carries the serialized record, and the original exception becomes the inner
            // exception. Example: mode Log with an unwritable folder throws, while mode None never
            // does.
            if (mode != ExceptionMode.None && !(logged | reported | shown)) { throw new Exception("Could not log, report, or show exception:" + Environment.NewLine + exception.SerializedContent, exception.Exception); }
        }
    }
}

#endregion // Handling

#region Settings

namespace Valrefen.Core
{
    /// <summary>
    /// Configuration value plus static hooks. The constructors without reporting arguments set
    /// ReportExceptions to false and leave the URL and key null, so CanReportExceptions stays false
    /// for them.
    /// </summary>
    [DataContract(Namespace = "")]
    public class ValrefenExceptionSettings
    {
        public ValrefenExceptionSettings(string productNameId, string productName, string productVersion) : this(productNameId, productName, productVersion, null) { }

        public ValrefenExceptionSettings(string productNameId, string productName, string productVersion, string installationId) : this(productNameId, productName, productVersion, reportExceptions: false, reportingUrl: null, reportingKey: null, installationId: installationId) { }

        public ValrefenExceptionSettings(string productNameId, string productName, string productVersion, bool reportExceptions, string reportingUrl, string reportingKey) : this(productNameId, productName, productVersion, reportExceptions, reportingUrl, reportingKey, null) { }

        public ValrefenExceptionSettings(string productNameId, string productName, string productVersion, bool reportExceptions, string reportingUrl, string reportingKey, string installationId)
        {
            ProductNameId = productNameId;
            ProductName = productName;
            ProductVersion = productVersion;
            ReportExceptions = reportExceptions;
            ReportingUrl = reportingUrl;
            ReportingKey = reportingKey;
            InstallationId = installationId;
        }

        [DataMember]
        public string ProductNameId { get; set; }

        [DataMember]
        public string ProductName { get; set; }

        [DataMember]
        public string ProductVersion { get; set; }

        [DataMember]
        public bool ReportExceptions { get; set; }

        [DataMember]
        public string ReportingUrl { get; set; }

        [DataMember]
        public string ReportingKey { get; set; }

        [DataMember]
        public string InstallationId { get; set; }

        /// <summary>
        /// These static members are process-wide and null by default. Every check below treats a
        /// null Settings as not configured.
        /// </summary>
        public static ValrefenExceptionSettings Settings { get; set; } = null;

        public static Action<ValrefenException> ShowCallback { get; set; } = null;

        /// <summary>
        /// All three product strings must be non-empty. ProductNameId also names the log folder.
        /// </summary>
        public static bool HasProductInfo => !String.IsNullOrEmpty(Settings?.ProductNameId) && !String.IsNullOrEmpty(Settings?.ProductName) && !String.IsNullOrEmpty(Settings?.ProductVersion);

        public static bool CanReportExceptions => !String.IsNullOrEmpty(Settings?.ReportingUrl) && !String.IsNullOrEmpty(Settings?.ReportingKey);

        public static bool CanShowExceptions => ShowCallback != null;

    }
}
#endregion
