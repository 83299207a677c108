using System;
using System.Collections.Generic;

namespace Valrefen.HeliosViewer;

/// <summary>
///     Represents the model available and closed states that affects export actions.
/// </summary>
public class ModelStatusState
{
    private readonly Action<string>? _onStatusChanged;
    /// <summary>
    /// The two modified flags are mutually exclusive; setting one to true clears the other.
    /// </summary>
    private bool _modelModifiedBlocked;
    private bool _modelModifiedNotBlocked;

    private bool _projectClosed;

    public ModelStatusState(Action<string>? onStatusChanged)
    {
        _onStatusChanged = onStatusChanged;
    }

    /// <summary>
    ///     Model modified, but export blocked.
    /// </summary>
    public bool ModelModifiedBlocked
    {
        get => _modelModifiedBlocked;
        set
        {
            if (_modelModifiedBlocked != value)
            {
                _modelModifiedBlocked = value;
                // The other field is cleared directly, so only one notification is raised.
                if (value) _modelModifiedNotBlocked = false;
                NotifyChanged();
            }
        }
    }

    /// <summary>
    ///     Model modified, but export not blocked.
    /// </summary>
    public bool ModelModifiedNotBlocked
    {
        get => _modelModifiedNotBlocked;
        set
        {
            if (_modelModifiedNotBlocked != value)
            {
                _modelModifiedNotBlocked = value;
                if (value) _modelModifiedBlocked = false;
                NotifyChanged();
            }
        }
    }

    /// <summary>
    ///     Model is open or closed.
    /// </summary>
    public bool ProjectClosed
    {
        get => _projectClosed;
        set
        {
            if (_projectClosed != value)
            {
                _projectClosed = value;
                NotifyChanged();
            }
        }
    }

    /// <summary>
    ///     Notify status change
    /// </summary>
    private void NotifyChanged()
    {
        // The callback receives the full combined message, not just the flag that changed.
        var message = GenerateMessage();
        _onStatusChanged?.Invoke(message);
    }

    /// <summary>
    ///     Actionable message based on active flags.
    /// </summary>
    public string GenerateMessage()
    {
        var messages = new List<string>();

        // The messages are joined with " | " behind a single "Alert: " prefix; for example,
        // blocked plus closed gives "Alert: <blocked> | <closed>".
        if (ModelModifiedBlocked)
            messages.Add(
                "Model modified. Export blocked. Re-export calculation sets from Revit and recalculate to get results.");
        if (ModelModifiedNotBlocked)
            messages.Add("Model modified. Export still available, but results may be outdated.");
        if (ProjectClosed)
            messages.Add("Project is closed. To export results, please open the model.");

        // No active flags gives an empty string, which clears the warning.
        if (messages.Count > 0) return "Alert: " + string.Join(" | ", messages);
        return string.Empty;
    }

    /// <summary>
    ///     Reset all model states to their default values.
    /// </summary>
    public void ClearAll()
    {
        // The fields are set directly, so only one notification is raised. It fires even when
        // nothing was set.
        _modelModifiedBlocked = false;
        _modelModifiedNotBlocked = false;
        _projectClosed = false;
        NotifyChanged();
    }

    /// <summary>
    ///     Reset only project-related flags.
    /// </summary>
    public void ClearProjectFlags()
    {
        // The modified flags are kept. This notifies even if the project was already open.
        _projectClosed = false;
        NotifyChanged();
    }
}
