/*
 * Bootstraps a Revit add-in by loading its real application through reflection instead of a
 * compile-time reference. OnStartup first preloads the assemblies in the loader's own directory,
 * then loads ElumTools.dll, creates ElumToolsApplication and invokes its OnStartup. The instance
 * and its OnShutdown method are kept in fields so that OnShutdown can forward to them later.
 */
using System;
using System.IO;
using System.Runtime.Versioning;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;

namespace ElumTools.Loader;

/// <summary>
/// Thin bootstrap external application. On <see cref="OnStartup"/> it loads the
/// bundle's assemblies into the default load context, then loads the real
/// <c>ElumTools.dll</c> and forwards startup and shutdown to its
/// <c>ElumTools.ElumToolsApplication</c> via reflection.
/// </summary>
[Transaction(TransactionMode.Manual)]
[SupportedOSPlatform("windows")]
public class ElumToolsLoader : IExternalApplication
{
    /// <summary>
    /// Both stay null if startup fails before they are set, and OnShutdown then returns Succeeded
    /// without forwarding.
    /// </summary>
    private object? _realApp;
    private System.Reflection.MethodInfo? _onShutdown;

    public Result OnStartup(UIControlledApplication application)
    {
        try
        {
            string bundleDir = Path.GetDirectoryName(typeof(ElumToolsLoader).Assembly.Location)!;
            // Runs first, so the bundle's other assemblies are already loaded when ElumTools.dll
            // is loaded.
            PreLoadBundleAssemblies(bundleDir);

            string appAssemblyPath = Path.Combine(bundleDir, "ElumTools.dll");
            if (!File.Exists(appAssemblyPath))
            {
                TaskDialog.Show("ElumTools Loader", $"Cannot find ElumTools.dll at expected path:\n{appAssemblyPath}");
                return Result.Failed;
            }

            var assembly = System.Reflection.Assembly.LoadFrom(appAssemblyPath);
            Type appType = assembly.GetType("ElumTools.ElumToolsApplication")
                ?? throw new InvalidOperationException("Type ElumTools.ElumToolsApplication not found in ElumTools.dll.");
            _realApp = Activator.CreateInstance(appType)!;
            // A missing OnShutdown is allowed and leaves this null, while a missing OnStartup is
            // treated as an error.
            _onShutdown = appType.GetMethod("OnShutdown", new[] { typeof(UIControlledApplication) });
            var onStartup = appType.GetMethod("OnStartup", new[] { typeof(UIControlledApplication) })
                ?? throw new InvalidOperationException("Method OnStartup not found on ElumToolsApplication.");
            return (Result)onStartup.Invoke(_realApp, [application])!;
        }
        catch (Exception ex)
        {
            // Invoke wraps exceptions thrown inside the target method in
            // TargetInvocationException, so the inner exception is shown to give the real cause.
            var inner = ex is System.Reflection.TargetInvocationException tie && tie.InnerException is not null
                ? tie.InnerException
                : ex;
            TaskDialog.Show("ElumTools Loader Error", $"Failed to start ElumTools.\n\n{inner.GetType().Name}: {inner.Message}\n\n{inner.StackTrace}");
            return Result.Failed;
        }
    }

    public Result OnShutdown(UIControlledApplication application)
    {
        try
        {
            return _onShutdown is not null && _realApp is not null
                ? (Result)_onShutdown.Invoke(_realApp, [application])!
                : Result.Succeeded;
        }
        catch
        {
            // Exceptions from the forwarded shutdown are not shown; they are reported only as
            // Failed.
            return Result.Failed;
        }
    }

    /// <summary>
    /// Loads every bundle-local assembly before <c>ElumTools.dll</c> is loaded, except those
    /// already loaded by name (the host's Revit API). Assemblies that fail to load are skipped.
    /// </summary>
    private static void PreLoadBundleAssemblies(string bundleDir)
    {
        // Names are compared case-insensitively, so Foo.dll is skipped when an assembly named foo
        // is already loaded.
        var loaded = new HashSet<string>(AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetName().Name), StringComparer.OrdinalIgnoreCase);
        foreach (var dll in Directory.GetFiles(bundleDir, "*.dll").Where(f => !loaded.Contains(Path.GetFileNameWithoutExtension(f))))
        {
            try
            {
                // A file that fails to load throws here and is skipped, so the remaining files are
                // still loaded.
                System.Reflection.Assembly.LoadFrom(dll);
            }
            catch
            {
            }
        }
    }
}
