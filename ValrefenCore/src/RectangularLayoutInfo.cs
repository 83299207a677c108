/*
 * Describes a rectangular layout as three Vector2 values (count, spacing, start spacing),
 * serialized through DataContract. Changes go through the With methods, which return a modified
 * shallow copy and leave the original as it was.
 */
using System;
using System.Runtime.Serialization;

namespace Valrefen.Core {
    [DataContract(Namespace = "")]
    public class RectangularLayoutInfo {
        /// <summary>
        /// DataContractSerializer does not run constructors, so deserialized instances do not get
        /// the Origin defaults.
        /// </summary>
        [DataMember(Name = "Count")] private Vector2 _Count;
        [DataMember(Name = "Spacing")] private Vector2 _Spacing;
        [DataMember(Name = "StartSpacing")] private Vector2 _StartSpacing;

        /// <summary>
        /// 默认构造函数
        /// </summary>
        public RectangularLayoutInfo() : this(null, null, null) {
        }

        /// <summary>
        /// Any null argument becomes Vector2.Origin, so the default constructor sets all three
        /// fields to Origin.
        /// </summary>
        public RectangularLayoutInfo(Vector2 count, Vector2 spacing, Vector2 startSpacing) {
            this._Count = count ?? Vector2.Origin;
            this._Spacing = spacing ?? Vector2.Origin;
            this._StartSpacing = startSpacing ?? Vector2.Origin;
        }

        /// <summary>
        /// MemberwiseClone copies the field references, so the copy shares its Vector2 instances
        /// with this one until the action replaces one of them.
        /// </summary>
        private RectangularLayoutInfo ShallowCopyWith(Action<RectangularLayoutInfo> action) {
            var copy = (RectangularLayoutInfo) this.MemberwiseClone();
            action(copy);
            return copy;
        }


        public Vector2 Count => this._Count;

        public RectangularLayoutInfo WithCount(Vector2 value) {
            return ShallowCopyWith(copy => copy._Count = value);
        }

        public Vector2 Spacing => this._Spacing;

        public RectangularLayoutInfo WithSpacing(Vector2 value) {
            return ShallowCopyWith(copy => copy._Spacing = value);
        }

        public Vector2 StartSpacing => this._StartSpacing;

        public RectangularLayoutInfo WithStartSpacing(Vector2 value) {
            return ShallowCopyWith(copy => copy._StartSpacing = value);
        }


        /// <summary>
        /// Formats the three values in constructor order.
        /// </summary>
        public override string ToString() {
            return $"({Count}, {Spacing}, {StartSpacing})";
        }
    }
}
