using System;
using Valrefen.Core.Serialization;
using Valrefen.Helios;

namespace Valrefen.HeliosViewer;

/// <summary>
/// Builds the presenter and all of its dependencies in one place, so callers never wire them up by
/// hand.
/// </summary>
public class BatchCalculationFactory
{
    /// <summary>
    ///     Creates a fully configured BatchCalculationPresenter with all dependencies injected
    /// </summary>
    /// <param name="view">The view implementation</param>
    /// <param name="heliosViewerSettingsPath">Path to HeliosViewerSettings.xml</param>
    /// <returns>Configured presenter with injected dependencies</returns>
    public static BatchCalculationPresenter CreatePresenter(IBatchCalculationView view,
        string heliosViewerSettingsPath)
    {
        // Only the view is checked here; a null settings path is passed on to the viewer service
        // unchecked.
        if (view == null)
            throw new ArgumentNullException(nameof(view));

        // Create factory services and infrastructure
        var taskSerializer = CreateTaskSerializer();
        // The serializer must exist before the task service, and the task service before the
        // model, because each is built from the one before it.
        var taskManagementService = CreateTaskManagementService(taskSerializer);
        var model = CreateModel(taskManagementService);

        // HeliosEnvironmentManager is not static, so we need to create an instance
        var heliosEnvironmentManager = new HeliosEnvironmentManager();

        // The settings path is only used by the viewer service.
        var viewerService = CreateViewerService(heliosViewerSettingsPath);

        // Create row state manager
        var rowStateManager = new RowStateManager(view);

        // Create and return the fully configured presenter
        var presenter = new BatchCalculationPresenter(
            view,
            model,
            taskManagementService,
            rowStateManager,
            viewerService,
            heliosEnvironmentManager
        );

        // The row state manager and the presenter share the same view instance.
        return presenter;
    }

    /// <summary>
    ///     Factory method to create task serializer with configuration
    /// </summary>
    public static ValrefenDataContractSerializer<CalculationTask> CreateTaskSerializer()
    {
        // PropagateExceptions is on, so serialization failures surface to the caller instead of
        // being swallowed inside the serializer.
        return new ValrefenDataContractSerializer<CalculationTask>
        {
            PropagateExceptions = true
        };
    }

    /// <summary>
    ///     Factory method to create model with injected dependencies
    /// </summary>
    public static IBatchCalculationModel CreateModel(ITaskManagementService taskManagementService)
    {
        // The model loads each row's task through the service it is given here.
        return new BatchCalculationModel(taskManagementService);
    }

    /// <summary>
    ///     Factory method to create task management service
    /// </summary>
    public static ITaskManagementService CreateTaskManagementService(
        ValrefenDataContractSerializer<CalculationTask> taskSerializer)
    {
        return new TaskManagementService(taskSerializer);
    }

    /// <summary>
    ///     Factory method to create viewer service
    /// </summary>
    public static IBatchCalculationViewerService CreateViewerService(string heliosViewerSettingsPath)
    {
        return new BatchCalculationViewerService(heliosViewerSettingsPath);
    }
}
