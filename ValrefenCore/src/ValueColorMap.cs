/*
 * Maps numeric values to colors through a list of value stops, each paired with one color, and
 * maps colors back to values. The main constructor pairs the two input sequences by position and
 * sorts them by value. Color then binary-searches the stops and returns an exact match, an end
 * color for out-of-range input, or the lower stop's color or a blend of the two neighbours,
 * depending on FlatShaded. Remap, RemoveTransparency and the static factories never alter a stored
 * stop or setting; they sample an existing map or a fixed palette and build a new map. Equality
 * compares all four serialized fields, while the hash uses only the mode and the flat flag and is
 * cached.
 */
#region Includes

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Collections.Immutable;
using System.Linq;

#endregion

namespace Valrefen.Core
{
    /// <summary>
    /// This is an immutable class
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class ValueColorMap : IEquatable<ValueColorMap>
    {
        #region Properties

        /// <summary>
        /// Holds the stop values in ascending order, which the constructor's sort establishes and
        /// which the BinarySearch in Color depends on. The data contract serializer does not run
        /// constructors, so for a deserialized instance the order comes only from the stored data.
        /// </summary>
        [DataMember(Name = "Values")]
        private ImmutableArray<double> _Values;

        /// <summary>
        /// ImmutableArray is a read-only struct wrapper, so callers get the stored array itself but
        /// cannot change its elements.
        /// </summary>
        public ImmutableArray<double> Values => _Values;

        /// <summary>
        /// Because the stops are sorted, the first element is the smallest value. LINQ First on an
        /// empty array throws InvalidOperationException, so an empty map fails here and in every
        /// member built on it.
        /// </summary>
        public double MinimumValue => Values.First();

        /// <summary>
        /// The last element is the largest value. It throws the same way as MinimumValue when the
        /// map has no stops.
        /// </summary>
        public double MaximumValue => Values.Last();

        /// <summary>
        /// Spread between the smallest and largest stop; for the default table it is 40000 - 1000 =
        /// 39000. It is 0 when the map has a single stop, and the power-law Remap divides by it.
        /// </summary>
        public double ValueRange => Values.Last() - Values.First();

        /// <summary>
        /// Runs parallel to _Values, index for index: Colors[i] is the color for Values[i]. Both
        /// arrays are filled from the same sorted pairs, so their lengths always match.
        /// </summary>
        [DataMember(Name = "Colors")]
        private ImmutableArray<Color4> _Colors;

        public ImmutableArray<Color4> Colors => _Colors;

        /// <summary>
        /// Passed to Color4.Interpolate for values that fall strictly between two stops. It has no
        /// effect on exact matches, on clamped ends, or when FlatShaded is set.
        /// </summary>
        [DataMember(Name = "InterpolationMode")]
        private Color4.InterpolationMode _InterpolationMode;

        public Color4.InterpolationMode InterpolationMode => _InterpolationMode;

        /// <summary>
        /// When true, Color returns the lower neighbour's color for any value between two stops,
        /// which produces bands instead of gradients.
        /// </summary>
        [DataMember(Name = "FlatShaded")]
        private bool _FlatShaded;

        public bool FlatShaded => _FlatShaded;

        /// <summary>
        /// True only when every color has R, G and B exactly equal; alpha is not checked. The
        /// comparison is exact, so 0.5 against 0.5000001 counts as not gray. A map with no colors
        /// returns true, because the loop never runs.
        /// </summary>
        public bool IsGrayScale
        {
            get
            {
                foreach (Color4 color in Colors)
                {
                    // The first color whose green or blue differs from its red ends the scan at
                    // once.
                    if (color.R != color.G || color.R != color.B)
                    {
                        return false;
                    }
                }
                // Reached only when no color broke the rule, which includes the empty case.
                return true;
            }
        }

        /// <summary>
        /// Fills two parallel lists with one stop per 100 from 1000 to 40000 inclusive, which is
        /// 391 entries. Every alpha is 1, and the entries are added in ascending order. The
        /// two-argument constructor gives the map Rgb interpolation with flat shading off.
        /// </summary>
        private static ValueColorMap CreateDefaultColorTemperatureMap()
        {
            // temperatures and colors are paired by list position when the constructor zips them.
            // Adding a value without its matching color would shift every later pair.
            var temperatures = new List<double>();
            // Each Color4 here takes four components, and the last is 1 throughout this table.
            var colors = new List<Color4>();

            // In the first stops red is fixed at 1, blue stays 0 through the 1900 entry, and green
            // rises steadily.
            temperatures.Add(1000.0);
            colors.Add(new Color4(1d, 0.0337, 0d, 1d));
            temperatures.Add(1100.0);
            colors.Add(new Color4(1d, 0.0592, 0d, 1d));
            temperatures.Add(1200.0);
            colors.Add(new Color4(1d, 0.0846, 0d, 1d));
            temperatures.Add(1300.0);
            colors.Add(new Color4(1d, 0.1096, 0d, 1d));
            temperatures.Add(1400.0);
            colors.Add(new Color4(1d, 0.1341, 0d, 1d));
            temperatures.Add(1500.0);
            colors.Add(new Color4(1d, 0.1578, 0d, 1d));
            temperatures.Add(1600.0);
            colors.Add(new Color4(1d, 0.1806, 0d, 1d));
            temperatures.Add(1700.0);
            colors.Add(new Color4(1d, 0.2025, 0d, 1d));
            temperatures.Add(1800.0);
            colors.Add(new Color4(1d, 0.2235, 0d, 1d));
            temperatures.Add(1900.0);
            colors.Add(new Color4(1d, 0.2434, 0d, 1d));
            // From the 2000 entry onward, blue rises above zero while red stays at 1.
            temperatures.Add(2000.0);
            colors.Add(new Color4(1d, 0.2647, 0.0033, 1d));
            temperatures.Add(2100.0);
            colors.Add(new Color4(1d, 0.2889, 0.012, 1d));
            temperatures.Add(2200.0);
            colors.Add(new Color4(1d, 0.3126, 0.0219, 1d));
            temperatures.Add(2300.0);
            colors.Add(new Color4(1d, 0.336, 0.0331, 1d));
            temperatures.Add(2400.0);
            colors.Add(new Color4(1d, 0.3589, 0.0454, 1d));
            temperatures.Add(2500.0);
            colors.Add(new Color4(1d, 0.3814, 0.0588, 1d));
            temperatures.Add(2600.0);
            colors.Add(new Color4(1d, 0.4034, 0.0734, 1d));
            temperatures.Add(2700.0);
            colors.Add(new Color4(1d, 0.425, 0.0889, 1d));
            temperatures.Add(2800.0);
            colors.Add(new Color4(1d, 0.4461, 0.1054, 1d));
            temperatures.Add(2900.0);
            colors.Add(new Color4(1d, 0.4668, 0.1229, 1d));
            temperatures.Add(3000.0);
            colors.Add(new Color4(1d, 0.487, 0.1411, 1d));
            temperatures.Add(3100.0);
            colors.Add(new Color4(1d, 0.5067, 0.1602, 1d));
            temperatures.Add(3200.0);
            colors.Add(new Color4(1d, 0.5259, 0.18, 1d));
            temperatures.Add(3300.0);
            colors.Add(new Color4(1d, 0.5447, 0.2005, 1d));
            temperatures.Add(3400.0);
            colors.Add(new Color4(1d, 0.563, 0.2216, 1d));
            temperatures.Add(3500.0);
            colors.Add(new Color4(1d, 0.5809, 0.2433, 1d));
            temperatures.Add(3600.0);
            colors.Add(new Color4(1d, 0.5983, 0.2655, 1d));
            temperatures.Add(3700.0);
            colors.Add(new Color4(1d, 0.6153, 0.2881, 1d));
            temperatures.Add(3800.0);
            colors.Add(new Color4(1d, 0.6318, 0.3112, 1d));
            temperatures.Add(3900.0);
            colors.Add(new Color4(1d, 0.648, 0.3346, 1d));
            temperatures.Add(4000.0);
            colors.Add(new Color4(1d, 0.6636, 0.3583, 1d));
            temperatures.Add(4100.0);
            colors.Add(new Color4(1d, 0.6789, 0.3823, 1d));
            temperatures.Add(4200.0);
            colors.Add(new Color4(1d, 0.6938, 0.4066, 1d));
            temperatures.Add(4300.0);
            colors.Add(new Color4(1d, 0.7083, 0.431, 1d));
            temperatures.Add(4400.0);
            colors.Add(new Color4(1d, 0.7223, 0.4556, 1d));
            temperatures.Add(4500.0);
            colors.Add(new Color4(1d, 0.736, 0.4803, 1d));
            temperatures.Add(4600.0);
            colors.Add(new Color4(1d, 0.7494, 0.5051, 1d));
            temperatures.Add(4700.0);
            colors.Add(new Color4(1d, 0.7623, 0.5299, 1d));
            temperatures.Add(4800.0);
            colors.Add(new Color4(1d, 0.775, 0.5548, 1d));
            temperatures.Add(4900.0);
            colors.Add(new Color4(1d, 0.7872, 0.5797, 1d));
            temperatures.Add(5000.0);
            colors.Add(new Color4(1d, 0.7992, 0.6045, 1d));
            temperatures.Add(5100.0);
            colors.Add(new Color4(1d, 0.8108, 0.6293, 1d));
            temperatures.Add(5200.0);
            colors.Add(new Color4(1d, 0.8221, 0.6541, 1d));
            temperatures.Add(5300.0);
            colors.Add(new Color4(1d, 0.833, 0.6787, 1d));
            temperatures.Add(5400.0);
            colors.Add(new Color4(1d, 0.8437, 0.7032, 1d));
            temperatures.Add(5500.0);
            colors.Add(new Color4(1d, 0.8541, 0.7277, 1d));
            temperatures.Add(5600.0);
            colors.Add(new Color4(1d, 0.8642, 0.7519, 1d));
            temperatures.Add(5700.0);
            colors.Add(new Color4(1d, 0.874, 0.776, 1d));
            temperatures.Add(5800.0);
            colors.Add(new Color4(1d, 0.8836, 0.8, 1d));
            temperatures.Add(5900.0);
            colors.Add(new Color4(1d, 0.8929, 0.8238, 1d));
            temperatures.Add(6000.0);
            colors.Add(new Color4(1d, 0.9019, 0.8473, 1d));
            temperatures.Add(6100.0);
            colors.Add(new Color4(1d, 0.9107, 0.8707, 1d));
            temperatures.Add(6200.0);
            colors.Add(new Color4(1d, 0.9193, 0.8939, 1d));
            temperatures.Add(6300.0);
            colors.Add(new Color4(1d, 0.9276, 0.9168, 1d));
            temperatures.Add(6400.0);
            colors.Add(new Color4(1d, 0.9357, 0.9396, 1d));
            // Red remains 1 through the 6600 entry, and green and blue both climb toward it.
            temperatures.Add(6500.0);
            colors.Add(new Color4(1d, 0.9436, 0.9621, 1d));
            temperatures.Add(6600.0);
            colors.Add(new Color4(1d, 0.9513, 0.9844, 1d));
            // From the 6700 entry to the end, blue is fixed at 1, and red and green both fall with
            // each step.
            temperatures.Add(6700.0);
            colors.Add(new Color4(0.9937, 0.9526, 1d, 1d));
            temperatures.Add(6800.0);
            colors.Add(new Color4(0.9726, 0.9395, 1d, 1d));
            temperatures.Add(6900.0);
            colors.Add(new Color4(0.9526, 0.927, 1d, 1d));
            temperatures.Add(7000.0);
            colors.Add(new Color4(0.9337, 0.915, 1d, 1d));
            temperatures.Add(7100.0);
            colors.Add(new Color4(0.9157, 0.9035, 1d, 1d));
            temperatures.Add(7200.0);
            colors.Add(new Color4(0.8986, 0.8925, 1d, 1d));
            temperatures.Add(7300.0);
            colors.Add(new Color4(0.8823, 0.8819, 1d, 1d));
            temperatures.Add(7400.0);
            colors.Add(new Color4(0.8668, 0.8718, 1d, 1d));
            temperatures.Add(7500.0);
            colors.Add(new Color4(0.852, 0.8621, 1d, 1d));
            temperatures.Add(7600.0);
            colors.Add(new Color4(0.8379, 0.8527, 1d, 1d));
            temperatures.Add(7700.0);
            colors.Add(new Color4(0.8244, 0.8437, 1d, 1d));
            temperatures.Add(7800.0);
            colors.Add(new Color4(0.8115, 0.8351, 1d, 1d));
            temperatures.Add(7900.0);
            colors.Add(new Color4(0.7992, 0.8268, 1d, 1d));
            temperatures.Add(8000.0);
            colors.Add(new Color4(0.7874, 0.8187, 1d, 1d));
            temperatures.Add(8100.0);
            colors.Add(new Color4(0.7761, 0.811, 1d, 1d));
            temperatures.Add(8200.0);
            colors.Add(new Color4(0.7652, 0.8035, 1d, 1d));
            temperatures.Add(8300.0);
            colors.Add(new Color4(0.7548, 0.7963, 1d, 1d));
            temperatures.Add(8400.0);
            colors.Add(new Color4(0.7449, 0.7894, 1d, 1d));
            temperatures.Add(8500.0);
            colors.Add(new Color4(0.7353, 0.7827, 1d, 1d));
            temperatures.Add(8600.0);
            colors.Add(new Color4(0.726, 0.7762, 1d, 1d));
            temperatures.Add(8700.0);
            colors.Add(new Color4(0.7172, 0.7699, 1d, 1d));
            temperatures.Add(8800.0);
            colors.Add(new Color4(0.7086, 0.7638, 1d, 1d));
            temperatures.Add(8900.0);
            colors.Add(new Color4(0.7004, 0.7579, 1d, 1d));
            temperatures.Add(9000.0);
            colors.Add(new Color4(0.6925, 0.7522, 1d, 1d));
            temperatures.Add(9100.0);
            colors.Add(new Color4(0.6848, 0.7467, 1d, 1d));
            temperatures.Add(9200.0);
            colors.Add(new Color4(0.6774, 0.7414, 1d, 1d));
            temperatures.Add(9300.0);
            colors.Add(new Color4(0.6703, 0.7362, 1d, 1d));
            temperatures.Add(9400.0);
            colors.Add(new Color4(0.6635, 0.7311, 1d, 1d));
            temperatures.Add(9500.0);
            colors.Add(new Color4(0.6568, 0.7263, 1d, 1d));
            temperatures.Add(9600.0);
            colors.Add(new Color4(0.6504, 0.7215, 1d, 1d));
            temperatures.Add(9700.0);
            colors.Add(new Color4(0.6442, 0.7169, 1d, 1d));
            temperatures.Add(9800.0);
            colors.Add(new Color4(0.6382, 0.7124, 1d, 1d));
            temperatures.Add(9900.0);
            colors.Add(new Color4(0.6324, 0.7081, 1d, 1d));
            temperatures.Add(10000.0);
            colors.Add(new Color4(0.6268, 0.7039, 1d, 1d));
            temperatures.Add(10100.0);
            colors.Add(new Color4(0.6213, 0.6998, 1d, 1d));
            temperatures.Add(10200.0);
            colors.Add(new Color4(0.6161, 0.6958, 1d, 1d));
            temperatures.Add(10300.0);
            colors.Add(new Color4(0.6109, 0.6919, 1d, 1d));
            temperatures.Add(10400.0);
            colors.Add(new Color4(0.606, 0.6881, 1d, 1d));
            temperatures.Add(10500.0);
            colors.Add(new Color4(0.6012, 0.6844, 1d, 1d));
            temperatures.Add(10600.0);
            colors.Add(new Color4(0.5965, 0.6808, 1d, 1d));
            temperatures.Add(10700.0);
            colors.Add(new Color4(0.5919, 0.6773, 1d, 1d));
            temperatures.Add(10800.0);
            colors.Add(new Color4(0.5875, 0.6739, 1d, 1d));
            temperatures.Add(10900.0);
            colors.Add(new Color4(0.5833, 0.6706, 1d, 1d));
            temperatures.Add(11000.0);
            colors.Add(new Color4(0.5791, 0.6674, 1d, 1d));
            temperatures.Add(11100.0);
            colors.Add(new Color4(0.575, 0.6642, 1d, 1d));
            temperatures.Add(11200.0);
            colors.Add(new Color4(0.5711, 0.6611, 1d, 1d));
            temperatures.Add(11300.0);
            colors.Add(new Color4(0.5673, 0.6581, 1d, 1d));
            temperatures.Add(11400.0);
            colors.Add(new Color4(0.5636, 0.6552, 1d, 1d));
            temperatures.Add(11500.0);
            colors.Add(new Color4(0.5599, 0.6523, 1d, 1d));
            temperatures.Add(11600.0);
            colors.Add(new Color4(0.5564, 0.6495, 1d, 1d));
            temperatures.Add(11700.0);
            colors.Add(new Color4(0.553, 0.6468, 1d, 1d));
            temperatures.Add(11800.0);
            colors.Add(new Color4(0.5496, 0.6441, 1d, 1d));
            temperatures.Add(11900.0);
            colors.Add(new Color4(0.5463, 0.6415, 1d, 1d));
            temperatures.Add(12000.0);
            colors.Add(new Color4(0.5431, 0.6389, 1d, 1d));
            temperatures.Add(12100.0);
            colors.Add(new Color4(0.54, 0.6364, 1d, 1d));
            temperatures.Add(12200.0);
            colors.Add(new Color4(0.537, 0.634, 1d, 1d));
            temperatures.Add(12300.0);
            colors.Add(new Color4(0.534, 0.6316, 1d, 1d));
            temperatures.Add(12400.0);
            colors.Add(new Color4(0.5312, 0.6293, 1d, 1d));
            temperatures.Add(12500.0);
            colors.Add(new Color4(0.5283, 0.627, 1d, 1d));
            temperatures.Add(12600.0);
            colors.Add(new Color4(0.5256, 0.6247, 1d, 1d));
            temperatures.Add(12700.0);
            colors.Add(new Color4(0.5229, 0.6225, 1d, 1d));
            temperatures.Add(12800.0);
            colors.Add(new Color4(0.5203, 0.6204, 1d, 1d));
            temperatures.Add(12900.0);
            colors.Add(new Color4(0.5177, 0.6183, 1d, 1d));
            temperatures.Add(13000.0);
            colors.Add(new Color4(0.5152, 0.6162, 1d, 1d));
            temperatures.Add(13100.0);
            colors.Add(new Color4(0.5128, 0.6142, 1d, 1d));
            temperatures.Add(13200.0);
            colors.Add(new Color4(0.5104, 0.6122, 1d, 1d));
            temperatures.Add(13300.0);
            colors.Add(new Color4(0.508, 0.6103, 1d, 1d));
            temperatures.Add(13400.0);
            colors.Add(new Color4(0.5057, 0.6084, 1d, 1d));
            temperatures.Add(13500.0);
            colors.Add(new Color4(0.5035, 0.6065, 1d, 1d));
            temperatures.Add(13600.0);
            colors.Add(new Color4(0.5013, 0.6047, 1d, 1d));
            temperatures.Add(13700.0);
            colors.Add(new Color4(0.4991, 0.6029, 1d, 1d));
            temperatures.Add(13800.0);
            colors.Add(new Color4(0.497, 0.6012, 1d, 1d));
            temperatures.Add(13900.0);
            colors.Add(new Color4(0.495, 0.5994, 1d, 1d));
            temperatures.Add(14000.0);
            colors.Add(new Color4(0.493, 0.5978, 1d, 1d));
            temperatures.Add(14100.0);
            colors.Add(new Color4(0.491, 0.5961, 1d, 1d));
            temperatures.Add(14200.0);
            colors.Add(new Color4(0.4891, 0.5945, 1d, 1d));
            temperatures.Add(14300.0);
            colors.Add(new Color4(0.4872, 0.5929, 1d, 1d));
            temperatures.Add(14400.0);
            colors.Add(new Color4(0.4853, 0.5913, 1d, 1d));
            temperatures.Add(14500.0);
            colors.Add(new Color4(0.4835, 0.5898, 1d, 1d));
            temperatures.Add(14600.0);
            colors.Add(new Color4(0.4817, 0.5882, 1d, 1d));
            temperatures.Add(14700.0);
            colors.Add(new Color4(0.4799, 0.5868, 1d, 1d));
            temperatures.Add(14800.0);
            colors.Add(new Color4(0.4782, 0.5853, 1d, 1d));
            temperatures.Add(14900.0);
            colors.Add(new Color4(0.4765, 0.5839, 1d, 1d));
            temperatures.Add(15000.0);
            colors.Add(new Color4(0.4749, 0.5824, 1d, 1d));
            temperatures.Add(15100.0);
            colors.Add(new Color4(0.4733, 0.5811, 1d, 1d));
            temperatures.Add(15200.0);
            colors.Add(new Color4(0.4717, 0.5797, 1d, 1d));
            temperatures.Add(15300.0);
            colors.Add(new Color4(0.4701, 0.5784, 1d, 1d));
            temperatures.Add(15400.0);
            colors.Add(new Color4(0.4686, 0.577, 1d, 1d));
            temperatures.Add(15500.0);
            colors.Add(new Color4(0.4671, 0.5757, 1d, 1d));
            temperatures.Add(15600.0);
            colors.Add(new Color4(0.4656, 0.5745, 1d, 1d));
            temperatures.Add(15700.0);
            colors.Add(new Color4(0.4641, 0.5732, 1d, 1d));
            temperatures.Add(15800.0);
            colors.Add(new Color4(0.4627, 0.572, 1d, 1d));
            temperatures.Add(15900.0);
            colors.Add(new Color4(0.4613, 0.5708, 1d, 1d));
            temperatures.Add(16000.0);
            colors.Add(new Color4(0.4599, 0.5696, 1d, 1d));
            temperatures.Add(16100.0);
            colors.Add(new Color4(0.4586, 0.5684, 1d, 1d));
            temperatures.Add(16200.0);
            colors.Add(new Color4(0.4572, 0.5673, 1d, 1d));
            temperatures.Add(16300.0);
            colors.Add(new Color4(0.4559, 0.5661, 1d, 1d));
            temperatures.Add(16400.0);
            colors.Add(new Color4(0.4546, 0.565, 1d, 1d));
            temperatures.Add(16500.0);
            colors.Add(new Color4(0.4534, 0.5639, 1d, 1d));
            temperatures.Add(16600.0);
            colors.Add(new Color4(0.4521, 0.5628, 1d, 1d));
            temperatures.Add(16700.0);
            colors.Add(new Color4(0.4509, 0.5617, 1d, 1d));
            temperatures.Add(16800.0);
            colors.Add(new Color4(0.4497, 0.5607, 1d, 1d));
            temperatures.Add(16900.0);
            colors.Add(new Color4(0.4485, 0.5597, 1d, 1d));
            temperatures.Add(17000.0);
            colors.Add(new Color4(0.4474, 0.5586, 1d, 1d));
            temperatures.Add(17100.0);
            colors.Add(new Color4(0.4462, 0.5576, 1d, 1d));
            temperatures.Add(17200.0);
            colors.Add(new Color4(0.4451, 0.5566, 1d, 1d));
            temperatures.Add(17300.0);
            colors.Add(new Color4(0.444, 0.5557, 1d, 1d));
            temperatures.Add(17400.0);
            colors.Add(new Color4(0.4429, 0.5547, 1d, 1d));
            temperatures.Add(17500.0);
            colors.Add(new Color4(0.4418, 0.5538, 1d, 1d));
            temperatures.Add(17600.0);
            colors.Add(new Color4(0.4408, 0.5528, 1d, 1d));
            temperatures.Add(17700.0);
            colors.Add(new Color4(0.4397, 0.5519, 1d, 1d));
            temperatures.Add(17800.0);
            colors.Add(new Color4(0.4387, 0.551, 1d, 1d));
            temperatures.Add(17900.0);
            colors.Add(new Color4(0.4377, 0.5501, 1d, 1d));
            temperatures.Add(18000.0);
            colors.Add(new Color4(0.4367, 0.5492, 1d, 1d));
            temperatures.Add(18100.0);
            colors.Add(new Color4(0.4357, 0.5483, 1d, 1d));
            temperatures.Add(18200.0);
            colors.Add(new Color4(0.4348, 0.5475, 1d, 1d));
            temperatures.Add(18300.0);
            colors.Add(new Color4(0.4338, 0.5466, 1d, 1d));
            temperatures.Add(18400.0);
            colors.Add(new Color4(0.4329, 0.5458, 1d, 1d));
            temperatures.Add(18500.0);
            colors.Add(new Color4(0.4319, 0.545, 1d, 1d));
            temperatures.Add(18600.0);
            colors.Add(new Color4(0.431, 0.5442, 1d, 1d));
            temperatures.Add(18700.0);
            colors.Add(new Color4(0.4301, 0.5434, 1d, 1d));
            temperatures.Add(18800.0);
            colors.Add(new Color4(0.4293, 0.5426, 1d, 1d));
            temperatures.Add(18900.0);
            colors.Add(new Color4(0.4284, 0.5418, 1d, 1d));
            temperatures.Add(19000.0);
            colors.Add(new Color4(0.4275, 0.541, 1d, 1d));
            temperatures.Add(19100.0);
            colors.Add(new Color4(0.4267, 0.5403, 1d, 1d));
            temperatures.Add(19200.0);
            colors.Add(new Color4(0.4258, 0.5395, 1d, 1d));
            temperatures.Add(19300.0);
            colors.Add(new Color4(0.425, 0.5388, 1d, 1d));
            temperatures.Add(19400.0);
            colors.Add(new Color4(0.4242, 0.5381, 1d, 1d));
            temperatures.Add(19500.0);
            colors.Add(new Color4(0.4234, 0.5373, 1d, 1d));
            temperatures.Add(19600.0);
            colors.Add(new Color4(0.4226, 0.5366, 1d, 1d));
            temperatures.Add(19700.0);
            colors.Add(new Color4(0.4218, 0.5359, 1d, 1d));
            temperatures.Add(19800.0);
            colors.Add(new Color4(0.4211, 0.5352, 1d, 1d));
            temperatures.Add(19900.0);
            colors.Add(new Color4(0.4203, 0.5345, 1d, 1d));
            // From here on, red and green change by less than 0.001 per 100 step, so colors
            // blended between neighbouring stops differ only slightly.
            temperatures.Add(20000.0);
            colors.Add(new Color4(0.4196, 0.5339, 1d, 1d));
            temperatures.Add(20100.0);
            colors.Add(new Color4(0.4188, 0.5332, 1d, 1d));
            temperatures.Add(20200.0);
            colors.Add(new Color4(0.4181, 0.5325, 1d, 1d));
            temperatures.Add(20300.0);
            colors.Add(new Color4(0.4174, 0.5319, 1d, 1d));
            temperatures.Add(20400.0);
            colors.Add(new Color4(0.4167, 0.5312, 1d, 1d));
            temperatures.Add(20500.0);
            colors.Add(new Color4(0.416, 0.5306, 1d, 1d));
            temperatures.Add(20600.0);
            colors.Add(new Color4(0.4153, 0.53, 1d, 1d));
            temperatures.Add(20700.0);
            colors.Add(new Color4(0.4146, 0.5293, 1d, 1d));
            temperatures.Add(20800.0);
            colors.Add(new Color4(0.4139, 0.5287, 1d, 1d));
            temperatures.Add(20900.0);
            colors.Add(new Color4(0.4133, 0.5281, 1d, 1d));
            temperatures.Add(21000.0);
            colors.Add(new Color4(0.4126, 0.5275, 1d, 1d));
            temperatures.Add(21100.0);
            colors.Add(new Color4(0.4119, 0.5269, 1d, 1d));
            temperatures.Add(21200.0);
            colors.Add(new Color4(0.4113, 0.5264, 1d, 1d));
            temperatures.Add(21300.0);
            colors.Add(new Color4(0.4107, 0.5258, 1d, 1d));
            temperatures.Add(21400.0);
            colors.Add(new Color4(0.41, 0.5252, 1d, 1d));
            temperatures.Add(21500.0);
            colors.Add(new Color4(0.4094, 0.5246, 1d, 1d));
            temperatures.Add(21600.0);
            colors.Add(new Color4(0.4088, 0.5241, 1d, 1d));
            temperatures.Add(21700.0);
            colors.Add(new Color4(0.4082, 0.5235, 1d, 1d));
            temperatures.Add(21800.0);
            colors.Add(new Color4(0.4076, 0.523, 1d, 1d));
            temperatures.Add(21900.0);
            colors.Add(new Color4(0.407, 0.5224, 1d, 1d));
            temperatures.Add(22000.0);
            colors.Add(new Color4(0.4064, 0.5219, 1d, 1d));
            temperatures.Add(22100.0);
            colors.Add(new Color4(0.4059, 0.5214, 1d, 1d));
            temperatures.Add(22200.0);
            colors.Add(new Color4(0.4053, 0.5209, 1d, 1d));
            temperatures.Add(22300.0);
            colors.Add(new Color4(0.4047, 0.5203, 1d, 1d));
            temperatures.Add(22400.0);
            colors.Add(new Color4(0.4042, 0.5198, 1d, 1d));
            temperatures.Add(22500.0);
            colors.Add(new Color4(0.4036, 0.5193, 1d, 1d));
            temperatures.Add(22600.0);
            colors.Add(new Color4(0.4031, 0.5188, 1d, 1d));
            temperatures.Add(22700.0);
            colors.Add(new Color4(0.4026, 0.5183, 1d, 1d));
            temperatures.Add(22800.0);
            colors.Add(new Color4(0.402, 0.5178, 1d, 1d));
            temperatures.Add(22900.0);
            colors.Add(new Color4(0.4015, 0.5174, 1d, 1d));
            temperatures.Add(23000.0);
            colors.Add(new Color4(0.401, 0.5169, 1d, 1d));
            temperatures.Add(23100.0);
            colors.Add(new Color4(0.4005, 0.5164, 1d, 1d));
            temperatures.Add(23200.0);
            colors.Add(new Color4(0.4, 0.5159, 1d, 1d));
            temperatures.Add(23300.0);
            colors.Add(new Color4(0.3995, 0.5155, 1d, 1d));
            temperatures.Add(23400.0);
            colors.Add(new Color4(0.399, 0.515, 1d, 1d));
            temperatures.Add(23500.0);
            colors.Add(new Color4(0.3985, 0.5146, 1d, 1d));
            temperatures.Add(23600.0);
            colors.Add(new Color4(0.398, 0.5141, 1d, 1d));
            temperatures.Add(23700.0);
            colors.Add(new Color4(0.3975, 0.5137, 1d, 1d));
            temperatures.Add(23800.0);
            colors.Add(new Color4(0.397, 0.5132, 1d, 1d));
            temperatures.Add(23900.0);
            colors.Add(new Color4(0.3966, 0.5128, 1d, 1d));
            temperatures.Add(24000.0);
            colors.Add(new Color4(0.3961, 0.5123, 1d, 1d));
            temperatures.Add(24100.0);
            colors.Add(new Color4(0.3956, 0.5119, 1d, 1d));
            temperatures.Add(24200.0);
            colors.Add(new Color4(0.3952, 0.5115, 1d, 1d));
            temperatures.Add(24300.0);
            colors.Add(new Color4(0.3947, 0.5111, 1d, 1d));
            temperatures.Add(24400.0);
            colors.Add(new Color4(0.3943, 0.5107, 1d, 1d));
            temperatures.Add(24500.0);
            colors.Add(new Color4(0.3938, 0.5103, 1d, 1d));
            temperatures.Add(24600.0);
            colors.Add(new Color4(0.3934, 0.5098, 1d, 1d));
            temperatures.Add(24700.0);
            colors.Add(new Color4(0.393, 0.5094, 1d, 1d));
            temperatures.Add(24800.0);
            colors.Add(new Color4(0.3925, 0.509, 1d, 1d));
            temperatures.Add(24900.0);
            colors.Add(new Color4(0.3921, 0.5086, 1d, 1d));
            temperatures.Add(25000.0);
            colors.Add(new Color4(0.3917, 0.5083, 1d, 1d));
            temperatures.Add(25100.0);
            colors.Add(new Color4(0.3913, 0.5079, 1d, 1d));
            temperatures.Add(25200.0);
            colors.Add(new Color4(0.3909, 0.5075, 1d, 1d));
            temperatures.Add(25300.0);
            colors.Add(new Color4(0.3905, 0.5071, 1d, 1d));
            temperatures.Add(25400.0);
            colors.Add(new Color4(0.3901, 0.5067, 1d, 1d));
            temperatures.Add(25500.0);
            colors.Add(new Color4(0.3897, 0.5064, 1d, 1d));
            temperatures.Add(25600.0);
            colors.Add(new Color4(0.3893, 0.506, 1d, 1d));
            temperatures.Add(25700.0);
            colors.Add(new Color4(0.3889, 0.5056, 1d, 1d));
            temperatures.Add(25800.0);
            colors.Add(new Color4(0.3885, 0.5053, 1d, 1d));
            temperatures.Add(25900.0);
            colors.Add(new Color4(0.3881, 0.5049, 1d, 1d));
            temperatures.Add(26000.0);
            colors.Add(new Color4(0.3877, 0.5045, 1d, 1d));
            temperatures.Add(26100.0);
            colors.Add(new Color4(0.3874, 0.5042, 1d, 1d));
            temperatures.Add(26200.0);
            colors.Add(new Color4(0.387, 0.5038, 1d, 1d));
            temperatures.Add(26300.0);
            colors.Add(new Color4(0.3866, 0.5035, 1d, 1d));
            temperatures.Add(26400.0);
            colors.Add(new Color4(0.3863, 0.5032, 1d, 1d));
            temperatures.Add(26500.0);
            colors.Add(new Color4(0.3859, 0.5028, 1d, 1d));
            temperatures.Add(26600.0);
            colors.Add(new Color4(0.3855, 0.5025, 1d, 1d));
            temperatures.Add(26700.0);
            colors.Add(new Color4(0.3852, 0.5021, 1d, 1d));
            temperatures.Add(26800.0);
            colors.Add(new Color4(0.3848, 0.5018, 1d, 1d));
            temperatures.Add(26900.0);
            colors.Add(new Color4(0.3845, 0.5015, 1d, 1d));
            temperatures.Add(27000.0);
            colors.Add(new Color4(0.3841, 0.5012, 1d, 1d));
            temperatures.Add(27100.0);
            colors.Add(new Color4(0.3838, 0.5008, 1d, 1d));
            temperatures.Add(27200.0);
            colors.Add(new Color4(0.3835, 0.5005, 1d, 1d));
            temperatures.Add(27300.0);
            colors.Add(new Color4(0.3831, 0.5002, 1d, 1d));
            temperatures.Add(27400.0);
            colors.Add(new Color4(0.3828, 0.4999, 1d, 1d));
            temperatures.Add(27500.0);
            colors.Add(new Color4(0.3825, 0.4996, 1d, 1d));
            temperatures.Add(27600.0);
            colors.Add(new Color4(0.3821, 0.4993, 1d, 1d));
            temperatures.Add(27700.0);
            colors.Add(new Color4(0.3818, 0.499, 1d, 1d));
            temperatures.Add(27800.0);
            colors.Add(new Color4(0.3815, 0.4987, 1d, 1d));
            temperatures.Add(27900.0);
            colors.Add(new Color4(0.3812, 0.4984, 1d, 1d));
            temperatures.Add(28000.0);
            colors.Add(new Color4(0.3809, 0.4981, 1d, 1d));
            temperatures.Add(28100.0);
            colors.Add(new Color4(0.3805, 0.4978, 1d, 1d));
            temperatures.Add(28200.0);
            colors.Add(new Color4(0.3802, 0.4975, 1d, 1d));
            temperatures.Add(28300.0);
            colors.Add(new Color4(0.3799, 0.4972, 1d, 1d));
            temperatures.Add(28400.0);
            colors.Add(new Color4(0.3796, 0.4969, 1d, 1d));
            temperatures.Add(28500.0);
            colors.Add(new Color4(0.3793, 0.4966, 1d, 1d));
            temperatures.Add(28600.0);
            colors.Add(new Color4(0.379, 0.4963, 1d, 1d));
            temperatures.Add(28700.0);
            colors.Add(new Color4(0.3787, 0.496, 1d, 1d));
            temperatures.Add(28800.0);
            colors.Add(new Color4(0.3784, 0.4958, 1d, 1d));
            temperatures.Add(28900.0);
            colors.Add(new Color4(0.3781, 0.4955, 1d, 1d));
            temperatures.Add(29000.0);
            colors.Add(new Color4(0.3779, 0.4952, 1d, 1d));
            temperatures.Add(29100.0);
            colors.Add(new Color4(0.3776, 0.4949, 1d, 1d));
            temperatures.Add(29200.0);
            colors.Add(new Color4(0.3773, 0.4947, 1d, 1d));
            temperatures.Add(29300.0);
            colors.Add(new Color4(0.377, 0.4944, 1d, 1d));
            temperatures.Add(29400.0);
            colors.Add(new Color4(0.3767, 0.4941, 1d, 1d));
            temperatures.Add(29500.0);
            colors.Add(new Color4(0.3764, 0.4939, 1d, 1d));
            temperatures.Add(29600.0);
            colors.Add(new Color4(0.3762, 0.4936, 1d, 1d));
            temperatures.Add(29700.0);
            colors.Add(new Color4(0.3759, 0.4934, 1d, 1d));
            temperatures.Add(29800.0);
            colors.Add(new Color4(0.3756, 0.4931, 1d, 1d));
            temperatures.Add(29900.0);
            colors.Add(new Color4(0.3754, 0.4928, 1d, 1d));
            temperatures.Add(30000.0);
            colors.Add(new Color4(0.3751, 0.4926, 1d, 1d));
            temperatures.Add(30100.0);
            colors.Add(new Color4(0.3748, 0.4923, 1d, 1d));
            temperatures.Add(30200.0);
            colors.Add(new Color4(0.3746, 0.4921, 1d, 1d));
            temperatures.Add(30300.0);
            colors.Add(new Color4(0.3743, 0.4918, 1d, 1d));
            temperatures.Add(30400.0);
            colors.Add(new Color4(0.3741, 0.4916, 1d, 1d));
            temperatures.Add(30500.0);
            colors.Add(new Color4(0.3738, 0.4914, 1d, 1d));
            temperatures.Add(30600.0);
            colors.Add(new Color4(0.3735, 0.4911, 1d, 1d));
            temperatures.Add(30700.0);
            colors.Add(new Color4(0.3733, 0.4909, 1d, 1d));
            temperatures.Add(30800.0);
            colors.Add(new Color4(0.373, 0.4906, 1d, 1d));
            temperatures.Add(30900.0);
            colors.Add(new Color4(0.3728, 0.4904, 1d, 1d));
            temperatures.Add(31000.0);
            colors.Add(new Color4(0.3726, 0.4902, 1d, 1d));
            temperatures.Add(31100.0);
            colors.Add(new Color4(0.3723, 0.4899, 1d, 1d));
            temperatures.Add(31200.0);
            colors.Add(new Color4(0.3721, 0.4897, 1d, 1d));
            temperatures.Add(31300.0);
            colors.Add(new Color4(0.3718, 0.4895, 1d, 1d));
            temperatures.Add(31400.0);
            colors.Add(new Color4(0.3716, 0.4893, 1d, 1d));
            temperatures.Add(31500.0);
            colors.Add(new Color4(0.3714, 0.489, 1d, 1d));
            temperatures.Add(31600.0);
            colors.Add(new Color4(0.3711, 0.4888, 1d, 1d));
            temperatures.Add(31700.0);
            colors.Add(new Color4(0.3709, 0.4886, 1d, 1d));
            temperatures.Add(31800.0);
            colors.Add(new Color4(0.3707, 0.4884, 1d, 1d));
            temperatures.Add(31900.0);
            colors.Add(new Color4(0.3704, 0.4881, 1d, 1d));
            temperatures.Add(32000.0);
            colors.Add(new Color4(0.3702, 0.4879, 1d, 1d));
            temperatures.Add(32100.0);
            colors.Add(new Color4(0.37, 0.4877, 1d, 1d));
            temperatures.Add(32200.0);
            colors.Add(new Color4(0.3698, 0.4875, 1d, 1d));
            temperatures.Add(32300.0);
            colors.Add(new Color4(0.3695, 0.4873, 1d, 1d));
            temperatures.Add(32400.0);
            colors.Add(new Color4(0.3693, 0.4871, 1d, 1d));
            temperatures.Add(32500.0);
            colors.Add(new Color4(0.3691, 0.4869, 1d, 1d));
            temperatures.Add(32600.0);
            colors.Add(new Color4(0.3689, 0.4867, 1d, 1d));
            temperatures.Add(32700.0);
            colors.Add(new Color4(0.3687, 0.4864, 1d, 1d));
            temperatures.Add(32800.0);
            colors.Add(new Color4(0.3684, 0.4862, 1d, 1d));
            temperatures.Add(32900.0);
            colors.Add(new Color4(0.3682, 0.486, 1d, 1d));
            temperatures.Add(33000.0);
            colors.Add(new Color4(0.368, 0.4858, 1d, 1d));
            temperatures.Add(33100.0);
            colors.Add(new Color4(0.3678, 0.4856, 1d, 1d));
            temperatures.Add(33200.0);
            colors.Add(new Color4(0.3676, 0.4854, 1d, 1d));
            temperatures.Add(33300.0);
            colors.Add(new Color4(0.3674, 0.4852, 1d, 1d));
            temperatures.Add(33400.0);
            colors.Add(new Color4(0.3672, 0.485, 1d, 1d));
            temperatures.Add(33500.0);
            colors.Add(new Color4(0.367, 0.4848, 1d, 1d));
            temperatures.Add(33600.0);
            colors.Add(new Color4(0.3668, 0.4847, 1d, 1d));
            temperatures.Add(33700.0);
            colors.Add(new Color4(0.3666, 0.4845, 1d, 1d));
            temperatures.Add(33800.0);
            colors.Add(new Color4(0.3664, 0.4843, 1d, 1d));
            temperatures.Add(33900.0);
            colors.Add(new Color4(0.3662, 0.4841, 1d, 1d));
            temperatures.Add(34000.0);
            colors.Add(new Color4(0.366, 0.4839, 1d, 1d));
            temperatures.Add(34100.0);
            colors.Add(new Color4(0.3658, 0.4837, 1d, 1d));
            temperatures.Add(34200.0);
            colors.Add(new Color4(0.3656, 0.4835, 1d, 1d));
            temperatures.Add(34300.0);
            colors.Add(new Color4(0.3654, 0.4833, 1d, 1d));
            temperatures.Add(34400.0);
            colors.Add(new Color4(0.3652, 0.4831, 1d, 1d));
            temperatures.Add(34500.0);
            colors.Add(new Color4(0.365, 0.483, 1d, 1d));
            temperatures.Add(34600.0);
            colors.Add(new Color4(0.3649, 0.4828, 1d, 1d));
            temperatures.Add(34700.0);
            colors.Add(new Color4(0.3647, 0.4826, 1d, 1d));
            temperatures.Add(34800.0);
            colors.Add(new Color4(0.3645, 0.4824, 1d, 1d));
            temperatures.Add(34900.0);
            colors.Add(new Color4(0.3643, 0.4822, 1d, 1d));
            temperatures.Add(35000.0);
            colors.Add(new Color4(0.3641, 0.4821, 1d, 1d));
            temperatures.Add(35100.0);
            colors.Add(new Color4(0.3639, 0.4819, 1d, 1d));
            temperatures.Add(35200.0);
            colors.Add(new Color4(0.3638, 0.4817, 1d, 1d));
            temperatures.Add(35300.0);
            colors.Add(new Color4(0.3636, 0.4815, 1d, 1d));
            temperatures.Add(35400.0);
            colors.Add(new Color4(0.3634, 0.4814, 1d, 1d));
            temperatures.Add(35500.0);
            colors.Add(new Color4(0.3632, 0.4812, 1d, 1d));
            temperatures.Add(35600.0);
            colors.Add(new Color4(0.363, 0.481, 1d, 1d));
            temperatures.Add(35700.0);
            colors.Add(new Color4(0.3629, 0.4809, 1d, 1d));
            temperatures.Add(35800.0);
            colors.Add(new Color4(0.3627, 0.4807, 1d, 1d));
            temperatures.Add(35900.0);
            colors.Add(new Color4(0.3625, 0.4805, 1d, 1d));
            temperatures.Add(36000.0);
            colors.Add(new Color4(0.3624, 0.4804, 1d, 1d));
            temperatures.Add(36100.0);
            colors.Add(new Color4(0.3622, 0.4802, 1d, 1d));
            temperatures.Add(36200.0);
            colors.Add(new Color4(0.362, 0.48, 1d, 1d));
            temperatures.Add(36300.0);
            colors.Add(new Color4(0.3619, 0.4799, 1d, 1d));
            temperatures.Add(36400.0);
            colors.Add(new Color4(0.3617, 0.4797, 1d, 1d));
            temperatures.Add(36500.0);
            colors.Add(new Color4(0.3615, 0.4796, 1d, 1d));
            temperatures.Add(36600.0);
            colors.Add(new Color4(0.3614, 0.4794, 1d, 1d));
            temperatures.Add(36700.0);
            colors.Add(new Color4(0.3612, 0.4792, 1d, 1d));
            temperatures.Add(36800.0);
            colors.Add(new Color4(0.361, 0.4791, 1d, 1d));
            temperatures.Add(36900.0);
            colors.Add(new Color4(0.3609, 0.4789, 1d, 1d));
            temperatures.Add(37000.0);
            colors.Add(new Color4(0.3607, 0.4788, 1d, 1d));
            temperatures.Add(37100.0);
            colors.Add(new Color4(0.3605, 0.4786, 1d, 1d));
            temperatures.Add(37200.0);
            colors.Add(new Color4(0.3604, 0.4785, 1d, 1d));
            temperatures.Add(37300.0);
            colors.Add(new Color4(0.3602, 0.4783, 1d, 1d));
            temperatures.Add(37400.0);
            colors.Add(new Color4(0.3601, 0.4782, 1d, 1d));
            temperatures.Add(37500.0);
            colors.Add(new Color4(0.3599, 0.478, 1d, 1d));
            temperatures.Add(37600.0);
            colors.Add(new Color4(0.3598, 0.4779, 1d, 1d));
            temperatures.Add(37700.0);
            colors.Add(new Color4(0.3596, 0.4777, 1d, 1d));
            temperatures.Add(37800.0);
            colors.Add(new Color4(0.3595, 0.4776, 1d, 1d));
            temperatures.Add(37900.0);
            colors.Add(new Color4(0.3593, 0.4774, 1d, 1d));
            temperatures.Add(38000.0);
            colors.Add(new Color4(0.3592, 0.4773, 1d, 1d));
            temperatures.Add(38100.0);
            colors.Add(new Color4(0.359, 0.4771, 1d, 1d));
            temperatures.Add(38200.0);
            colors.Add(new Color4(0.3589, 0.477, 1d, 1d));
            temperatures.Add(38300.0);
            colors.Add(new Color4(0.3587, 0.4768, 1d, 1d));
            temperatures.Add(38400.0);
            colors.Add(new Color4(0.3586, 0.4767, 1d, 1d));
            temperatures.Add(38500.0);
            colors.Add(new Color4(0.3584, 0.4766, 1d, 1d));
            temperatures.Add(38600.0);
            colors.Add(new Color4(0.3583, 0.4764, 1d, 1d));
            temperatures.Add(38700.0);
            colors.Add(new Color4(0.3581, 0.4763, 1d, 1d));
            temperatures.Add(38800.0);
            colors.Add(new Color4(0.358, 0.4761, 1d, 1d));
            temperatures.Add(38900.0);
            colors.Add(new Color4(0.3579, 0.476, 1d, 1d));
            temperatures.Add(39000.0);
            colors.Add(new Color4(0.3577, 0.4759, 1d, 1d));
            temperatures.Add(39100.0);
            colors.Add(new Color4(0.3576, 0.4757, 1d, 1d));
            temperatures.Add(39200.0);
            colors.Add(new Color4(0.3574, 0.4756, 1d, 1d));
            temperatures.Add(39300.0);
            colors.Add(new Color4(0.3573, 0.4755, 1d, 1d));
            temperatures.Add(39400.0);
            colors.Add(new Color4(0.3572, 0.4753, 1d, 1d));
            temperatures.Add(39500.0);
            colors.Add(new Color4(0.357, 0.4752, 1d, 1d));
            temperatures.Add(39600.0);
            colors.Add(new Color4(0.3569, 0.4751, 1d, 1d));
            temperatures.Add(39700.0);
            colors.Add(new Color4(0.3567, 0.4749, 1d, 1d));
            temperatures.Add(39800.0);
            colors.Add(new Color4(0.3566, 0.4748, 1d, 1d));
            temperatures.Add(39900.0);
            colors.Add(new Color4(0.3565, 0.4747, 1d, 1d));
            // This is the last stop. Color clamps any value above 40000 to this entry, and any
            // value below 1000 to the first.
            temperatures.Add(40000.0);
            colors.Add(new Color4(0.3563, 0.4745, 1d, 1d));
            // The input is already ascending, so the constructor's sort leaves the pairing as
            // written.
            return new ValueColorMap(temperatures, colors);
        }

        /// <summary>
        /// Built once when the type is initialized, and every caller receives the same instance. No
        /// member changes its stops, so sharing the instance does not let one caller affect
        /// another.
        /// </summary>
        public static ValueColorMap DefaultColorTemperatureMap { get; } = CreateDefaultColorTemperatureMap();

        #endregion

        #region Constructors

        /// <summary>
        /// Uses Rgb interpolation with flat shading off. RemoveTransparency, every Remap overload
        /// and several factories go through this constructor, so the maps they return carry these
        /// defaults whatever the source map used.
        /// </summary>
        public ValueColorMap(IEnumerable<double> values, IEnumerable<Color4> colors)
            : this(values, colors, Color4.InterpolationMode.Rgb, false)
        {
        }

        /// <summary>
        /// Accepts the values and colors in any order and stores them sorted by value. A color
        /// follows the value at the same input position. For example, values {3, 1, 2} with colors
        /// {A, B, C} become Values {1, 2, 3} and Colors {B, C, A}.
        /// </summary>
        public ValueColorMap(IEnumerable<double> values, IEnumerable<Color4> colors, Color4.InterpolationMode interpolationMode, bool flatShaded)
        {
            // Zip pairs by position and stops at the shorter sequence, so any extra values or
            // colors are dropped. OrderBy is a stable sort, so duplicate values keep their input
            // order. The query is deferred, so each of the two lines below enumerates both sources
            // and sorts again. The sources must therefore yield the same sequence each time.
            var sortedValues = values.Zip(colors, (a, b) => new Tuple<double, Color4>(a, b)).OrderBy(x => x.Item1);
            // Values and colors are extracted from the same sorted query, and both passes see the
            // same order only because the sort is stable and the sources repeat.
            _Values = sortedValues.Select(x => x.Item1).ToImmutableArray();
            _Colors = sortedValues.Select(x => x.Item2).ToImmutableArray();
            // The interpolation mode and flat flag are stored as given, without checks.
            _InterpolationMode = interpolationMode;
            _FlatShaded = flatShaded;
        }

        #endregion

        #region Base Functions

        /// <summary>
        /// Returns the color for a specified value
        /// </summary>
        /// <param name="value">The value for which the color is returned</param>
        /// <returns>The interpolated color</returns>
        public Color4 Color(double value)
        {
            // ImmutableArray.BinarySearch returns the index of a matching value, or the bitwise
            // complement of the index where the value would be inserted. When values repeat, it
            // may return any one of the equal entries.
            var index = _Values.BinarySearch(value);

            // An exact hit on a stop returns that stop's color directly, without interpolation,
            // even when FlatShaded is set.
            if (index >= 0)
            {
                return Colors[index];
            }

            // Bitwise complement operator (~) to get just the Index of where the number would go.
            index = ~index;
            // Insertion point 0 means the value lies below the first stop, so it takes the first
            // color. NaN also lands here, since double comparison orders NaN before every number.
            // An empty map gives ~(-1) = 0 here, and First then throws.
            if (index <= 0)
            {
                return Colors.First();
            }

            // An insertion point past the last index means the value exceeds every stop, so it
            // takes the last color.
            if (index >= Colors.Length)
            {
                return Colors.Last();
            }

            // For example, with Values {0, 10, 20} and value 15, BinarySearch returns ~2 = -3. The
            // index becomes 2, so lowerValue is 10 and higherValue is 20. The earlier checks
            // guarantee index - 1 >= 0 and index < Length.
            double lowerValue = Values[index - 1];
            double higherValue = Values[index];
            Color4 lowerColor = Colors[index - 1];
            Color4 higherColor = Colors[index];

            // With flat shading, a value just below the next stop still takes the lower color. In
            // the example above, 19 returns the color of stop 10.
            if (FlatShaded)
            {
                return lowerColor;
            }
            else
            {
                // Color4.Interpolate receives the value, the two bracketing values, their colors
                // and the stored mode, in that order. How the blend is computed for each mode is
                // decided inside Color4.
                return Color4.Interpolate(value, lowerValue, higherValue, lowerColor, higherColor, InterpolationMode);
            }
        }

        /// <summary>
        /// Returns the color for a specified value
        /// </summary>
        /// <param name="value">The value for which the color is returned</param>
        /// <param name="defaultColortIfOutOfRange">The default color returned if the value is outside the domain of this colormap</param>
        /// <returns>The interpolated color, or the default color if the value is outside this colormap's domain</returns>
        public Color4 Color(double value, Color4 defaultColortIfOutOfRange)
        {
            // Both bounds are inclusive. With stops from 0 to 100, a value of 100 goes through
            // Color and returns the last color, while 100.1 returns the given default. NaN fails
            // both comparisons and so reaches Color, which returns the first color. An empty map
            // throws in MinimumValue.
            if (value < MinimumValue || value > MaximumValue)
            {
                return defaultColortIfOutOfRange;
            }
            else
            {
                // Inside the range, the result is exactly what the one-argument overload returns,
                // including flat shading.
                return Color(value);
            }
        }

        /// <summary>
        /// Returns the value for a specified color
        /// </summary>
        /// <param name="color">The color for which the value, which is a weighted average of the two closest colors, is returned</param>
        /// <returns>The interpolated value</returns>
        public double Value(Color4 color)
        {
            // Ranks every stop color by the Magnitude of its Color4 difference from the input,
            // nearest first. OrderBy is stable, so equal distances keep the lower stop index
            // first. The whole list is built and sorted on every call.
            var closeColors = Colors
                .Select((x, i) => new { Index = i, Distance = (color - x).Magnitude() })
                .OrderBy(x => x.Distance).ToList();
            // Needs at least two colors. With one color, closeColors[1] is out of range and
            // indexing throws ArgumentOutOfRangeException.
            var low = Values[closeColors[0].Index];
            // The two nearest colors need not be neighbouring stops, so the result lies between
            // whatever two values they hold, and it can lie outside the interval that holds the
            // input color.
            var high = Values[closeColors[1].Index];
            var distLow = closeColors[0].Distance;
            var distHigh = closeColors[1].Distance;
            // Moves from the nearest stop's value toward the second stop's value in proportion to
            // distLow. For example, with low 0, high 10, distLow 1 and distHigh 3, the result is 0
            // + 10 * 1 / 4 = 2.5. An exact match gives distLow 0 and returns low.
            return low + (high - low) * distLow / (distLow + distHigh);
        }

        /// <summary>
        /// Returns the value for a fraction
        /// </summary>
        /// <param name="fraction">This is a fraction between 0 and 1</param>
        public double FractionValue(double fraction)
        {
            // Linear in the fraction and not clamped. With stops from 0 to 200, a fraction of 0.25
            // gives 50, a fraction of 1.5 gives 300, and -0.5 gives -100.
            return MinimumValue + fraction * (MaximumValue - MinimumValue);
        }

        /// <summary>
        /// Returns the color for a fraction
        /// </summary>
        /// <param name="fraction">This is a fraction between 0 and 1</param>
        public Color4 FractionColor(double fraction)
        {
            // A fraction outside 0..1 maps beyond the ends, and Color then clamps the result to
            // the first or last color.
            return Color(FractionValue(fraction));
        }

        /// <summary>
        /// Returns a remapped color map with transparency removed by blending with a solid white background color
        /// </summary>
        /// <returns>Remapped ValueColorMap</returns>
        public ValueColorMap RemoveTransparency()
        {
            // Delegates with opaque white as the background. Each component is 1, including alpha.
            return RemoveTransparency(new Color4(1, 1, 1, 1));
        }

        /// <summary>
        /// Returns a remapped color map with transparency removed by blending with a custom background color
        /// </summary>
        /// <returns>Remapped ValueColorMap</returns>
        public ValueColorMap RemoveTransparency(Color4 backgroundColor)
        {
            // Keeps the same values and replaces each color with Color4.RemoveTransmittance
            // against the background. Because the two-argument constructor is used, the result has
            // Rgb interpolation and no flat shading, whatever this map had.
            return new ValueColorMap(Values, Colors.Select(c => c.RemoveTransmittance(backgroundColor)));
        }

        /// <summary>
        /// Remaps the color map by using the minimum and maximum values of this colormap and generate new intermediate values (equally distributed) and return the new ValueColorMap
        /// </summary>
        /// <param name="valuesCount">The number of values in which the map will be remapped</param>
        /// <returns>Remapped ValueColorMap</returns>
        public ValueColorMap Remap(int valuesCount)
        {
            // Spreads valuesCount points evenly across the current range and samples this map at
            // each one. With stops from 0 to 100 and valuesCount 5, the new stops are 0, 25, 50,
            // 75 and 100. Stops that fall between the new points are lost.
            return Remap(CreateValues(Values.First(), Values.Last(), valuesCount));
        }

        /// <summary>
        /// Remaps the color map and sorts the provided values and returns the new ValueColorMap
        /// </summary>
        /// <param name="values">The new color map values</param>
        /// <returns>Remapped ValueColorMap</returns>
        public ValueColorMap Remap(IEnumerable<double> values)
        {
            // Each new stop's color is this map's Color at that value, so this map's mode, flat
            // shading and end clamping shape the samples. The returned map, however, uses Rgb and
            // no flat shading. The values sequence is enumerated by both arguments and again by
            // the constructor's deferred query, so it must repeat the same items.
            return new ValueColorMap(values, values.Select(Color));
        }

        /// <summary>
        /// Remaps a value scale based on a power law scale (higher values will be emphasized, lower values will be de-emphasized if remapping with a power greater than 1)
        /// </summary>
        /// <param name="powerLawExponent">The power law exponent</param>
        public ValueColorMap Remap(double powerLawExponent)
        {
            // Moves each stop to min + ((v - min) / range)^p * range and keeps the color the stop
            // had before. With min 0, range 100 and p = 2, the stop at 50 moves to 25, so the
            // upper half's colors stretch over three quarters of the range. Exponent 1 leaves the
            // stops in place, and any positive exponent keeps min and max fixed.
            return new ValueColorMap(Values.Select(v => (Math.Pow((v - MinimumValue) / ValueRange, powerLawExponent) * ValueRange) + MinimumValue), Values.Select(Color));
        }

        /// <summary>
        /// Produces count values spaced evenly from min to max, both ends included; for example (0,
        /// 100, 5) gives 0, 25, 50, 75, 100. The sequence is lazy and recomputed on each
        /// enumeration. A count of 0 gives an empty sequence, and a negative count makes
        /// Enumerable.Range throw ArgumentOutOfRangeException.
        /// </summary>
        public static IEnumerable<double> CreateValues(double min, double max, int count)
        {
            // (max - min) is a double, so the multiplication by i and the division by the int
            // count - 1 both happen in floating point, and no integer truncation occurs.
            return Enumerable.Range(0, count).Select(i => min + (max - min) * i / (count - 1));
        }

        #endregion

        #region Static Factory Methods

        #region General

        /// <returns>A pseudocolor scheme is useful when the maximum amount of contrast is needed when examining simulation results. The red colors show the brightest areas, and the blue colors show the darkest areas.</returns>
        public static ValueColorMap DefaultPseudoColor(double min, double max, double transparency)
        {
            // Opacity is 1 - transparency, so a transparency of 0.25 gives alpha 0.75. Nothing
            // clamps the result to 0..1.
            double alpha = 1 - transparency;
            // Listed from the lowest value to the highest: blue, cyan, green, yellow, red, all
            // with the same alpha.
            var colors = new List<Color4>() {
                new Color4(0, 0, 1, alpha),
                new Color4(0, 1, 1, alpha),
                new Color4(0, 1, 0, alpha),
                new Color4(1, 1, 0, alpha),
                new Color4(1, 0, 0, alpha)
            };
            // One evenly spaced stop per color. With min 0 and max 100, the stops are 0, 25, 50,
            // 75 and 100.
            return new ValueColorMap(CreateValues(min, max, colors.Count()), colors);
        }

        /// <returns>A grayscale colorscheme that goes from black to white</returns>
        public static ValueColorMap DefaultGrayscale(double min, double max, double transparency)
        {
            // Two stops, black at min and white at max, each with alpha 1 - transparency. The
            // constructor sorts by value, so black stays paired with min even when min is greater
            // than max.
            return new ValueColorMap(new double[] { min, max }, new Color4[] {
                new Color4 (0, 0, 0, 1 - transparency),
                new Color4 (1, 1, 1, 1 - transparency)
            });
        }

        #endregion

        #region Contours

        /// <summary>
        /// Three colors spread from the smallest to the largest of the given values: blue at the
        /// low end, yellow in the middle, red at the high end.
        /// </summary>
        public static ValueColorMap ContoursBlueYellowRedColorScheme(IEnumerable<double> values, double transparency)
        {
            // This alpha is later replaced in ContoursInterpolatedColorScheme by the same 1 -
            // transparency, so the result is unchanged.
            double alpha = 1 - transparency;
            var colors = new List<Color4>() {
                new Color4 (0, 0, 1, alpha),
                new Color4 (1, 1, 0, alpha),
                new Color4 (1, 0, 0, alpha)
            };
            // The colors go to the general overload, which spaces them over the values' range and
            // remaps onto the values when there are more than three.
            return ContoursInterpolatedColorScheme(values, colors, Color4.InterpolationMode.Rgb, transparency);
        }

        /// <summary>
        /// Spaces eleven colors over min..max in tenths. With min 0 and max 100, the stops are 0,
        /// 10, ..., 100. The last two entries are identical, so every value from 90 to 100 gets the
        /// same color.
        /// </summary>
        public static ValueColorMap CustomPseudoColorDaylightAutonomy(double min, double max, double transparency)
        {
            double alpha = 1 - transparency;
            var colors = new List<Color4>() {
                new Color4(.25, 0, .5 , alpha),
                new Color4(0, 0, 1, alpha),
                new Color4(0, .5, 1, alpha),
                new Color4(0, .75, 1, alpha),
                new Color4(0, 1, 1, alpha),
                new Color4(0, 1, .75, alpha),
                new Color4(.5, 1, .5, alpha),
                new Color4(1, 1, 0, alpha),
                new Color4(1, .75, 0, alpha),
                new Color4(1, .5, 0, alpha),
                new Color4(1, .5, 0, alpha),
            };
            // Passes Rgb and false explicitly, which are the same settings the two-argument
            // constructor would apply.
            return new ValueColorMap(CreateValues(min, max, colors.Count()), colors, Color4.InterpolationMode.Rgb, false);
        }


        /// <summary>
        /// Uses opaque blue for the low end and opaque red for the high end. Their alpha is
        /// replaced by the transparency downstream.
        /// </summary>
        public static ValueColorMap ContoursInterpolatedColorScheme(IEnumerable<double> values, Color4.InterpolationMode mode, double transparency)
        {
            return ContoursInterpolatedColorScheme(values, new Color4(0, 0, 1, 1), new Color4(1, 0, 0, 1), mode, transparency);
        }

        /// <summary>
        /// Wraps the two end colors into an array so the list overload handles spacing,
        /// transparency and remapping.
        /// </summary>
        public static ValueColorMap ContoursInterpolatedColorScheme(IEnumerable<double> values, Color4 min, Color4 max, Color4.InterpolationMode mode, double transparency)
        {
            return ContoursInterpolatedColorScheme(values, new Color4[] { min, max }, mode, transparency);
        }

        public static ValueColorMap ContoursInterpolatedColorScheme(IEnumerable<double> values, IEnumerable<Color4> colors, Color4.InterpolationMode mode, double transparency)
        {
            // Only the extremes of values matter for the stop positions. Enumerable.Min and Max
            // throw InvalidOperationException on an empty sequence, and the values are enumerated
            // once for each call.
            var min = values.Min();
            var max = values.Max();
            // One evenly spaced stop per color between the smallest and largest value; two colors
            // give stops exactly at min and max.
            var textValues = CreateValues(min, max, colors.Count());
            // Deferred: each color is passed through WithA with 1 - transparency when the
            // constructor enumerates it, so any alpha in the input colors is not used.
            var textColors = colors.Select(color => color.WithA(1 - transparency));

            // The requested interpolation mode is kept here, so the colors sampled by any later
            // Remap are blended with it.
            var fromVal = new ValueColorMap(textValues, textColors, mode, false);

            // With more values than colors, the map is resampled at each given value. For example,
            // values {0, 5, 10, 15} with two colors give stops at 0 and 15, then four stops. Remap
            // returns an Rgb map, but its stops already hold colors blended in the chosen mode.
            // With no more values than colors, the values only set min and max.
            if (values.Count() > colors.Count())
            {
                // this is to allow for more contour labels (values) than specified colors...
                fromVal = fromVal.Remap(values);
            }
            return fromVal;
        }

        /// <summary>
        /// Defaults to smooth shading and the non-reversed palette order.
        /// </summary>
        public static ValueColorMap ContoursFixedColorScheme(IEnumerable<double> values, double transparency)
        {
            return ContoursFixedColorScheme(values, transparency, false, false);
        }

        /// <summary>
        /// Picks a fixed palette whose size matches the number of values, from 1 to 11. Larger
        /// counts are derived from the 11-color palette. Each color is paired with the value at the
        /// same input position.
        /// </summary>
        public static ValueColorMap ContoursFixedColorScheme(IEnumerable<double> values, double transparency, bool flatShaded, bool reversed)
        {
            // The same opacity is applied to every palette entry.
            double alpha = 1 - transparency;
            var colors = new List<Color4>() { };
            // Count enumerates values, and the constructor enumerates them again later.
            switch (values.Count())
            {
                // Each case adds exactly as many colors as there are values, then jumps to case 0
                // for ordering, since C# does not let one case fall through into the next.
                case 1:
                    // A single value gets a single red stop, and Color then returns red for every
                    // input.
                    colors.Add(new Color4(1, 0, 0, alpha));
                    goto case 0;
                case 2:
                    colors.Add(new Color4(1, 0, 0, alpha));
                    colors.Add(new Color4(0, 0, 1, alpha));
                    goto case 0;
                case 3:
                    colors.Add(new Color4(1, 0, 0, alpha));
                    colors.Add(new Color4(0, 1, 0, alpha));
                    colors.Add(new Color4(0, 0, 1, alpha));
                    goto case 0;
                case 4:
                    colors.Add(new Color4(1, 0, 0, alpha));
                    colors.Add(new Color4(1, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 0, alpha));
                    colors.Add(new Color4(0, 0, 1, alpha));
                    goto case 0;
                case 5:
                    colors.Add(new Color4(1, 0, 0, alpha));
                    colors.Add(new Color4(1, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 1, alpha));
                    colors.Add(new Color4(0, 0, 1, alpha));
                    goto case 0;
                case 6:
                    colors.Add(new Color4(1, 0, 0, alpha));
                    colors.Add(new Color4(1, .5, 0, alpha));
                    colors.Add(new Color4(1, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 1, alpha));
                    colors.Add(new Color4(0, 0, 1, alpha));
                    goto case 0;
                case 7:
                    colors.Add(new Color4(1, 0, 0, alpha));
                    colors.Add(new Color4(1, .5, 0, alpha));
                    colors.Add(new Color4(1, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 1, alpha));
                    colors.Add(new Color4(0, 0, 1, alpha));
                    colors.Add(new Color4(.5, 0, 1, alpha));
                    goto case 0;
                case 8:
                    colors.Add(new Color4(1, 0, 1, alpha));
                    colors.Add(new Color4(1, 0, 0, alpha));
                    colors.Add(new Color4(1, .5, 0, alpha));
                    colors.Add(new Color4(1, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 1, alpha));
                    colors.Add(new Color4(0, 0, 1, alpha));
                    colors.Add(new Color4(.5, 0, 1, alpha));
                    goto case 0;
                case 9:
                    colors.Add(new Color4(1, 0, 1, alpha));
                    colors.Add(new Color4(1, 0, 0, alpha));
                    colors.Add(new Color4(1, .5, 0, alpha));
                    colors.Add(new Color4(1, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 1, alpha));
                    colors.Add(new Color4(0, 0, 1, alpha));
                    colors.Add(new Color4(.5, 0, 1, alpha));
                    colors.Add(new Color4(.625, .5, .375, alpha));
                    goto case 0;
                case 10:
                    colors.Add(new Color4(1, 0, 1, alpha));
                    colors.Add(new Color4(1, 0, 0, alpha));
                    colors.Add(new Color4(1, .5, 0, alpha));
                    colors.Add(new Color4(1, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 1, alpha));
                    colors.Add(new Color4(0, 0, 1, alpha));
                    colors.Add(new Color4(.5, 0, 1, alpha));
                    colors.Add(new Color4(.625, .5, .375, alpha));
                    colors.Add(new Color4(0, 0, 0, alpha));
                    goto case 0;
                case 11:
                    colors.Add(new Color4(1, 1, 1, alpha));
                    colors.Add(new Color4(1, 0, 1, alpha));
                    colors.Add(new Color4(1, 0, 0, alpha));
                    colors.Add(new Color4(1, .5, 0, alpha));
                    colors.Add(new Color4(1, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 0, alpha));
                    colors.Add(new Color4(0, 1, 1, alpha));
                    colors.Add(new Color4(0, 0, 1, alpha));
                    colors.Add(new Color4(.5, 0, 1, alpha));
                    colors.Add(new Color4(.625, .5, .375, alpha));
                    colors.Add(new Color4(0, 0, 0, alpha));
                    goto case 0;
                // More than 11 values: an 11-stop fixed map is built from the first and last
                // values as listed, not from their minimum and maximum, and is sampled at each
                // value through Remap. The recursive call has exactly 11 values, so it ends in
                // case 11. The samples follow its flat shading, but the returned map is Rgb and
                // not flat.
                default:
                    // too many values, we just defer to interpolating between the base colors...
                    return ContoursFixedColorScheme(CreateValues(values.First(), values.Last(), 11), transparency, flatShaded, reversed).Remap(values);
                // Reached directly when values is empty, which leaves colors empty and yields a
                // map with no stops, and through goto from every sized case.
                case 0:
                    // Each palette is written from the color for the last value to the color for
                    // the first. When not reversed, the list is flipped: with two ascending
                    // values, blue pairs with the lower value and red with the higher. reversed =
                    // true keeps red at the lower value.
                    if (!reversed)
                    {
                        colors.Reverse();
                    }
                    break;
            }
            // Colors attach to values by input position before the constructor sorts them. If the
            // values arrive in descending order, the palette runs the other way along the value
            // axis.
            return new ValueColorMap(values, colors, Color4.InterpolationMode.Rgb, flatShaded);
        }

        #endregion

        #endregion

        #region Equatable Implementation

        /// <summary>
        /// Caches the hash after the first GetHashCode call. The field has no DataMember, so the
        /// data contract serializer does not write it, and the hash is computed again when first
        /// requested.
        /// </summary>
        [NonSerialized]
        private int? _hashCodeCache;

        /// <summary>
        /// Checks reference identity first, then null, then the exact runtime type, and only then
        /// compares fields through the typed overload.
        /// </summary>
        public override bool Equals(object other)
        {
            if (object.ReferenceEquals(this, other))
            {
                return true;
            }

            if (other == null)
            {
                return false;
            }

            // An exact type match is required, so an instance of a derived type never equals a
            // base instance, even with identical fields.
            if (this.GetType() != other.GetType())
            {
                return false;
            }

            return this.Equals((ValueColorMap)other);
        }

        /// <summary>
        /// Compares values, colors, interpolation mode and flat flag in that order with
        /// MemberwiseSingleObjectComparer, and stops at the first difference. The cached hash is
        /// not consulted.
        /// </summary>
        public bool Equals(ValueColorMap other)
        {
            if (other == null)
            {
                return false;
            }

            // A new comparer is created on every call.
            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals(this._Values, other._Values)) { return false; }
            if (!comparer.Equals(this._Colors, other._Colors)) { return false; }
            if (!comparer.Equals(this._InterpolationMode, other._InterpolationMode)) { return false; }
            if (!comparer.Equals(this._FlatShaded, other._FlatShaded)) { return false; }

            return true;
        }

        /// <summary>
        /// The hash covers only the interpolation mode and the flat flag. Equal maps always share
        /// these two fields, so they get equal hashes. Maps that differ only in stops collide, and
        /// hash-based collections then fall back on Equals.
        /// </summary>
        public override int GetHashCode()
        {
            if (_hashCodeCache == null)
            {
                // The fields feeding the hash are set once during construction, so computing it a
                // single time and reusing it gives the same result as recomputing.
                _hashCodeCache = HashCodeCreator.Create(new int[] { _InterpolationMode.GetHashCode(), _FlatShaded.GetHashCode() });
            }

            return _hashCodeCache.Value;
        }

        #endregion
    }
}
