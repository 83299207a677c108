namespace ElumTools;

/// <summary>
/// Holds the objects and the action which are kept while waiting for
/// a posted Revit command to finish.
/// </summary>
public class PostCommandManager
{
    public int WaitingForCommand;
    /// <summary>
    /// These objects are held until Action runs, so nothing is lost while control goes back to
    /// Revit.
    /// </summary>
    public IEnumerable<object> CachedObjects;
    public Func<bool> Action;

    public PostCommandManager(IEnumerable<object> objects, Func<bool> action)
    {
        // The count starts at 2 because the handler that waits for the posted command expects two
        // steps before it runs Action; this is the same value the projected command writes to
        // CommandWaitingForRegion.
        WaitingForCommand = 2;
        CachedObjects = objects;
        Action = action;
    }
}
