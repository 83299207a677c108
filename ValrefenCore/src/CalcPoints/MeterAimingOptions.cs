/*
 * Holds an immutable pairing of a meter aiming mode and a Vector3 parameter. The constructor and
 * the WithMode and WithParameter copy methods all send the parameter through ValidateParameter,
 * which replaces it with a fixed vector for most modes and keeps the caller's value only for None,
 * Specified and any mode not listed there. Direction and Point read the stored parameter only for
 * their own modes. Equality compares both fields, and the hash code is cached per instance.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    /// <summary>
    /// メータ―照準の設定を表します。
    /// </summary>
    [ImmutableObject( true )]
    [DataContract( Namespace = "" )]
    public class MeterAimingOptions : IEquatable<MeterAimingOptions>
    {
        /// <summary>
        /// メータ―照準のモードを指定します。
        /// </summary>
        [DataMember( Name = nameof( Mode ) )]
        private MeterAimingMode _Mode;

        /// <summary>
        /// メータ―照準パラメータを指定します。
        /// </summary>
        [DataMember( Name = nameof( Parameter ) )]
        private Vector3 _Parameter;

        /// <summary>
        /// Not a data member, so it is not serialized. It stays valid because the fields never
        /// change after construction, and ShallowCopyWith clears it on each copy.
        /// </summary>
        private int? _hashCodeCache = null;

        /// <summary>
        /// 既定のメータ―照準設定で初期化します。
        /// </summary>
        private MeterAimingOptions() : this( MeterAimingMode.None )
        {
        }

        /// <summary>
        /// メータ―照準の初期化を指定して初期化します。
        /// </summary>
        public MeterAimingOptions( MeterAimingMode mode )
            : this( mode, null )
        {
        }

        /// <summary>
        /// メータ―照準の初期化を指定して初期化します。
        /// </summary>
        public MeterAimingOptions( MeterAimingMode mode, Vector3 parameter )
        {
            // Validation runs before the fields are set. A null parameter survives only for modes
            // that keep the caller's value, and the next lines then store Origin instead.
            parameter = ValidateParameter( mode, parameter );

            _Mode = mode;
            // For example, (Specified, null) stores Origin, while (HorizontalUp, any value) stores
            // UnitZ.
            _Parameter = parameter ?? Vector3.Origin;
        }

        /// <summary>
        /// 浅いコピーを作成し、指定した処理で変更を加えます。
        /// </summary>
        private MeterAimingOptions ShallowCopyWith( Action<MeterAimingOptions> action )
        {
            // The clone shares the same _Parameter reference, so the action must assign new values
            // rather than mutate the shared one.
            var copy = (MeterAimingOptions)MemberwiseClone();
            // The clone inherits the original's cached hash, which would be stale once the action
            // changes the mode or parameter.
            copy._hashCodeCache = null;
            action( copy );
            return copy;
        }


        /// <summary>
        /// パラメータとして有効か検証し、それぞれのモードにおける定型として定める値を決定します。
        /// </summary>
        private static Vector3 ValidateParameter( MeterAimingMode mode, Vector3 parameter )
        {
            // Each fixed-direction mode maps to a unit axis: up and down to ±Z, north and south to
            // ±Y, east and west to ±X. Line-relative and normal modes are reduced to Origin.
            switch ( mode )
            {
                case MeterAimingMode.Normal:
                case MeterAimingMode.NormalReverse:
                    return Vector3.Origin;

                case MeterAimingMode.AlongLine:
                case MeterAimingMode.AlongLineReverse:
                    return Vector3.Origin;

                case MeterAimingMode.VerticalAlongLine:
                case MeterAimingMode.VerticalAlongLineReverse:
                    return Vector3.Origin;

                case MeterAimingMode.PerpendicularToLineLeft:
                case MeterAimingMode.PerpendicularToLineRight:
                case MeterAimingMode.PerpendicularToLineAbove:
                case MeterAimingMode.PerpendicularToLineBelow:
                    return Vector3.Origin;

                case MeterAimingMode.HorizontalUp: return Vector3.UnitZ;
                case MeterAimingMode.HorizontalDown: return -Vector3.UnitZ;

                case MeterAimingMode.VerticalNorth: return Vector3.UnitY;
                case MeterAimingMode.VerticalEast: return Vector3.UnitX;
                case MeterAimingMode.VerticalSouth: return -Vector3.UnitY;
                case MeterAimingMode.VerticalWest: return -Vector3.UnitX;

                case MeterAimingMode.None:
                case MeterAimingMode.Specified:
                // Any mode not listed above, such as AtPoint, also keeps the caller's vector,
                // which is what Point later returns.
                default:
                    return parameter;
            }
        }

        /// <summary>
        /// メータ―照準のモードを指定します。
        /// </summary>
        public MeterAimingMode Mode
        {
            get { return _Mode; }
        }

        /// <summary>
        /// 新しいメータ―照準設定の値を指定して、新しいインスタンスを作成します。
        /// </summary>
        public MeterAimingOptions WithMode( MeterAimingMode value )
        {
            return ShallowCopyWith(
                copy =>
                {
                    copy._Mode = value;
                    // The current parameter is checked again under the new mode. For example,
                    // going from HorizontalUp to Specified keeps UnitZ, while going to Normal
                    // resets it to Origin.
                    copy._Parameter = ValidateParameter( value, Parameter );
                }
            );
        }

        /// <summary>
        /// メータ―照準パラメータを指定します。
        /// </summary>
        public Vector3 Parameter
        {
            get { return _Parameter; }
        }

        /// <summary>
        /// 新しい値を指定して、新しいインスタンスを作成します。
        /// </summary>
        public MeterAimingOptions WithParameter( Vector3 value )
        {
            return ShallowCopyWith(
                copy =>
                {
                    // Under a mode with a fixed result, the given value is discarded and the fixed
                    // vector is stored.
                    copy._Parameter = ValidateParameter( Mode, value );
                }
            );
        }

        /// <summary>
        /// 方向を取得します。
        /// </summary>
        public OrientTiltZenith Direction
        {
            // The result is null unless the mode is directional-fixed.
            get { return (Mode.IsDirectionalFixed()) ? new OrientTiltZenith( Parameter ) : null; }
        }

        /// <summary>
        /// 照準点の位置を取得します。
        /// </summary>
        public Vector3 Point
        {
            // The result is null for every mode except AtPoint.
            get { return ( Mode == MeterAimingMode.AtPoint ) ? Parameter : null; }
        }

        /// <summary>
        /// 文字列に変換します。
        /// </summary>
        public override string ToString()
        {
            // For modes without a direction, Direction is null and renders as empty text after the
            // mode.
            return $"{Mode} {Direction}";
        }


        /// <summary>
        /// 等価比較をします。
        /// </summary>
        public override bool Equals( object other )
        {
            if ( ReferenceEquals( this, other ) )
                return true;

            if ( other is null )
                return false;

            // An exact type match is required, so an instance of a derived type never equals a
            // base instance.
            if ( GetType() != other.GetType() )
                return false;

            return Equals( (MeterAimingOptions)other );
        }

        /// <summary>
        /// 等価比較をします。
        /// </summary>
        public bool Equals( MeterAimingOptions other )
        {
            if ( other is null )
                return false;

            // The same comparer checks both fields, so two instances are equal when their mode and
            // parameter compare equal field by field.
            var comparer = new MemberwiseSingleObjectComparer();

            if ( !comparer.Equals( _Mode, other._Mode ) )
                return false;

            if ( !comparer.Equals( _Parameter, other._Parameter ) )
                return false;

            return true;
        }

        /// <summary>
        /// ハッシュ値を取得します。
        /// </summary>
        public override int GetHashCode()
        {
            // The first call computes and stores the hash, and later calls return the stored
            // value.
            if ( _hashCodeCache != null )
                return _hashCodeCache.Value;

            _hashCodeCache = HashCodeCreator.Create(
                _Mode.GetHashCode(),
                _Parameter?.GetHashCode() ?? 0
            );

            return ( int )_hashCodeCache;
        }
    }
}
