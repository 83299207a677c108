using Valrefen.Core;

namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    /// Represents an overlay for a <see cref="Renderer"/>.
    /// </summary>
    public class Overlay
    {
        /// <summary>
        /// Gets or sets the <see cref="AlignVertical"/> specifying vertical alignment.
        /// </summary>
        public AlignVertical AnchorVertical { get; set; } = AlignVertical.Top;

        /// <summary>
        /// Gets or sets the <see cref="AlignHorizontal"/> specifying horizontal alignment.
        /// </summary>
        public AlignHorizontal AnchorHorizontal { get; set; } = AlignHorizontal.Center;

        /// <summary>
        /// Gets or sets the <see cref="double"/> specifying scale factor by which
        /// the contents of the overlay are scaled up.
        /// </summary>
        public double ScaleFactor { get; set; } = 1.0;

        /// <summary>
        /// Initializes new instance of <see cref="Overlay"/>.
        /// </summary>
        /// <param name="renderer">Renderer containing the graphics elements for the overlay.</param>
        public Overlay(Renderer renderer)
        {
            Renderer = renderer;
        }

        /// <summary>
        /// Gets a <see cref="Renderer"/> containing the graphics elements for the overlay.
        /// </summary>
        public Renderer Renderer { get; set; }

        /// <summary>
        /// Gets the width of the space through which the overlay is viewed.
        /// Value <= 0 indicates is ignored.
        /// Previous name: MaxWidth.
        /// </summary>
        public int ViewableWidth { get; set; }

        /// <summary>
        /// Gets a height of the space through which the overlay is viewed.
        /// Value <= 0 is ignored.
        /// Previous name: MaxHeight.
        /// </summary>
        public int ViewableHeight { get; set; }

        /// <summary>
        /// Gets the fraction of the width of the viewport to be used as the width of the overaly.
        /// Value <= 0 is indicates it is unused.
        /// Previous name: MaxWidthFraction.
        /// </summary>
        /// <remarks>
        /// The width is calculated using the formula:
        /// width = viewport width * ViewableWidthFraction
        /// </remarks>
        public double ViewableWidthFraction { get; set; }

        /// <summary>
        /// Gets the fraction of the height of the viewport to be used as the height of the overlay.
        /// Value <= 0 is indicates it is unused.
        /// Previous name: MaxHeightFraction.
        /// </summary>
        /// <remarks>
        /// The height is calculated using the formula:
        /// height = viewport height * ViewableHeightFraction
        /// </remarks>
        public double ViewableHeightFraction { get; set; }

        /// <summary>
        /// Gets the number of pixels between the viewable area of the overlay and the edges of the viewport.
        /// Previous name: Margin.
        /// </summary>
        public int ViewableMargin { get; set; }

        /// <summary>
        /// Gets a <see cref="bool"/> indicating whether the viewport of the overlay is changed to
        /// fit the size of the viewport.
        /// </summary>
        public bool DynamicViewpoint { get; set; }

        /// <summary>
        /// The fraction takes priority over a fixed width; a width of 800 and fraction 0.25 gives
        /// 200. With neither set, the full viewport width is used.
        /// </summary>
        public double CalculateOverlayWidth(double viewportWidth)
        {
            if (ViewableWidthFraction > 0.0)
            {
                return viewportWidth * ViewableWidthFraction;
            }
            else if(ViewableWidth > 0)
            {
                return ViewableWidth;
            }

            return viewportWidth;
        }

        /// <summary>
        /// This uses the same priority as the width: the fraction first, then the fixed height,
        /// then the full viewport.
        /// </summary>
        public double CalculateOverlayHeight(double viewportHeight)
        {
            if(ViewableHeightFraction > 0.0)
            {
                return viewportHeight * ViewableHeightFraction;
            }
            else if(ViewableHeight > 0)
            {
                return ViewableHeight;
            }

            return viewportHeight;
        }
    }
}
