using System.Diagnostics;

namespace Valrefen.Core;

/// <summary>
/// Names the code that called the member reading these properties, from the call stack.
/// </summary>
public static class CallerName
{
    public static string Method => Caller()?.GetMethod()?.Name ?? string.Empty;

    public static string Property
    {
        get
        {
            var name = Caller()?.GetMethod()?.Name ?? string.Empty;
            return name.StartsWith("get_") || name.StartsWith("set_") ? name.Substring(4) : string.Empty;
        }
    }

    public static string File => Caller()?.GetFileName() ?? string.Empty;

    private static StackFrame Caller() => new StackTrace(3, true).GetFrame(0);
}
