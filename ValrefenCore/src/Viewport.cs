/*
 * Describes an immutable rectangle whose stored origin and size are already shrunk inward by a
 * margin. The Original* members add the margin back to recover the outer rectangle.
 * CalculateViewportPosition projects a 3D point into this inner rectangle. The object is
 * serialized through its private fields, compares member by member, and caches its hash code on
 * first use.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class Viewport : IEquatable<Viewport>
    {
        public Viewport()
            : this(Vector2.Origin, Vector2.Origin)
        {
        }
        public Viewport(double leftX, double bottomY, double widthX, double heightY)
            : this(leftX, bottomY, widthX, heightY, 0)
        {
        }
        public Viewport(double leftX, double bottomY, double widthX, double heightY, double margin)
            : this(new Vector2(leftX, bottomY), new Vector2(widthX, heightY), margin)
        {
        }
        public Viewport(Vector2 origin, Vector2 size)
            : this(origin, size, 0)
        {
        }
        /// <summary>
        /// Moves the origin in by the margin and takes twice the margin off the size. If Vector2
        /// applies the scalar to each component, origin (0,0), size (100,50) and margin 5 become
        /// origin (5,5) and size (90,40). A margin of half the width or more leaves a size that
        /// IsValid rejects.
        /// </summary>
        public Viewport(Vector2 origin, Vector2 size, double margin)
        {
            _Origin = origin + margin;
            _Size = size - margin * 2;
            _Margin = margin;
        }

        /// <summary>
        /// Both inner dimensions must be strictly positive, so a zero size or an oversized margin
        /// makes the viewport invalid.
        /// </summary>
        public bool IsValid
        {
            get
            {
                return Size.X > 0 && Size.Y > 0;
            }
        }
        public Vector2 Origin
        {
            get
            {
                return _Origin;
            }
        }
        /// <summary>
        /// Reverses the inset applied in the constructor, giving back the origin that was passed
        /// in, apart from floating-point rounding.
        /// </summary>
        public Vector2 OriginalOrigin
        {
            get
            {
                return Origin - Margin;
            }
        }
        public Vector2 Size
        {
            get
            {
                return _Size;
            }
        }
        public Vector2 OriginalSize
        {
            get
            {
                return Size + Margin * 2;
            }
        }
        public double Margin
        {
            get
            {
                return _Margin;
            }
        }
        public Vector2 Center
        {
            get
            {
                // Takes the midpoint of the two opposite corners of the inner rectangle.
                return Vector2.MidPoint(Origin, new Vector2(Origin.X + Size.X, Origin.Y + Size.Y));
            }
        }
        /// <summary>
        /// With double division, a zero inner height gives infinity or NaN rather than throwing.
        /// </summary>
        public double AspectRatio
        {
            get
            {
                return Size.X / Size.Y;
            }
        }
        public double OriginalAspectRatio
        {
            get
            {
                return OriginalSize.X / OriginalSize.Y;
            }
        }

        /// <summary>
        /// Treats the point as homogeneous with w = 1, divides by W, then maps normalized X from
        /// -1..1 onto Origin.X..Origin.X+Size.X. Y is flipped, so +1 maps to Origin.Y and -1 maps
        /// to Origin.Y+Size.Y. A W of zero returns a default Vector2 instead of dividing by zero.
        /// </summary>
        public Vector2 CalculateViewportPosition(Vector3 modelPosition, Transform3 modelViewProjectionMatrix)
        {
            Vector4 viewportClippedPosition = modelViewProjectionMatrix.Transform(new Vector4(modelPosition, 1));
            if (viewportClippedPosition.W == 0)
            {
                return new Vector2();
            }
            Vector4 viewportNormalizedPosition = viewportClippedPosition / viewportClippedPosition.W;
            return new Vector2(Origin.X + (1 + viewportNormalizedPosition.X) * (Size.X / 2), Origin.Y + (1 - viewportNormalizedPosition.Y) * (Size.Y / 2));
        }

        public override string ToString()
        {
            return string.Format("{0}, {1}, {2}", Origin, Size, Margin);
        }
        public override bool Equals(object other)
        {
            if (ReferenceEquals(this, other))
            {
                return true;
            }
            if (other is null)
            {
                return false;
            }
            // The exact type check means an instance of a derived type never equals a base
            // instance.
            if (GetType() != other.GetType())
            {
                return false;
            }
            return Equals((Viewport)other);
        }
        /// <summary>
        /// Compares only the three stored fields, so viewports built with different margins differ
        /// even when their outer rectangles match.
        /// </summary>
        public bool Equals(Viewport other)
        {
            if (other is null)
            {
                return false;
            }
            var c = new MemberwiseSingleObjectComparer();
            if (!c.Equals(_Origin, other._Origin))
            {
                return false;
            }
            if (!c.Equals(_Size, other._Size))
            {
                return false;
            }
            if (!c.Equals(_Margin, other._Margin))
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Computes the hash once and then reuses it, which relies on the fields not changing after
        /// construction.
        /// </summary>
        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
            {
                return _hashCodeCache.Value;
            }
            _hashCodeCache = HashCodeCreator.Create(_Origin?.GetHashCode() ?? 0, _Size?.GetHashCode() ?? 0, _Margin.GetHashCode());
            return _hashCodeCache.Value;
        }

        /// <summary>
        /// These private fields are serialized under their public names. The stored Origin and Size
        /// are the inset values, not the ones passed to the constructor.
        /// </summary>
        [DataMember(Name = "Origin")]
        private Vector2 _Origin;
        [DataMember(Name = "Size")]
        private Vector2 _Size;
        [DataMember(Name = "Margin")]
        private double _Margin;

        /// <summary>
        /// This field is not a data member, so a deserialized instance starts with an empty cache.
        /// </summary>
        private int? _hashCodeCache;
    }
}
