namespace Valrefen.Core
{
    /// <summary>
    /// The holder of derived computations of a line segment, created lazily by
    /// LineSegment3.Computations.
    /// </summary>
    public class LineSegment3Computations
    {
        public LineSegment3Computations(LineSegment3 line)
        {
            Line = line;
        }

        public LineSegment3 Line { get; }
    }
}
