namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    /// A group's StartIndex and ElementCount must stay within the parent entity's index buffer.
    /// </summary>
    public class GroupDrawInfo
    {
        /// <summary>
        /// Gets or sets a <see cref="int"/> specifying the starting index of the group in the index buffer.
        /// </summary>
        public int StartIndex { get; set; }

        /// <summary>
        /// Gets or sets an <see cref="int"/> specifying the number of elements for the group in the index buffer.
        /// </summary>
        public int ElementCount { get; set; }

        /// <summary>
        /// Gets or sets an <see cref="SurfaceStyleDrawInfo"/> specifying surface style.
        /// </summary>
        public SurfaceStyleDrawInfo SurfaceStyle { get; set; }

        /// <summary>
        /// Gets or sets a <see cref="LineStyleDrawInfo"/> specifying line style.
        /// </summary>
        public LineStyleDrawInfo LineStyle { get; set; }

        /// <summary>
        /// Gets or sets a <see cref="TextStyleDrawInfo"/> specifying text style.
        /// </summary>
        public TextStyleDrawInfo TextStyle { get; set; }
    }
}
