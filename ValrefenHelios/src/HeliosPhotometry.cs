namespace Valrefen.Helios
{
    /// <summary>
    /// A photometric file of a HELIOS world: its name in the photometry index and its content.
    /// </summary>
    public class HeliosPhotometry
    {
        public int Index { get; set; }
        public string FileName { get; set; }
        public string FileData { get; set; }
    }
}
