using System;
using System.Collections.Generic;
using System.Linq;

namespace Valrefen.Revit
{
    /// <summary>
    /// Provides color mapping for double values using an interpolated color palette.
    /// </summary>
    public class ValueColorManager
    {
        private readonly List<ResultColor> _colors;
        private readonly double _minValue;
        private readonly double _maxValue;

        /// <summary>
        /// Fewer than two colors switch to a built-in eight-stop palette from blue to red.
        /// </summary>
        public ValueColorManager(
            double minValue,
            double maxValue,
            IEnumerable<ResultColor> colors)
        {


            _colors = colors.ToList();

            if (_colors.Count < 2)
            {

                _colors = new List<ResultColor>()
                    {
                       new ResultColor(0,0,255),
                new  ResultColor(0,128,255),
                new  ResultColor(0,224,255),
                new  ResultColor(0,224,0),
                new  ResultColor(192,224,0),
                new  ResultColor(255,224,0),
                new  ResultColor(255,128,0),
                new  ResultColor(255,0,0)
                    };
            }

            _minValue = minValue;
            _maxValue = maxValue;
        }

        /// <summary>
        /// Gets the interpolated color for a given double value within a specified range.
        /// </summary>
        /// <param name="value">The value to map to a color.</param>
        /// <returns>The interpolated color for the given value.</returns>
        public ResultColor GetColor(double value)
        {

            // Clamp value to [min, max]

            if(value>=_maxValue)
            {
                return new ResultColor(_colors[_colors.Count - 1]);
            }

            if(value<=_minValue)
            {
                return new ResultColor(_colors[0]);
            }

            //normalize
            double range = _maxValue - _minValue;

            double normalized = (value - _minValue) / range;

            // Find two surrounding points
            double scaled = normalized * (_colors.Count - 1);
            int index = (int)Math.Round(Math.Floor(scaled));
            double t = scaled - index;

            // Clamp index in case normalized == 1
            if (index >= _colors.Count - 1)
            {
                index = _colors.Count - 2;
                t = 1.0;
            }

            // Interpolate between the two colors
            return ResultColor.Lerp(_colors[index], _colors[index + 1], t);
        }
    }
}
