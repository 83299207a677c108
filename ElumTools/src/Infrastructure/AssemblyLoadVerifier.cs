/*
 * Checks whether expected DLL files sit beside the running assembly, without loading them, and
 * records which were found and which were not. A single shared instance comes from GetInstance.
 * VerifyCoreAssemblies checks a short core list and VerifyWithDetails checks the full list, and
 * both clear and refill the same two name lists. The list readers and the core-file queries only
 * report what the most recent verify call recorded, so a verify call must come first or they see
 * empty lists. Dispose drops the lists, and DisposeInstance also forgets the shared instance.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace ElumTools.Infrastructure
{
    /// <summary>
    /// Singleton class for verifying core DLL file existence at startup.
    /// Releases its resources through the Dispose pattern.
    /// </summary>
    public sealed class AssemblyLoadVerifier : IDisposable
    {
        /// <summary>
        /// Shared instance; it stays null until GetInstance first runs and is reset to null by
        /// DisposeInstance.
        /// </summary>
        private static AssemblyLoadVerifier? _instance;
        private bool _disposed = false;
        /// <summary>
        /// Holds file names with the ".dll" suffix, such as "Valrefen.UI.dll", as written by the
        /// last verify call; Dispose sets it to null.
        /// </summary>
        private List<string> _missingAssemblies;
        private List<string> _loadedAssemblies;

        // Core assemblies that must exist
        private static readonly string[] ExpectedCoreAssemblies = new[]
        {
            "ElumTools",
            "Valrefen.Core",
            "Valrefen.Graphics",
            "Valrefen.Helios",
            "Valrefen.HeliosViewer",
            "Valrefen.Licensing",
            "Valrefen.Revit",
            "Valrefen.UI",
            "Valrefen.WeatherData",
            "QuavoTia5",
            "ValrefenInfoNet",
            "Newtonsoft.Json",
            "DotNetZip",
            "MoreLinq",
            "OpenTK",
            "OpenTK.GLControl"
        };

        // All expected DLL files
        private static readonly string[] AllExpectedDlls = new[]
        {
            // Core
            "ElumTools.dll",
            "Valrefen.Core.dll",
            "Valrefen.Graphics.dll",
            "Valrefen.Helios.dll",
            "Valrefen.HeliosViewer.dll",
            "Valrefen.Licensing.dll",
            "Valrefen.Revit.dll",
            "Valrefen.UI.dll",
            "Valrefen.WeatherData.dll",
            "QuavoTia5.dll",
            "ValrefenInfoNet.dll",
            // Dependencies
            "AdWindows.dll",
            "Antlr3.Runtime.dll",
            "CommunityToolkit.Mvvm.dll",
            "ComplexA5.PolyBoolean.c30.dll",
            "dotnetCharting.WinForms.dll",
            "DotNetZip.dll",
            "GeoAPI.CoordinateSystems.dll",
            "GeoAPI.dll",
            "JetBrains.Annotations.dll",
            "Microsoft.Win32.SystemEvents.dll",
            "MoreLinq.dll",
            "NCalc.dll",
            "NetTopologySuite.CoordinateSystems.dll",
            "NetTopologySuite.dll",
            "Newtonsoft.Json.dll",
            "OpenTK.dll",
            "OpenTK.GLControl.dll",
            "Poly2Tri.dll",
            "SevenZipSharp.dll",
            "SixLabors.Core.dll",
            "SixLabors.Fonts.dll",
            "SixLabors.ImageSharp.dll",
            "SixLabors.ImageSharp.Drawing.dll",
            "SixLabors.Shapes.dll",
            "SixLabors.Shapes.Text.dll",
            "System.Drawing.Common.dll",
            "System.Management.dll",
            "System.Security.Permissions.dll",
            "System.Windows.Extensions.dll",
            "Triangle.dll",
            // DevExpress
            "DevExpress.Data.v23.2.dll",
            "DevExpress.Utils.v23.2.dll",
            "DevExpress.XtraBars.v23.2.dll",
            "DevExpress.XtraEditors.v23.2.dll",
            "DevExpress.XtraGrid.v23.2.dll",
            "DevExpress.XtraLayout.v23.2.dll",
            "DevExpress.XtraPrinting.v23.2.dll",
            "DevExpress.XtraReports.v23.2.dll",
            "DevExpress.XtraRichEdit.v23.2.dll",
            "DevExpress.XtraSpreadsheet.v23.2.dll",
            "DevExpress.XtraTreeList.v23.2.dll",
            "DevExpress.XtraCharts.v23.2.dll"
        };

        /// <summary>
        /// Private, so GetInstance is the only way to obtain an object; both lists start empty, so
        /// queries made before any verify call report nothing missing.
        /// </summary>
        private AssemblyLoadVerifier()
        {
            _missingAssemblies = new List<string>();
            _loadedAssemblies = new List<string>();
        }

        /// <summary>
        /// Singleton instance accessor method.
        /// </summary>
        public static AssemblyLoadVerifier GetInstance()
        {
            // Builds the instance on the first call and returns that same one on later calls until
            // DisposeInstance clears it.
            return (_instance ??= new AssemblyLoadVerifier());
        }

        /// <summary>
        /// Checks the existence of core DLLs.
        /// Only checks file existence, does not use Assembly.Load.
        /// </summary>
        public bool VerifyCoreAssemblies()
        {
            if (_disposed)
            {
                _instance = new AssemblyLoadVerifier();
            }

            string addinDirectory;

            // Any exception from reading the assembly location counts as a failed check and
            // returns false rather than propagating.
            try
            {
                // Get the executing assembly's location directory instead of BaseDirectory
                // This ensures we check DLLs in the add-in directory, not the Revit directory
                var executingAssemblyLocation = Assembly.GetExecutingAssembly().Location;
                addinDirectory = Path.GetDirectoryName(executingAssemblyLocation);
            }
            catch (Exception)
            {
                return false;
            }

            // An empty location, as for an assembly without a file path, or a path with no
            // directory part leaves nowhere to look, so the check fails instead of probing
            // relative paths.
            if (string.IsNullOrEmpty(addinDirectory))
            {
                return false;
            }

            // Both lists are cleared so results from an earlier call, including a
            // VerifyWithDetails run, do not mix with this one.
            _missingAssemblies.Clear();
            _loadedAssemblies.Clear();

            foreach (var assemblyName in ExpectedCoreAssemblies)
            {
                // Core entries are stored without an extension, so ".dll" is appended here;
                // "OpenTK.GLControl" becomes "OpenTK.GLControl.dll" and is looked up in the add-in
                // directory.
                var dllFileName = assemblyName + ".dll";
                var dllPath = Path.Combine(addinDirectory, dllFileName);

                if (File.Exists(dllPath))
                {
                    _loadedAssemblies.Add(dllFileName);
                }
                else
                {
                    _missingAssemblies.Add(dllFileName);
                }
            }

            // True only when every one of the 16 core files exists; if only Valrefen.UI.dll is
            // absent, the missing list holds that one name and the result is false.
            var allCoreFilesFound = _missingAssemblies.Count == 0;

            return allCoreFilesFound;
        }

        /// <summary>
        /// Full check including all DLLs (only checks file existence).
        /// </summary>
        public bool VerifyWithDetails()
        {
            if (_disposed)
            {
                _instance = new AssemblyLoadVerifier();
            }

            string addinDirectory;

            try
            {
                var executingAssemblyLocation = Assembly.GetExecutingAssembly().Location;
                addinDirectory = Path.GetDirectoryName(executingAssemblyLocation);
            }
            catch (Exception)
            {
                return false;
            }

            // Unlike the core check, this path also requires the directory itself to exist.
            if (string.IsNullOrEmpty(addinDirectory) || !Directory.Exists(addinDirectory))
            {
                return false;
            }

            _missingAssemblies.Clear();
            _loadedAssemblies.Clear();

            // Walks all 53 names, which include every core file with its ".dll" suffix, so the
            // core-file queries below also work after this call.
            foreach (var dllFileName in AllExpectedDlls)
            {
                try
                {
                    var dllPath = Path.Combine(addinDirectory, dllFileName);

                    if (File.Exists(dllPath))
                    {
                        _loadedAssemblies.Add(dllFileName);
                    }
                    else
                    {
                        _missingAssemblies.Add(dllFileName);
                    }
                }
                catch (Exception)
                {
                    // A failure while building or probing one path marks that file missing and
                    // lets the loop continue with the rest.
                    _missingAssemblies.Add(dllFileName);
                }
            }

            // Any one absent file among the 53, core or dependency, makes the result false.
            return _missingAssemblies.Count == 0;
        }

        /// <summary>
        /// Gets the list of missing files.
        /// </summary>
        public IReadOnlyList<string>? GetMissingAssemblies()
        {
            if (_disposed) return null;
            // The returned wrapper is a read-only view over the live list, so a later verify call
            // changes what a caller holding it sees.
            return _missingAssemblies?.AsReadOnly();
        }

        /// <summary>
        /// Gets the list of loaded files.
        /// </summary>
        public IReadOnlyList<string>? GetLoadedAssemblies()
        {
            if (_disposed) return null;
            return _loadedAssemblies?.AsReadOnly();
        }

        /// <summary>
        /// Releases resources.
        /// </summary>
        public void Dispose()
        {
            // A second call does nothing, because the flag is already set.
            if (_disposed) return;

            _missingAssemblies?.Clear();
            _missingAssemblies = null;
            _loadedAssemblies?.Clear();
            _loadedAssemblies = null;

            // From here on the list readers return null and the core-file queries return false or
            // an empty list.
            _disposed = true;
        }

        /// <summary>
        /// Releases singleton resources on application exit.
        /// </summary>
        public static void DisposeInstance()
        {
            // Disposes the current instance, if any, and clears the field so the next GetInstance
            // call builds a fresh object with empty lists.
            _instance?.Dispose();
            _instance = null;
        }

        /// <summary>
        /// Returns the expected number of DLLs.
        /// </summary>
        public static int GetExpectedDllCount()
        {
            // Counts the full list used by VerifyWithDetails, not the core list; the value is 53.
            return AllExpectedDlls.Length;
        }

        /// <summary>
        /// Gets the list of expected DLL file names.
        /// </summary>
        public static IReadOnlyList<string> GetExpectedDllList()
        {
            // The array itself is returned through the read-only interface, in the order it is
            // declared.
            return AllExpectedDlls;
        }

        /// <summary>
        /// Checks if critical core files are missing.
        /// </summary>
        public bool HasCriticalFilesMissing()
        {
            // Returns false after Dispose and also when no verify call has run yet, since the
            // missing list is then empty.
            if (_disposed || _missingAssemblies == null) return false;

            foreach (var coreAssembly in ExpectedCoreAssemblies)
            {
                var dllFileName = coreAssembly + ".dll";
                // The name is rebuilt with ".dll" so it matches the form the verify methods
                // stored; the loop stops at the first core name found missing.
                if (_missingAssemblies.Contains(dllFileName))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Gets the list of missing core files.
        /// </summary>
        public IReadOnlyList<string> GetMissingCoreFiles()
        {
            // A fresh empty list is returned rather than null, so callers can iterate without a
            // null check.
            if (_disposed || _missingAssemblies == null) return new List<string>().AsReadOnly();

            // Results follow the order of the core list, not the order in which files were found
            // missing; if "QuavoTia5.dll" and "ElumTools.dll" are both missing, ElumTools.dll
            // comes first.
            var result = new List<string>();
            foreach (var coreAssembly in ExpectedCoreAssemblies)
            {
                var dllFileName = coreAssembly + ".dll";
                if (_missingAssemblies.Contains(dllFileName))
                {
                    result.Add(dllFileName);
                }
            }

            return result.AsReadOnly();
        }
    }
}
