using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;

namespace Valrefen.Core
{
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class ValrefenFileSystem
    {
        #region CONSTANTS

        private const string SharedApplicationDataFolderName = "Shared";
        private const string ApplicationsSettingsFolderName = "Settings";
        private const string LicensingFolderName = "Subscription";
        private const string TemporaryFolderName = "Temporary";
        private const string CalculationsFolderName = "Calculations";
        private const string CalculationTasksFolderName = "Tasks";
        private const string PhotometricDataFolderName = "PhotometricData";
        private const string PhotometricDataDownloadedFromInstabaseFolderName = "Downloaded From Instabase";
        private const string DaylightingDataFolderName = "Daylighting";
        private const string SiteDatabaseFileName = "SitesDatabase.db";
        private const string WeatherDatabaseFileName = "WeatherDatabase.db";
        private const string MinimumRequiredWeatherDatabaseVersion = "20130416";

        #endregion

        #region CONSTRUCTION

        public ValrefenFileSystem(string companyNameId, string productNameId) : this(companyNameId, productNameId, null, new FileSystemSettings())
        {
        }

        public ValrefenFileSystem(string companyNameId, string productNameId, Version productVersion, FileSystemSettings settings)
        {
            CompanyNameId = companyNameId;
            ProductNameId = productNameId;
            ProductVersion = productVersion;
            // Get User LocalTemporaryFolder
            try
            {
                UserLocalTemporaryFolder = new DirectoryInfo(settings.UserLocalTemporaryFolderPath ?? DefaultUserLocalTemporaryFolder.FullName).Acquire();
            }
            catch (UnauthorizedAccessException)
            {
                UserLocalTemporaryFolder = new DirectoryInfo(DefaultUserLocalTemporaryFolder.FullName).Acquire();
            }
            // Get PhotometricDataFolder
            try
            {
                PhotometricDataFolder = new DirectoryInfo(settings.PhotometricDataFolderPath ?? DefaultPhotometricDataFolder.FullName).Acquire();
            }
            catch (UnauthorizedAccessException)
            {
                PhotometricDataFolder = new DirectoryInfo(DefaultPhotometricDataFolder.FullName).Acquire();
            }
            // Get DaylightingDataFolder
            DaylightingDataFolder = new DirectoryInfo(settings.DaylightingDataFolderPath ?? DefaultDaylightingDataFolder.FullName).Acquire();
        }

        #endregion

        #region PROPERTIES

        public string CompanyNameId { get; }

        public string ProductNameId { get; }

        public Version ProductVersion { get; }

        public FileSystemSettings Settings
        {
            get
            {
                return new FileSystemSettings
                {
                    UserLocalTemporaryFolderPath = UserLocalTemporaryFolder.FullName,
                    PhotometricDataFolderPath = PhotometricDataFolder.FullName,
                    DaylightingDataFolderPath = DaylightingDataFolder.FullName
                };
            }

        }

        #region Common

        /// <summary>
        /// Gets the shared application data folder for all users on local machine.
        /// </summary>
        public DirectoryInfo SharedApplicationDataFolder
        {
            // Vista: "C:\ProgramData\Valrefen\Shared"
            // Xp:    "C:\Documents and Settings\All Users\Application Data\Valrefen\Shared" 
            get
            {
                return new DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), CompanyNameId, SharedApplicationDataFolderName)).Acquire();
            }
        }

        /// <summary>
        /// Gets the application data folder for all users on local machine.
        /// </summary>
        public DirectoryInfo ApplicationDataFolder
        {
            // Vista: "C:\ProgramData\Valrefen\Product"
            // Xp:    "C:\Documents and Settings\All Users\Application Data\Valrefen\Product" 
            get
            {
                return new DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), CompanyNameId, ProductNameId)).Acquire();
            }
        }

        /// <summary>
        /// Gets the licensing folder for all users of local machine.
        /// </summary>
        public DirectoryInfo SharedLicensingFolder
        {
            // Vista: "C:\ProgramData\Valrefen\Subscription"
            // Xp:    "C:\Documents and Settings\All Users\Application Data\Valrefen\Subscription" 
            get
            {
                return new DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), CompanyNameId, LicensingFolderName)).Acquire();
            }
        }

        /// <summary>
        /// Gets the VALREFEN user's document folder for this application on local machine.
        /// </summary>
        public DirectoryInfo UserDocumentsFolder
        {
            // Vista: "C:\Users\<User_Name>\Documents\Valrefen\Product"
            // Xp:    "C:\Documents and Settings\<User_Name>\My Documents\Valrefen\Product"
            get
            {
                return new DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), CompanyNameId, ProductNameId)).Acquire();
            }
        }

        /// <summary>
        /// Gets the local VALREFEN library folder for the current user on the local machine.
        /// </summary>
        public DirectoryInfo UserLocalApplicationDataFolder
        {
            // Vista: "C:\Users\<User_Name>\AppData\Local\Valrefen\Product"
            // Xp:    "C:\Documents and Settings\<User_Name>\Local Settings\Application Data\Valrefen\Product"
            get
            {
                return new DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), CompanyNameId, ProductNameId)).Acquire();
            }
        }

        #endregion

        #region Application Settings

        /// <summary>
        /// Gets the settings folder for the current user of this application on local machine.
        /// </summary>
        public DirectoryInfo UserLocalApplicationSettingsFolder
        {
            // Vista: "C:\Users\<User_Name>\AppData\Local\Valrefen\Product\Version\Settings"
            // Xp:    "C:\Documents and Settings\<User_Name>\Local Settings\Application Data\Valrefen\Product\Version\Settings"
            get
            {
                return new DirectoryInfo(Path.Combine(UserLocalApplicationDataFolder.FullName, ProductVersion?.ToString() ?? string.Empty, ApplicationsSettingsFolderName)).Acquire();
            }
        }

        public ValrefenSettingsProvider<T> UserLocalApplicationSettingsProvider<T>(string filename)
            where T : new()
        {
            return new ValrefenSettingsProvider<T>(
                new ValrefenSettingsProviderInfo(
                    CompanyNameId, 
                    ProductNameId, 
                    ProductVersion, 
                    Path.Combine(ApplicationsSettingsFolderName, filename), 
                    true
                ));
        }

        #endregion

        #region Common Temporary

        /// <summary>
        /// Gets the temporary folder for the current user of this application.
        /// </summary>
        public DirectoryInfo UserLocalTemporaryFolder { get; }

        /// <summary>
        /// Gets the default user local temporary folder for this application on local machine.
        /// </summary>
        public DirectoryInfo DefaultUserLocalTemporaryFolder
        {
            // Vista: "C:\Users\<User_Name>\AppData\Local\Valrefen\Product\Temporary"
            // Xp:    "C:\Documents and Settings\<User_Name>\Local Settings\Application Data\Valrefen\Product\Temporary"
            get
            {
                return new DirectoryInfo(Path.Combine(UserLocalApplicationDataFolder.FullName, TemporaryFolderName)).Acquire();
            }
        }

        /// <summary>
        /// Gets the temporary calculation data folder for the current user of this application on local machine.
        /// </summary>
        public DirectoryInfo UserLocalTemporaryCalculationsFolder
        {
            // Default: "...\Temporary\Calculations"
            get
            {
                return new DirectoryInfo(Path.Combine(UserLocalTemporaryFolder.FullName, CalculationsFolderName)).Acquire();
            }
        }

        /// <summary>
        /// Gets the temporary calculation task data folder for the current user of this application on local machine.
        /// </summary>
        public DirectoryInfo UserLocalTemporaryCalculationTasksFolder
        {
            // Default: "...\Temporary\Calculations\Tasks"
            get
            {
                return new DirectoryInfo(Path.Combine(UserLocalTemporaryCalculationsFolder.FullName, CalculationTasksFolderName)).Acquire();
            }
        }

        public DirectoryInfo UniqueUserLocalTemporaryCalculationFolder(string projectName, string calculationName)
        {
            var dateUtcString = DateTime.Now.ToUniversalTime().ToString("yyyy-MM-dd_HH-mm-ss", CultureInfo.InvariantCulture);
            var folder = new DirectoryInfo(Path.Combine(
                new[] {UserLocalTemporaryCalculationsFolder.FullName, projectName, calculationName, dateUtcString}.
                    WhereNotNullValrefen().ToArray()));
            return folder.Acquire();
        }
        
        #endregion

        #region Photometric Data

        /// <summary>
        /// Gets the photometric data folder for this application for the user on local machine.
        /// </summary>
        public DirectoryInfo PhotometricDataFolder { get; }

        /// <summary>
        /// Gets the default photometric data folder for this application for the user on local machine.
        /// </summary>
        public DirectoryInfo DefaultPhotometricDataFolder
        {
            // Vista: "C:\Users\<User_Name>\AppData\Local\Valrefen\Product\PhotometricData"
            // Xp:    "C:\Documents and Settings\<User_Name>\Local Settings\Application Data\Valrefen\Product\PhotometricData"
            get
            {
                return new DirectoryInfo(Path.Combine(UserLocalApplicationDataFolder.FullName, PhotometricDataFolderName)).Acquire();
            }
        }

        // download
        public DirectoryInfo PhotometricDataDownloadedFromInstabaseFolder
        {
            get
            {
                return new DirectoryInfo(Path.Combine(PhotometricDataFolder.FullName, PhotometricDataDownloadedFromInstabaseFolderName)).Acquire();
            }
        }
        
        #endregion

        #region Daylighting

        public DirectoryInfo DaylightingDataFolder { get; }

        public DirectoryInfo DefaultDaylightingDataFolder
        {
            get
            {
                return new DirectoryInfo(Path.Combine(SharedApplicationDataFolder.FullName, DaylightingDataFolderName));
            }
        }

        public FileInfo DaylightingSiteDatabaseFileInfo
        {
            get
            {
                return new FileInfo(Path.Combine(DaylightingDataFolder.FullName, SiteDatabaseFileName));
            }
        }

        /// <summary>
        /// Gets the weather database with the highest version appended to its filename 
        /// (e.g., WeatherDatabase_20130416.db) that meets the minimum required version, 
        /// or the unversioned file (WeatherDatabase.db) when there is none.
        /// </summary>
        public FileInfo DaylightingWeatherDatabaseFileInfo
        {
            get
            {
                string weatherDatabaseFileNameWithVersion =
                    Path.GetFileNameWithoutExtension(WeatherDatabaseFileName) + "_*" +
                    Path.GetExtension(WeatherDatabaseFileName);

                IEnumerable<FileInfo> weatherDatabaseFileInfos =
                    DaylightingDataFolder.GetFiles(weatherDatabaseFileNameWithVersion)
                        .Where(x => string.CompareOrdinal(GetWeatherDatabaseVersionFromFileName(x), MinimumRequiredWeatherDatabaseVersion) >= 0);

                if (weatherDatabaseFileInfos.Any())
                {
                    return weatherDatabaseFileInfos.MaxBy(GetWeatherDatabaseVersionFromFileName);
                }
                return new FileInfo(Path.Combine(DaylightingDataFolder.FullName, WeatherDatabaseFileName));
            }
        }

        private static string GetWeatherDatabaseVersionFromFileName(FileSystemInfo info)
        {
            return
                info.Name.Replace(Path.GetFileNameWithoutExtension(WeatherDatabaseFileName), "")
                    .Replace(Path.GetExtension(WeatherDatabaseFileName), "")
                    .Replace("_", "");
        }

        #endregion

        #endregion
    }
}
