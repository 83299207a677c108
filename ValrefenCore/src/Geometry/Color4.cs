using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// An immutable colour with red, green, blue and alpha from 0 to 1. Alpha is the opacity, so the
    /// transmittance is 1 - A.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class Color4 : IEquatable<Color4>
    {
        public enum InterpolationMode
        {
            Rgb,
            /// <summary>
            /// Through hue, saturation and lightness, with the hue going the long way round the circle.
            /// </summary>
            HslLong
        }

        /// <summary>
        /// The byte order of a packed integer colour, from the most significant byte down; Bgr
        /// holds red in the lowest byte.
        /// </summary>
        public enum IntegerMode
        {
            Bgr
        }

        public static Color4 SilverLight { get; } = new Color4(0.85, 0.85, 0.85, 1);

        [DataMember(Name = "R")]
        private double _R;
        [DataMember(Name = "G")]
        private double _G;
        [DataMember(Name = "B")]
        private double _B;
        [DataMember(Name = "A")]
        private double _A;

        private int? _hashCodeCache;

        [Newtonsoft.Json.JsonConstructor]
        private Color4()
        {
        }

        public Color4(double r, double g, double b, double a)
        {
            _R = r;
            _G = g;
            _B = b;
            _A = a;
        }

        public Color4(double r, double g, double b)
            : this(r, g, b, 1)
        {
        }

        public Color4(Vector3 rgb, double a)
            : this(rgb.X, rgb.Y, rgb.Z, a)
        {
        }

        /// <summary>
        /// Unpacks 8-bit channels; alpha is 1.
        /// </summary>
        public Color4(int value, IntegerMode mode)
            : this((value & 0xFF) / 255.0, ((value >> 8) & 0xFF) / 255.0, ((value >> 16) & 0xFF) / 255.0, 1)
        {
        }

        /// <summary>
        /// Reads three or four numbers separated by spaces, commas or brackets, as written; a missing
        /// alpha is 1.
        /// </summary>
        public Color4(string text)
        {
            double[] values = Vector3.ParseNumbers(text);
            _R = values[0];
            _G = values[1];
            _B = values[2];
            _A = values.Length > 3 ? values[3] : 1;
        }

        public double R => _R;
        public double G => _G;
        public double B => _B;
        public double A => _A;

        public double Transmittance => 1 - _A;

        public Color4 WithA(double value) => new Color4(_R, _G, _B, value);

        public double[] Values() => [_R, _G, _B, _A];

        public double Magnitude() => Math.Sqrt((_R * _R) + (_G * _G) + (_B * _B) + (_A * _A));

        public Vector3 ToVector3() => new Vector3(_R, _G, _B);

        public double X => _R;
        public double Y => _G;
        public double Z => _B;
        public double W => _A;

        public byte ByteR => ToByte(_R);
        public byte ByteG => ToByte(_G);
        public byte ByteB => ToByte(_B);
        public byte ByteA => ToByte(_A);

        private static byte ToByte(double value) => (byte)Math.Round(value.Bound(0, 1) * 255);

        /// <summary>
        /// Packs the 8-bit channels with red in the lowest byte, the inverse of IntegerMode.Bgr.
        /// </summary>
        public int ToBgr() => ByteR | (ByteG << 8) | (ByteB << 16);

        /// <summary>
        /// The photopic (luminance-weighted) mean of the red, green and blue channels, 1 for white:
        /// the share of light a surface of this colour reflects.
        /// </summary>
        public double Reflectance => (0.2126 * _R) + (0.7152 * _G) + (0.0722 * _B);

        /// <summary>
        /// The same photopic mean, read as the share of light a source or filter of this colour
        /// emits or passes.
        /// </summary>
        public double Emittance => Reflectance;

        /// <summary>
        /// The colour scaled to the given reflectance; black becomes the grey of that reflectance.
        /// </summary>
        public Color4 WithReflectance(double value)
        {
            double reflectance = Reflectance;
            return reflectance == 0 ? new Color4(value, value, value, _A) : new Color4(_R * value / reflectance, _G * value / reflectance, _B * value / reflectance, _A);
        }

        public Color4 WithTransmittance(double value) => WithA(1 - value);

        /// <summary>
        /// Black on light colours and white on dark ones.
        /// </summary>
        public Color4 ContrastColorBlackOrWhite() => Reflectance > 0.5 ? new Color4(0, 0, 0, 1) : new Color4(1, 1, 1, 1);

        /// <summary>
        /// The colour as seen over the background, made opaque.
        /// </summary>
        public Color4 RemoveTransmittance(Color4 background) =>
            new Color4((_R * _A) + (background._R * (1 - _A)), (_G * _A) + (background._G * (1 - _A)), (_B * _A) + (background._B * (1 - _A)), 1);

        #region Hue, saturation and lightness

        /// <summary>
        /// The HSL lightness, the mean of the largest and smallest channel.
        /// </summary>
        public double L => (Math.Max(_R, Math.Max(_G, _B)) + Math.Min(_R, Math.Min(_G, _B))) / 2;

        /// <summary>
        /// The same hue and saturation at another lightness, clamped to [0, 1].
        /// </summary>
        public Color4 WithL(double value)
        {
            var (h, s, _) = ToHsl();
            return FromHsl(h, s, value.Bound(0, 1), _A);
        }

        private (double H, double S, double L) ToHsl()
        {
            double max = Math.Max(_R, Math.Max(_G, _B));
            double min = Math.Min(_R, Math.Min(_G, _B));
            double l = (max + min) / 2;
            double delta = max - min;
            if (delta == 0)
                return (0, 0, l);
            double s = delta / (1 - Math.Abs((2 * l) - 1));
            double h = max == _R ? ((_G - _B) / delta) % 6 : max == _G ? ((_B - _R) / delta) + 2 : ((_R - _G) / delta) + 4;
            h *= 60;
            return (h < 0 ? h + 360 : h, s, l);
        }

        private static Color4 FromHsl(double h, double s, double l, double a)
        {
            double c = (1 - Math.Abs((2 * l) - 1)) * s;
            double hh = (((h % 360) + 360) % 360) / 60;
            double x = c * (1 - Math.Abs((hh % 2) - 1));
            double m = l - (c / 2);
            var (r, g, b) = ((int)hh) switch
            {
                0 => (c, x, 0d),
                1 => (x, c, 0d),
                2 => (0d, c, x),
                3 => (0d, x, c),
                4 => (x, 0d, c),
                _ => (c, 0d, x)
            };
            return new Color4(r + m, g + m, b + m, a);
        }

        #endregion

        /// <summary>
        /// The colour at value between the colours at lowerValue and higherValue.
        /// </summary>
        public static Color4 Interpolate(double value, double lowerValue, double higherValue, Color4 lowerColor, Color4 higherColor, InterpolationMode mode)
        {
            double f = higherValue == lowerValue ? 0 : (value - lowerValue) / (higherValue - lowerValue);
            double a = lowerColor._A + ((higherColor._A - lowerColor._A) * f);
            if (mode == InterpolationMode.HslLong)
            {
                var low = lowerColor.ToHsl();
                var high = higherColor.ToHsl();
                double dh = high.H - low.H;
                // The long way round is the arc of more than 180 degrees.
                if (Math.Abs(dh) < 180)
                    dh = dh > 0 ? dh - 360 : dh + 360;
                return FromHsl(low.H + (dh * f), low.S + ((high.S - low.S) * f), low.L + ((high.L - low.L) * f), a);
            }
            return new Color4(
                lowerColor._R + ((higherColor._R - lowerColor._R) * f),
                lowerColor._G + ((higherColor._G - lowerColor._G) * f),
                lowerColor._B + ((higherColor._B - lowerColor._B) * f),
                a);
        }

        public static Color4 operator -(Color4 a, Color4 b) => new Color4(a._R - b._R, a._G - b._G, a._B - b._B, a._A - b._A);
        public static Color4 operator /(Color4 a, double d) => new Color4(a._R / d, a._G / d, a._B / d, a._A / d);
        public static Color4 operator /(Color4 a, Color4 b) => new Color4(a._R / b._R, a._G / b._G, a._B / b._B, a._A / b._A);

        public static bool operator ==(Color4? a, Color4? b) => a is null ? b is null : a.Equals(b);
        public static bool operator !=(Color4? a, Color4? b) => !(a == b);

        public override string ToString() => $"({_R}, {_G}, {_B}, {_A})";

        public override bool Equals(object? obj) => Equals(obj as Color4);

        public bool Equals(Color4? other) => other is not null && _R == other._R && _G == other._G && _B == other._B && _A == other._A;

        public override int GetHashCode() => _hashCodeCache ??= HashCodeCreator.Create(_R.GetHashCode(), _G.GetHashCode(), _B.GetHashCode(), _A.GetHashCode());
    }
}
