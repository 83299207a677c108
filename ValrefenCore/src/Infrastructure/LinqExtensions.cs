namespace Valrefen.Core.Extensions;

/// <summary>
/// Imported where needed, beside System.Linq, so a parallel query keeps PLINQ's own overload.
/// </summary>
public static class LinqExtensions
{
    /// <summary>
    /// Stops the enumeration with OperationCanceledException once the token is cancelled.
    /// </summary>
    public static IEnumerable<T> WithCancellation<T>(this IEnumerable<T> items, CancellationToken token)
    {
        foreach (var item in items)
        {
            token.ThrowIfCancellationRequested();
            yield return item;
        }
    }
}
