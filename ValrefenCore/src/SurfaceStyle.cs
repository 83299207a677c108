/*
 * Describes how a surface is drawn: a fill color or texture with its own visibility and underlay
 * factor, plus an edge line style with a separate visibility. A constructor sets all state once,
 * and afterwards it is only read through getters, so equality and hashing can treat instances as
 * values. Field initializers supply the default fill color, underlay factor and edge style, and
 * each constructor overrides only the fields it takes. Equals compares all six fields through
 * MemberwiseSingleObjectComparer, and GetHashCode combines the same six fields and caches the
 * result.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class SurfaceStyle : IEquatable<SurfaceStyle>
    {
        /// <summary>
        /// Shared defaults for the field initializers below; one edge style object is built here
        /// and reused by every instance that is not given its own.
        /// </summary>
        private static readonly Color4 DefaultFillColor = new Color4(0.5, 0.5, 0.5, 1.0);
        private const double DefaultLineWidth = 1.0;
        private static readonly Color4 DefaultEdgeColor = new Color4(0, 0, 0, 1);
        private static readonly LineStyle DefaultEdgeStyle = new LineStyle(DefaultEdgeColor, DefaultLineWidth);

        /// <summary>
        /// Front is 0, so any visibility field a constructor leaves unset reads as Front; None is
        /// -1 and appears only where a constructor assigns it.
        /// </summary>
        public enum Visiblity
        {
            None = -1,
            Front = 0,
            Back = 1,
            FrontAndBack = 2
        }

        /// <summary>
        /// Initializers run before every constructor body, including the parameterless one, so a
        /// constructor that sets only a texture still keeps the default fill color, an underlay
        /// factor of 1.0 and the default edge style.
        /// </summary>
        [DataMember(Name = "FillColor")] private Color4 _FillColor = DefaultFillColor;
        [DataMember(Name = "FillVisibility")] private Visiblity _FillVisibility;
        [DataMember(Name = "FillUnderlayFactor")] private double _FillUnderlayFactor = 1.0;
        /// <summary>
        /// Stays null unless a texture constructor sets it; a null texture is hashed as 0.
        /// </summary>
        [DataMember(Name = "Texture")] private TextureOptions _Texture;
        [DataMember(Name = "EdgeStyle")] private LineStyle _EdgeStyle = DefaultEdgeStyle;
        [DataMember(Name = "EdgeVisibility")] private Visiblity _EdgeVisibility;

        public SurfaceStyle()
        { }

        /// <summary>
        /// Fill-only constructors like this one set EdgeVisibility to None, which hides the default
        /// edge, while fill visibility stays Front unless given.
        /// </summary>
        public SurfaceStyle(Color4 fillColor)
        {
            _FillColor = fillColor;
            _EdgeVisibility = Visiblity.None;
        }

        public SurfaceStyle(Color4 fillColor, Visiblity fillVisibility)
        {
            _FillColor = fillColor;
            _FillVisibility = fillVisibility;
            _EdgeVisibility = Visiblity.None;
        }

        public SurfaceStyle(Color4 fillColor, double fillUnderlayFactor)
        {
            _FillColor = fillColor;
            _FillUnderlayFactor = fillUnderlayFactor;
            _EdgeVisibility = Visiblity.None;
        }

        public SurfaceStyle(TextureOptions texture)
        {
            _Texture = texture;
            _EdgeVisibility = Visiblity.None;
        }

        public SurfaceStyle(TextureOptions texture, double fillUnderlayFactor)
        {
            _Texture = texture;
            _FillUnderlayFactor = fillUnderlayFactor;
            _EdgeVisibility = Visiblity.None;
        }

        /// <summary>
        /// Edge-only constructors set FillVisibility to None, so the default fill color is kept but
        /// not shown, while EdgeVisibility stays Front unless given.
        /// </summary>
        public SurfaceStyle(LineStyle edgeStyle)
        {
            _EdgeStyle = edgeStyle;
            _FillVisibility = Visiblity.None;
        }

        public SurfaceStyle(LineStyle edgeStyle, Visiblity edgeVisibility)
        {
            _EdgeStyle = edgeStyle;
            _EdgeVisibility = edgeVisibility;
            _FillVisibility = Visiblity.None;
        }

        /// <summary>
        /// Constructors that take both fill and edge leave both visibilities at Front, and an edge
        /// given only as a color gets DefaultLineWidth.
        /// </summary>
        public SurfaceStyle(Color4 fillColor, Color4 edgeColor)
        {
            _FillColor = fillColor;
            _EdgeStyle = new LineStyle(edgeColor, DefaultLineWidth);
        }

        public SurfaceStyle(Color4 fillColor, double fillUnderlayFactor, Color4 edgeColor)
        {
            _FillColor = fillColor;
            _FillUnderlayFactor = fillUnderlayFactor;
            _EdgeStyle = new LineStyle(edgeColor, DefaultLineWidth);
        }

        public SurfaceStyle(Color4 fillColor, LineStyle edgeStyle)
        {
            _FillColor = fillColor;
            _EdgeStyle = edgeStyle;
        }

        public SurfaceStyle(Color4 fillColor, LineStyle edgeStyle, TextureOptions texture)
        {
            _FillColor = fillColor;
            _EdgeStyle = edgeStyle;
            _Texture = texture;
        }

        /// <summary>
        /// Only the visibilities are chosen here, and colors, underlay factor and edge style keep
        /// their defaults.
        /// </summary>
        public SurfaceStyle(Visiblity fillVisibility, Visiblity edgeVisibility)
        {
            _FillVisibility = fillVisibility;
            _EdgeVisibility = edgeVisibility;
        }

        public SurfaceStyle(Visiblity fillVisibility, double fillUnderlayFactor, Visiblity edgeVisibility)
        {
            _FillVisibility = fillVisibility;
            _EdgeVisibility = edgeVisibility;
            _FillUnderlayFactor = fillUnderlayFactor;
        }

        public SurfaceStyle(Color4 fillColor, Visiblity fillVisibility, Color4 edgeColor, Visiblity edgeVisibility)
        {
            _FillColor = fillColor;
            _FillVisibility = fillVisibility;
            _EdgeStyle = new LineStyle(edgeColor, DefaultLineWidth);
            _EdgeVisibility = edgeVisibility;
        }

        public SurfaceStyle(Color4 fillColor, Visiblity fillVisibility, LineStyle edgeStyle, Visiblity edgeVisibility)
        {
            _FillColor = fillColor;
            _FillVisibility = fillVisibility;
            _EdgeStyle = edgeStyle;
            _EdgeVisibility = edgeVisibility;
        }

        public SurfaceStyle(Color4 fillColor, Visiblity fillVisibility, double fillUnderlayFactor,
            TextureOptions texture,
            LineStyle edgeStyle, Visiblity edgeVisibility)
        {
            _FillColor = fillColor;
            _FillVisibility = fillVisibility;
            _FillUnderlayFactor = fillUnderlayFactor;
            _Texture = texture;
            _EdgeStyle = edgeStyle;
            _EdgeVisibility = edgeVisibility;
        }

        public Color4 FillColor
        { get { return _FillColor; } }

        public Visiblity FillVisibility
        { get { return _FillVisibility; } }

        public double FillUnderlayFactor
        { get { return _FillUnderlayFactor; } }

        public TextureOptions Texture
        { get { return _Texture; } }

        public LineStyle EdgeStyle
        { get { return _EdgeStyle; } }

        public Visiblity EdgeVisibility
        { get { return _EdgeVisibility; } }

        public override bool Equals(object other)
        {
            // The class declares no == operator, so this compares references; the runtime type
            // check below keeps a derived instance unequal to a base one even when their fields
            // match.
            if (this == other)
            { return true; }
            if (other == null)
            { return false; }
            if (GetType() != other.GetType())
            { return false; }
            return Equals((SurfaceStyle)other);
        }

        public bool Equals(SurfaceStyle other)
        {
            if (other == null)
            { return false; }

            // Fields are compared one at a time in declaration order, and the first mismatch
            // returns false.
            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals(_FillColor, other._FillColor))
            { return false; }

            if (!comparer.Equals(_FillVisibility, other._FillVisibility))
            { return false; }

            if (!comparer.Equals(_FillUnderlayFactor, other._FillUnderlayFactor))
            { return false; }

            if (!comparer.Equals(_Texture, other._Texture))
            { return false; }

            if (!comparer.Equals(_EdgeStyle, other._EdgeStyle))
            { return false; }

            if (!comparer.Equals(_EdgeVisibility, other._EdgeVisibility))
            { return false; }

            return true;
        }

        /// <summary>
        /// This is not a data member, so it is never serialized; caching it holds because no field
        /// changes after construction.
        /// </summary>
        private int? _hashCodeCache;

        public override int GetHashCode()
        {
            if (_hashCodeCache != null)
            { return _hashCodeCache.Value; }

            // Null reference fields contribute 0, so a style without a texture can still be
            // hashed.
            _hashCodeCache = HashCodeCreator.Create(
                _FillColor?.GetHashCode() ?? 0, _FillVisibility.GetHashCode(),
                _FillUnderlayFactor.GetHashCode(),
                _Texture?.GetHashCode() ?? 0,
                _EdgeStyle?.GetHashCode() ?? 0, _EdgeVisibility.GetHashCode());
            return _hashCodeCache.Value;
        }
    }
}
