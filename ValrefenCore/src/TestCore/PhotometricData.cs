/*
 * Data holders that tie a photometric file path and its PhotometricData to a source, and place
 * that source with a transform.
 */
namespace Valrefen.Core.TestCore
{

    public class PhotometricData
    {

    }

    public class PhotometricSourceDefinition
    {
        public string PhotometricFile { get; set; }

        public PhotometricData Photometry;
    }

    public class PhotometricSourceInstance
    {
        public PhotometricSourceDefinition Source { get; set; }

        public Transform3 Transform { get; set; }
    }
}
