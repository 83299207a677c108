namespace Valrefen.Core.Photometry
{
    /// <summary>
    /// Marks an object that carries the editable data of a photometric source, such as the view
    /// model of a photometric data viewer, so it can be handed on when a source changes.
    /// </summary>
    public interface IPhotometricData
    {
    }
}
