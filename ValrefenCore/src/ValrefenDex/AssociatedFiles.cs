namespace Valrefen.Core.ValrefenDex {
    public class AssociatedFiles {
        /// <summary>
        /// Associated image FileName, corresponds to a InstabaseInfo Node
        /// </summary>
        public string ImageFileName { get; set; }
    }
}
