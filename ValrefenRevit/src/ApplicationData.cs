/*
 * Holds the add-in's process-wide state in one static class: product and vendor identity, assembly
 * version and location, the single license, the loaded settings and the file system built from
 * them. Initialize must be called first. It stores the identity strings, then the version,
 * location, licensing inputs and license-change callback. Last, it creates the license, loads
 * exception and application settings, pushes a few settings into graphics globals, cleans the
 * temporary folder and starts the newsreel. Most path, name and help properties are computed on
 * each read from those stored values, so before Initialize they return null parts or throw.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

using Valrefen.Core;
using Valrefen.Graphics;
using Valrefen.Graphics.OpenGL;
using Valrefen.Helios;
using Valrefen.Licensing;
using Valrefen.Revit.My.Resources;
using Valrefen.UI;
using Valrefen.WeatherData;

using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Windows.Forms;

using Application = System.Windows.Forms.Application;
using Globals = Valrefen.Core.Globals;

namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public static class ApplicationData
    {
        /// <summary>
        /// Subfolder of the application data folder that holds the shared parameters file; combined
        /// in SharedParametersFileInfo.
        /// </summary>
        private static readonly string SharedParametersFolderName = "SharedParameters";

        /// <summary>
        /// Relative to the assembly's own folder, not to a data folder; it is combined in
        /// LuminaireFamiliesFolderPath.
        /// </summary>
        private static readonly string LuminaireFamiliesRelativeFolderPath = @"Revit\Families\Luminaires";

        /// <summary>
        /// Set by Initialize. Major serves as the Revit version and Minor as the release number, so
        /// version 2024.3.0.0 with product name "Tools" gives RevitVersion "2024" and
        /// ProductFullName "Tools 2024 Release 3".
        /// </summary>
        public static Version AssemblyFileVersion;

        /// <summary>
        /// Full path of the add-in assembly file. Only its directory is used, for documentation,
        /// images and luminaire families.
        /// </summary>
        private static string AssemblyLocation;

        #region License

        /// <summary>
        /// Inputs for the License created in InitializeOther. InitializeAddinData stores them
        /// before that method runs.
        /// </summary>
        private static LicensedProduct LicensedProduct;

        private static RenewalMode RenewalMode;

        #endregion

        #region Revit Data

        /// <summary>
        /// Vendor identifier displayed by Revit
        /// </summary>
        public static string CompanyNameId
        {
            get { return "Brightline Studio"; }
        }

        /// <summary>
        /// Company Name
        /// </summary>
        public static string CompanyName
        {
            get { return "Brightline Studio, Inc."; }
        }

        /// <summary>
        /// Vendor Id for external commands using <see cref="RevitAPIUI.IExternalCommand"/>
        /// </summary>
        public static string RevitVendorId
        {
            get { return "VALREFEN1"; }
        }

        /// <summary>
        /// Vendor description for external commands using <see cref="RevitAPIUI.IExternalCommand"/>
        /// </summary>
        private static string _RevitVendorDescription { get; set; }

        /// <summary>
        /// Vendor description for external commands using <see cref="RevitAPIUI.IExternalCommand"/>
        /// </summary>
        public static string RevitVendorDescription
        {
            // Null until Initialize has run InitializeRevitData.
            get { return _RevitVendorDescription; }
        }

        /// <summary>
        /// Default name of an <see cref="AnnotationSymbol"/> that is used to mark calculation points
        /// </summary>
        public static string DefaultCalcPointsName
        {
            get { return "Calculation Points"; }
        }

        private static string _ProductNameId;

        /// <summary>
        /// Product Name + Product Version
        /// </summary>
        public static string ProductNameId
        {
            // Null until Initialize runs. Settings file locations, shared parameter file names,
            // folder names and working view names are all built from it, so it must be set before
            // any settings provider is created.
            get { return _ProductNameId; }
        }

        /// <summary>
        /// Product Name + Assembly Release + Assembly Version 
        /// <para>ELUMTools 2</para>
        /// <para>ELUMTools 2 Release 80</para>
        /// </summary>
        public static string ProductFullName
        {
            // Reads AssemblyFileVersion, so it throws a NullReferenceException if read before
            // Initialize has set the version.
            get { return $"{ProductNameId} {AssemblyFileVersion.Major} Release {AssemblyFileVersion.Minor}"; }
        }

        /// <summary>
        /// Product Name + Assembly Release
        /// <para>ELUMTools 2</para>
        /// </summary>
        public static string ProductNameMajorVersion
        {
            get { return $"{ProductNameId} {AssemblyFileVersion.Major}"; }
        }

        /// <summary>
        /// Product Name + Entire Assembly Version
        /// <para>ELUMTools 2.0.80.0</para>
        /// </summary>
        public static string ProductNameFullVersion
        {
            get { return $"{ProductNameId} {AssemblyFileVersion}"; }
        }

        private static string _RevitAddInId;

        /// <summary>
        /// Unique identifier assigned to each add-in by its vendor
        /// <para>ELUMTools9</para>
        /// <para>ELUMTools10</para>
        /// </summary>
        public static string RevitAddInId
        {
            get { return _RevitAddInId; }
        }

        /// <summary>
        /// Example: 2022
        /// </summary>
        public static string RevitVersion
        {
            // Feeds the add-in folder path and the help URL, so both follow the assembly's major
            // version.
            get { return AssemblyFileVersion.Major.ToString(); }
        }

        /// <summary>
        /// Minimum version of Lighting Toolbox that ELUMTools is expecting to work with
        /// </summary>
        public static Version MinimumPhotometricToolboxVersion
        {
            // A new Version instance is made on each read, so comparisons must use Version's
            // operators rather than reference equality.
            get { return new Version( "1.80" ); }
        }

        /// <summary>
        /// The currently selected element in the Revit application.
        /// 
        /// If this value is not null, the element's contents will be added to the resulting debug report.
        /// </summary>
        public static Element DebugElement { get; set; }

        #endregion

        #region License Definitions

        /// <summary>
        /// The BaseLicense manages a single license throughout the entire lifetime of ELUMTools.
        /// </summary>
        public static License License
        {
            // Synchronized on a static member locks on the type, so reads and writes of the
            // license are serialized with each other.
            [MethodImpl( MethodImplOptions.Synchronized )]
            get { return _License; }
            [MethodImpl( MethodImplOptions.Synchronized )]
            set
            {
                // Unsubscribing before the swap keeps exactly one handler, on the current license
                // only. Assigning the same instance again removes the handler and then re-adds it,
                // so it is never attached twice. Assigning null just detaches it.
                if ( _License is not null )
                    _License.LicenseChanged -= License_LicenseChanged;
                _License = value;
                if ( _License is not null )
                    _License.LicenseChanged += License_LicenseChanged;
            }
        }

        private static License _License;

        /// <summary>
        /// License changed behavior must be set explicitly. The parameter should be the License object,
        /// which needs to be initialized with a <see cref="License.LicensedProduct"/>.
        /// </summary>
        private static Action<License> LicenseChangedBehavior;

        /// <summary>
        /// Every ELUMTools or ELUMTools product needs to set its behavior for when license settings change. This
        /// method must be called to set this behavior.
        /// </summary>
        /// <param name="action"></param>
        private static void DefineLicenseChangedBehavior( Action<License> action )
        {
            // Called from InitializeAddinData, which runs before InitializeOther assigns License,
            // so the callback is already stored when the first LicenseChanged event can arrive.
            LicenseChangedBehavior = action;
        }

        /// <summary>
        /// All products receive this callback when license settings change.
        /// </summary>
        private static void License_LicenseChanged( object? sender, EventArgs e )
        {
            // Passes the License property rather than the sender, so the callback always receives
            // whichever license this class holds at that moment.
            LicenseChangedBehavior.Invoke( License );
        }

        #endregion

        #region Initialize

        /// <summary>
        /// Launch the newsreel
        /// </summary>
        private static void LaunchNewsreel()
        {
            // Reads License.InstallationId, so it is only called after InitializeOther has created
            // and loaded the license.
            Newsreel.Launch( Newsreel.Mode.Active, License.InstallationId );
        }

        /// <summary>
        /// Initialize Application Data
        /// </summary>
        /// <param name="vendorDescription">Name of the developer of the Revit add-in</param>
        /// <param name="productNameId">Product</param>
        /// <param name="revitAddinId">Unique string that identifies a Revit add-in by its vendor</param>
        /// <param name="applicationVersion">The entire version of the Revit add-in</param>
        /// <param name="assemblyDataLocation">Revit add-in assembly data </param>
        public static void Initialize( string vendorDescription, string productNameId, string revitAddinId, Version applicationVersion, string assemblyDataLocation, Valrefen.Licensing.LicensedProduct product, Valrefen.Licensing.RenewalMode renewalMode, Action<License> licenseChangeBehavior )
        {
            // The order matters. The identity strings and the version are read by the license, the
            // settings providers and the exception settings, and all of those are created in
            // InitializeOther.
            InitializeRevitData( vendorDescription, productNameId, revitAddinId );
            InitializeAddinData( applicationVersion, assemblyDataLocation, product, renewalMode, licenseChangeBehavior );
            InitializeOther();
        }

        /// <summary>
        /// Initialize data required by the Revit API
        /// </summary>
        /// <param name="vendorDescription"></param>
        /// <param name="productNameId"></param>
        /// <param name="revitAddinId"></param>
        private static void InitializeRevitData( string vendorDescription, string productNameId, string revitAddinId )
        {
            _RevitVendorDescription = vendorDescription;
            _ProductNameId = productNameId;
            _RevitAddInId = revitAddinId;
        }

        /// <summary>
        /// Initialize required add-in data
        /// </summary>
        /// <param name="applicationVersion">The entire version of the Revit add-in</param>
        /// <param name="assemblyDataLocation">The file name and path of the assembly of the Revit add-in</param>
        private static void InitializeAddinData( Version applicationVersion, string assemblyDataLocation, Valrefen.Licensing.LicensedProduct product, Valrefen.Licensing.RenewalMode mode, Action<License> licenseChangeBehavior )
        {
            AssemblyLocation = assemblyDataLocation;
            AssemblyFileVersion = applicationVersion;
            LicensedProduct = product;
            RenewalMode = mode;
            DefineLicenseChangedBehavior( licenseChangeBehavior );
        }

        /// <summary>
        /// Perform other initialization
        /// </summary>
        private static void InitializeOther()
        {
            // An exception here skips every remaining step and is only logged. A failure can
            // therefore leave Settings, FileSystem or the OpenGL options unset without stopping
            // the add-in from loading.
            try
            {
                Valrefen.UI.Globals.EnableDefaultShowExceptionCallback();
                Valrefen.UI.Globals.EnableDefaultValrefenProfilerShowReportCallback();

                // The license is created before the exception settings because the
                // ExceptionSettings setter reads License.InstallationId. The executable name comes
                // from the host process, for example Revit.exe when running inside Revit.
                License = new License( LicensedProduct, AssemblyFileVersion, RenewalMode, Process.GetCurrentProcess().ProcessName + ".exe" );
                License.LoadExisting();
                License.CheckForUpdatesAndValidateVersion();

                // The provider's file location is built from CompanyNameId, ProductNameId and the
                // version, all set earlier. Loading through the property setter also rebuilds the
                // global exception reporting settings.
                _ExceptionSettingsProvider = GetSettingsProvider<ExceptionSettings>( ElumToolsSettingsType.ExceptionSettings );
                ExceptionSettings = ExceptionSettingsProvider.Load();

                // Assigning Settings also creates FileSystem, which AutomaticFileSystemCleanup
                // uses a few lines later.
                _SettingsProvider = GetSettingsProvider<ApplicationSettings>( ElumToolsSettingsType.ApplicationSettings );
                Settings = _SettingsProvider.Load();

                // Copies loaded settings into static switches of the geometry and OpenGL
                // libraries, so these lines must follow the Settings load.
                RegionBoolean.Mode = Settings.Calculation.AdvancedGeometry.PolygonMergingMode;

                CanvasOpenGL.LegacyOpenGL = Settings.LegacyOpenGL;

                AutomaticFileSystemCleanup();

                LaunchNewsreel();

                Application.EnableVisualStyles();
                // The mode is written only when it differs from the saved setting, so an unchanged
                // mode is left untouched.
                var debugOpenGL = new Valrefen.Graphics.DebugOpenGL( ProductNameFullVersion );
                if ( debugOpenGL.Mode != Settings.DebugModeOpenGL )
                {
                    debugOpenGL.Mode = Settings.DebugModeOpenGL;
                }
            }
            catch ( Exception ex )
            {
                // ProductNameId is set before this method runs, so the log message names the
                // product.
                ex.Log( "Could not initialize {0}.", ProductNameId );
            }
        }

        /// <summary>
        /// $@"Autodesk\Revit\Addins\{RevitVersion}\"
        /// </summary>
        public static string RevitAddInRelativePath
        {
            // Example: with RevitVersion "2024" this yields Autodesk\Revit\Addins\2024\ with a
            // trailing separator. Callers combine it with a root folder such as the common
            // application data folder.
            get { return string.Format( @"Autodesk\Revit\Addins\{0}\", RevitVersion ); }
        }

        public static string ErrorReportingUrl
        {
            get { return @"https://register.example/ETStackTracePost.php"; }
        }

        public static string ErrorReportingKey
        {
            get { return "ERROR_REPORTING_KEY_PLACEHOLDER"; }
        }

        /// <summary>
        /// $"!ELUMTools.Bundle"
        /// </summary>
        private static string ProgramFilesFolderName
        {
            // Example: product name "Tools" gives "!Tools.Bundle".
            get { return "!" + ProductNameId + ".Bundle"; }
        }

        public static string ProductDocumentationFolderPath
        {
            get
            {
                // Path.GetDirectoryName drops the file name from the assembly path, so this is a
                // Documentation folder beside the assembly.
                return Path.Combine( Path.GetDirectoryName( AssemblyLocation ), "Documentation" );
            }
        }

        public static ValrefenHelpTopicProvider GetHelpTopicProvider( ElumToolsHelpId topicId )
        {
            // Before Settings is loaded, or if loading failed, local help is passed as off.
            return new ValrefenHelpTopicProvider( (int)topicId, HelpWebUrl, HelpLocalPath, Settings is not null && Settings.UseLocalHelp );
        }

        public static ContextualHelp GetRevitContextualHelp( ElumToolsHelpId topicId )
        {
            var provider = GetHelpTopicProvider( topicId );
            // The Revit ChmFile help type receives the provider's TopicUrl, built from the web
            // URL, the local path and the local-help flag passed above.
            return new ContextualHelp( ContextualHelpType.ChmFile, provider.TopicUrl );

        }

        private static string SharedParametersFileName
        {
            // Example: product name "Tools" gives "Tools Shared Parameters.txt".
            get { return ProductNameId + " Shared Parameters.txt"; }
        }

        public static FileInfo SharedParametersFileInfo
        {
            // Reads FileSystem, which exists only after Settings has been assigned. A new FileInfo
            // is created on each read.
            get { return new FileInfo( Path.Combine( FileSystem.ApplicationDataFolder.FullName, SharedParametersFolderName, SharedParametersFileName ) ); }
        }

        /// <summary>
        /// Not used
        /// </summary>
        private static string LicenseBannerImageFilePath
        {
            get { return Path.Combine( Path.GetDirectoryName( AssemblyLocation ), "Images", $"ElumTools_LicenseBanner.jpg" ); }
        }

        public static string HelpWebUrl
        {
            // The Revit version is part of the address, so each major version gets its own help
            // pages.
            get { return "https://help.example/docs/" + RevitVersion + "/Default_CSH.htm"; }
        }

        public static string HelpLocalPath
        {
            get { return Path.Combine( ProductDocumentationFolderPath, "ElumTools_Help.chm" ); }
        }

        public static string LuminaireFamiliesFolderPath
        {
            // The relative part uses backslash separators, which fits the Windows-only platform
            // attribute on this class.
            get { return Path.Combine( System.IO.Path.GetDirectoryName( AssemblyLocation ), LuminaireFamiliesRelativeFolderPath ); }
        }


        /// <summary>
        /// C:\ProgramData\Autodesk\Revit\Addins\<RevitVersion>\!ELUMTools.Bundle
        /// </summary>
        public static DirectoryInfo ElumToolsProgramFilesFolder
        {
            // With version 2024 and product "Tools", the path ends in
            // Autodesk\Revit\Addins\2024\!Tools.Bundle.
            get { return new DirectoryInfo( Path.Combine( Environment.GetFolderPath( Environment.SpecialFolder.CommonApplicationData ),
                RevitAddInRelativePath, ProgramFilesFolderName ) ); }
        }

        /// <summary>
        /// C:\ProgramData\Autodesk\Revit\Addins\<RevitVersion>\ELUMTools.Bundle.Addin
        /// </summary>
        public static FileInfo RevitAddInManifestFileInfo
        {
            get
            {
                // Path.ChangeExtension treats any text after the last dot of the product name as
                // an extension. "Tools" becomes "Tools.AddIn", but a name such as "Tools 2.5"
                // would become "Tools 2.AddIn".
                return new FileInfo( System.IO.Path.ChangeExtension( Path.Combine(
                    Environment.GetFolderPath( Environment.SpecialFolder.CommonApplicationData ),
                    RevitAddInRelativePath, ProductNameId ), ".AddIn" ) );
            }
        }

        /// <summary>
        /// {Product}_Illuminance
        /// </summary>
        /// <param name="view"></param>
        /// <returns></returns>
        public static string get_ElumToolsWorkingViewName( ElumToolsWorkingView view )
        {
            // The enum value is formatted by its member name, so renaming either the member or the
            // product changes the view name produced.
            return string.Format( "{0}_{1}", ProductNameId, view );
        }
        #endregion

        #region Folders

        private static void AutomaticFileSystemCleanup()
        {
            try
            {
                // Runs over the user's local temporary folder, subfolders included, in automatic
                // mode with a 30-day span. It needs FileSystem, so it runs only after Settings is
                // assigned. Its own catch keeps a cleanup failure from skipping the remaining
                // initialization steps.
                new ValrefenCleanUpFiles( FileSystem.UserLocalTemporaryFolder.FullName, includeSubfolders: true,
                    ValrefenCleanUpFiles.CleanUpFilesMode.Automatic, TimeSpan.FromDays( 30 ) ).PerformCleanup();
            }
            catch ( Exception ex )
            {
                ex.Log( "Failed to initialize file system cleanup." );
            }
        }

        /// <summary>
        /// General file access
        /// </summary>
        public static ValrefenFileSystem FileSystem { get; private set; }
        #endregion

        #region Settings

        private static ExceptionSettings _ExceptionSettings;
        public static ExceptionSettings ExceptionSettings
        {
            get { return _ExceptionSettings; }
            set
            {
                _ExceptionSettings = value;

                // Each assignment replaces the global exception settings. Both the new value and
                // License must be non-null here, since members of each are read.
                ValrefenExceptionSettings.Settings = new ValrefenExceptionSettings( ProductNameId, ProductFullName,
                    AssemblyFileVersion.ToString(), _ExceptionSettings.AutomaticallyReportExceptions,
                    ErrorReportingUrl, ErrorReportingKey, License.InstallationId );

                // Exceptions shown through the global exception settings use ExceptionForm.
                ValrefenExceptionSettings.ShowCallback = ExceptionForm.ShowException;
            }
        }

        private static ValrefenSettingsProvider<ExceptionSettings> _ExceptionSettingsProvider;
        public static ValrefenSettingsProvider<ExceptionSettings> ExceptionSettingsProvider
        {
            get { return _ExceptionSettingsProvider; }
        }

        private static ApplicationSettings _Settings;
        public static ApplicationSettings Settings
        {
            get { return _Settings; }
            set
            {
                _Settings = value;

                // Every assignment builds a new FileSystem from the file system section of the
                // settings, replacing the previous instance.
                FileSystem = new ValrefenFileSystem( CompanyNameId, ProductNameId, AssemblyFileVersion, Settings.FileSystem );

                // Writes the file system's own settings object back, so the settings that are
                // later saved match what FileSystem is using.
                _Settings.FileSystem = FileSystem.Settings;
            }
        }

        private static ValrefenSettingsProvider<ApplicationSettings> _SettingsProvider;
        public static ValrefenSettingsProvider<ApplicationSettings> SettingsProvider
        {
            get { return _SettingsProvider; }
        }

        public static ValrefenSettingsProvider<T> GetSettingsProvider<T>( ElumToolsSettingsType settings ) where T : new()
        {
            // The file location comes from GetSettingsProviderInfo. T needs a parameterless
            // constructor.
            return new ValrefenSettingsProvider<T>( GetSettingsProviderInfo( settings ) );
        }

        public static ValrefenSettingsProviderInfo GetSettingsProviderInfo( this ElumToolsSettingsType settings )
        {
            // All settings files share a "Settings" subfolder keyed by company, product and
            // version; only the file name differs by type.
            return new ValrefenSettingsProviderInfo( CompanyNameId, ProductNameId,
                AssemblyFileVersion, "Settings", GetSettingsFileName( settings ), true );
        }

        private static string GetSettingsFileName( ElumToolsSettingsType settings )
        {
            // Changing any returned name makes the provider look for a different file, so
            // previously saved settings would not be found. Most names equal the member name plus
            // ".settings", but GlossinessForm maps to "GlossyForm.settings".
            switch ( settings )
            {
                case ElumToolsSettingsType.ExceptionSettings:
                    return "ExceptionSettings.settings";
                case ElumToolsSettingsType.ApplicationSettings:
                    return "ApplicationSettings.settings";
                case ElumToolsSettingsType.CalculationViewerSettings:
                    return "CalculationViewerSettings.settings";
                case ElumToolsSettingsType.LayoutAssistantSettings:
                    return "LayoutAssistantSettings.settings";
                case ElumToolsSettingsType.RecentColors:
                    return "RecentColors.settings";
                case ElumToolsSettingsType.FavoriteColors:
                    return "FavoriteColors.settings";
                case ElumToolsSettingsType.ColorSelectorForm:
                    return "ColorSelectorForm.settings";
                case ElumToolsSettingsType.ColorBleedForm:
                    return "ColorBleedForm.settings";
                case ElumToolsSettingsType.SpecularityForm:
                    return "SpecularityForm.settings";
                case ElumToolsSettingsType.GlossinessForm:
                    return "GlossyForm.settings";
                case ElumToolsSettingsType.LuminanceCalculatorForm:
                    return "LuminanceCalculatorForm.settings";
                case ElumToolsSettingsType.LuminaireManagerForm:
                    return "LuminaireManagerForm.settings";
                case ElumToolsSettingsType.LightLossFactorsForm:
                    return "LightLossFactorsForm.settings";
                case ElumToolsSettingsType.MaterialMapForm:
                    return "MaterialMapForm.settings";
                case ElumToolsSettingsType.MaterialsListForm:
                    return "MaterialsListForm.settings";
                case ElumToolsSettingsType.CalcPointsForm:
                    return "CalcPointsForm.settings";
                case ElumToolsSettingsType.CalcPointsWorkplane:
                    return "CalcPointsWorkplane.settings";
                case ElumToolsSettingsType.CalcPointsGeneral:
                    return "CalcPointsGeneral.settings";
                case ElumToolsSettingsType.CalcPointsProjected:
                    return "CalcPointsProjected.settings";
                case ElumToolsSettingsType.CalcPointsTopography:
                    return "CalcPointsTopography.settings";
                case ElumToolsSettingsType.CalcPointsStairs:
                    return "CalcPointsStairs.settings";
                case ElumToolsSettingsType.HeliosViewerForm:
                    return "HeliosViewerForm.settings";
                case ElumToolsSettingsType.FtpManagerForm:
                    return "FtpManagerForm.settings";
                case ElumToolsSettingsType.WeatherSiteManagerForm:
                    return "WeatherSiteManagerForm.settings";
                case ElumToolsSettingsType.WeatherStationManagerForm:
                    return "WeatherStationManagerForm.settings";
                case ElumToolsSettingsType.DaylightingForm:
                    return "DaylightingForm.settings";
                case ElumToolsSettingsType.LayoutAssistantSelectionForm:
                    return "LayoutAssistantSelectionForm.settings";
                case ElumToolsSettingsType.RenderingManagerForm:
                    return "RenderingManagerForm.settings";
                case ElumToolsSettingsType.CreateScheduleForm:
                    return "CreateScheduleForm.settings";
                case ElumToolsSettingsType.CalculateViewsForm:
                    return "CalculateViewsForm.settings";
                case ElumToolsSettingsType.CreateDaylightingViewsForm:
                    return "CreateDaylightingViewsForm.settings";
                case ElumToolsSettingsType.CalcPoints:
                case ElumToolsSettingsType.CalcPointsFace:
                case ElumToolsSettingsType.DefaultCalcPointsSettings:
                case ElumToolsSettingsType.FacadeCalcPointsSettings:
                case ElumToolsSettingsType.FaceHostedCalcPointsGrid:
                case ElumToolsSettingsType.FaceHostedCalcPointsSettings:
                case ElumToolsSettingsType.FalseColor:
                case ElumToolsSettingsType.LinkedCalcpoints:
                case ElumToolsSettingsType.Luminaires:
                case ElumToolsSettingsType.PipeCalcPoints:
                case ElumToolsSettingsType.ProjectedPoints:
                case ElumToolsSettingsType.ProjectionCalcPointsSettings:
                case ElumToolsSettingsType.RoadwayCalcPointsSettings:
                case ElumToolsSettingsType.SelectViewsForm:
                case ElumToolsSettingsType.UserInterface:
                    // Example: FalseColor gives "FalseColor.settings". Renaming one of these
                    // members also renames its file.
                    return $"{settings}.settings";
                default:
                    // Types not listed here give null, which is passed on as the file name.
                    return null;
            }
        }
        #endregion

        #region Resources

        /// <summary>
        /// Find a string in the general text resources
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public static string GetResource( string key )
        {
            // ResourceManager.GetString uses the current UI culture and returns null for a key it
            // does not find.
            return GeneralText.ResourceManager.GetString( key );
        }
        #endregion

        #region Dialog Settings

        /// <summary>
        /// Retrieve user settings from DialogSettings
        /// </summary>
        /// <param name="Key">Setting name.</param>
        /// <returns></returns>

        public static object get_DialogSetting( string Key )
        {
            try
            {
                // Indexing the settings with an undefined key throws. That failure and any other
                // are logged and turned into null, so callers must handle a null result.
                return DialogSettings.Default[ Key ];
            }
            catch ( Exception ex )
            {
                ex.Log( "Could not get '{0}' setting.", Key );
                return null;
            }
        }

        public static void set_DialogSetting( string Key, object value )
        {
            try
            {
                // Saves immediately after each change, so every call writes the settings file.
                // Failures are logged and not rethrown.
                DialogSettings.Default[ Key ] = value;
                DialogSettings.Default.Save();
            }
            catch ( Exception ex )
            {
                ex.Log( "Could not set '{0}' setting to '{1}'.", Key, value.ToString() );
            }
        }
        #endregion
    }
}
