namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    /// This holds a line style with the shader uniform locations used to apply it.
    /// </summary>
    public class LineStyleDrawInfo
    {
        /// <summary>
        /// Gets or sets a <see cref="LineStyle"/> specifying the line style.
        /// </summary>
        public Core.LineStyle Style { get; set; }

        /// <summary>
        /// Gets or sets an <see cref="int"/> specifying the location of the foreColor uniform parameter to set in the shader.
        /// </summary>
        public int ForeColorUniformLocation { get; set; }

        /// <summary>
        /// Gets or sets an <see cref="int"/> specifying the location of the backColor uniform parameter to set in the shader.
        /// </summary>
        public int BackColorUniformLocation { get; set; }

        /// <summary>
        /// Gets or sets an <see cref="int"/> specifying the location of the stipplePattern uniform parameter to set in the shader.
        /// </summary>
        public int StipplePatternUniformLocation { get; set; }

        /// <summary>
        /// Gets or sets an <see cref="int"/> specifying the location of the stipplePatternLength uniform parameter to set in the shader.
        /// </summary>
        public int StipplePatternLengthUniformLocation { get; set; }

        /// <summary>
        /// Initializes new instance of <see cref="LineStyleDrawInfo"/>.
        /// </summary>
        /// <param name="style">Line style to use.</param>
        public LineStyleDrawInfo(Core.LineStyle style) : this(style, -1, -1, -1, -1)
        {
        }

        /// <summary>
        /// Initializes new instance of <see cref="LineStyleDrawInfo"/>.
        /// </summary>
        /// <param name="style">Line style to use.</param>
        /// <param name="foreColorUniformLocation"><see cref="int"/> specifying the location of the foreColor uniform parameter
        /// to set in the shader.</param>
        /// <param name="backColorUniformLocation"><see cref="int"/> specifying the location of the backColor uniform parameter
        /// to set in the shader.</param>
        /// <param name="stipplePatternUniformLocation"><see cref="int"/> specifying the location of the stipplePattern uniform
        /// parameter to set in the shader.</param>
        /// <param name="stipplePatternLengthUniformLocation"><see cref="int"/> specifying the location of the stipplePatternLength
        /// uniform parameter to set in the shader.</param>
        public LineStyleDrawInfo(Core.LineStyle style, int foreColorUniformLocation, int backColorUniformLocation, int stipplePatternUniformLocation, 
            int stipplePatternLengthUniformLocation)
        {
            // A location of -1 marks a uniform that was not looked up or is missing; GL ignores
            // uniform writes to -1.
            Style = style;
            ForeColorUniformLocation = foreColorUniformLocation;
            BackColorUniformLocation = backColorUniformLocation;
            StipplePatternUniformLocation = stipplePatternUniformLocation;
            StipplePatternLengthUniformLocation = stipplePatternLengthUniformLocation;
        }
    }
}
