/*
 * Wraps a family instance together with a footprint plane and supplies that instance's footprint
 * region, plus a value equality that decides when two instances would give the same footprint.
 * BaseFootPrint projects the instance onto the plane and then maps the result back through the
 * inverse of the instance transform, so the region is expressed in the instance's own coordinates.
 * Equals and GetHashCode compare the symbol, the plane, rotation compatibility, flip states and
 * geometric parameters. Both the footprint and the hash code are computed on first use and cached,
 * so InstanceInfo and FootprintPlane must stay unchanged once either has been read.
 */
using Valrefen.Core;
using Valrefen.Graphics;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public class BaseFootprintInfo : IEquatable<BaseFootprintInfo>
    {
        /// <summary>
        /// Cached footprint; null until BaseFootPrint is first read.
        /// </summary>
        private Region3? _BaseFootPrint;
        /// <summary>
        /// Cached hash; zero means it has not been computed yet, so GetHashCode builds it on the
        /// first call that finds zero.
        /// </summary>
        private int _HashCode;


        /**
         *   C O N S T R U C T O R S 
         */
        public BaseFootprintInfo(FamilyInstanceInfo familyInstance)
            : this(familyInstance, new Plane3(Vector3.UnitZ, Vector3.Origin))
        {
        }

        /// <summary>
        /// Only stores the instance and plane; the one-argument constructor passes a plane with
        /// normal +Z through the origin.
        /// </summary>
        public BaseFootprintInfo(FamilyInstanceInfo familyInstance, Plane3 footPrintPlane)
        {
            InstanceInfo = familyInstance;
            FootprintPlane = footPrintPlane;
        }

        /**
         *  P R O P E R T I E S
         */
        public FamilyInstanceInfo InstanceInfo { get; private set; }
        public Plane3 FootprintPlane { get; private set; }
        public Region3 BaseFootPrint 
        { 
            get 
            {
                // Maps the footprint into instance-local coordinates, so two equal instances
                // placed at different positions yield the same region; ??= makes the costly Revit
                // query run only once.
                _BaseFootPrint ??= RevitExtensions.GetFootprint(InstanceInfo, FootprintPlane).Transform(InstanceInfo.TotalTransform.Inverse);
                return _BaseFootPrint;
            }
        }


        /**
         *  M E T H O D S 
         */
        private static bool HasIncompatibleRotation(BaseFootprintInfo instance)
        {
            // A rotation is compatible only when the plane normal lies along a coordinate axis
            // (either sign) and the transform rotates about that axis alone. For example, with
            // normal -Z a pure Z rotation returns false, while any X or Y rotation returns true. A
            // normal that is not axis-aligned always returns true.
            Vector3 normal = instance.FootprintPlane.UnitNormal;

            if (normal == Vector3.UnitX || normal == Vector3.UnitX.Reverse())
            {
                if (instance.InstanceInfo.TotalTransform.HasYRotation || instance.InstanceInfo.TotalTransform.HasZRotation)
                {
                    return true;
                }
            }
            else if (normal == Vector3.UnitY || normal == Vector3.UnitY.Reverse())
            {
                if (instance.InstanceInfo.TotalTransform.HasXRotation || instance.InstanceInfo.TotalTransform.HasZRotation)
                {
                    return true;
                }
            }
            else if (normal == Vector3.UnitZ || normal == Vector3.UnitZ.Reverse())
            {
                if (instance.InstanceInfo.TotalTransform.HasXRotation || instance.InstanceInfo.TotalTransform.HasYRotation)
                {
                    return true;
                }
            }
            else
            {
                return true;
            }

            return false;
        }

        public bool Equals(BaseFootprintInfo? other)
        {
            // A null UniqueId is treated as an empty string, so two symbols without ids pass this
            // step.
            if ((InstanceInfo.Instance.Symbol.UniqueId ?? "") != (other.InstanceInfo.Instance.Symbol.UniqueId ?? ""))
            {
                return false;
            }

            if (FootprintPlane != other.FootprintPlane)
            {
                return false;
            }

            // An incompatible rotation on either side makes the instances unequal, even when they
            // are compared with themselves.
            if (HasIncompatibleRotation(this) || HasIncompatibleRotation(other))
            {
                return false;
            }
            
            if (InstanceInfo.Instance.FacingFlipped != other.InstanceInfo.Instance.FacingFlipped)
            { 
                return false;
            }

            if (InstanceInfo.Instance.HandFlipped != other.InstanceInfo.Instance.HandFlipped)
            {
                return false;
            }

            // The work-plane flip is compared only when both instances can flip; if just one of
            // them can, they are unequal.
            if (InstanceInfo.Instance.CanFlipWorkPlane && other.InstanceInfo.Instance.CanFlipWorkPlane)
            {
                if (InstanceInfo.Instance.IsWorkPlaneFlipped != other.InstanceInfo.Instance.IsWorkPlaneFlipped)
                {
                    return false;
                }
            }
            else
            {
                if (InstanceInfo.Instance.CanFlipWorkPlane != other.InstanceInfo.Instance.CanFlipWorkPlane)
                {
                    return false;
                }
            }


            // The parameter-level geometric comparison runs last, after every cheaper check has
            // passed.
            return InstanceInfo.Instance.GeometricallyEqual(other.InstanceInfo.Instance);
        }

        public override bool Equals(object? other)
        {
            if (other is not BaseFootprintInfo otherAsRP)
            {
                return false;
            }

            return Equals(otherAsRP);
        }

        public override int GetHashCode()
        {
            // A computed hash that happens to be zero is indistinguishable from "not computed", so
            // it is rebuilt on each call.
            if (_HashCode == 0)
            {
                var hashCodeCreator = new HashCodeCreator();
                hashCodeCreator.Update(InstanceInfo.Instance.Symbol.UniqueId.GetHashCode());
                hashCodeCreator.Update(FootprintPlane.UnitNormal.GetHashCode());
                hashCodeCreator.Update(FootprintPlane.DistanceFromOrigin.GetHashCode());
                hashCodeCreator.Update(InstanceInfo.Instance.FacingFlipped.GetHashCode());
                hashCodeCreator.Update(InstanceInfo.Instance.HandFlipped.GetHashCode());

                // This mirrors Equals, which compares IsWorkPlaneFlipped only for flippable
                // instances.
                if (InstanceInfo.Instance.CanFlipWorkPlane)
                {
                    hashCodeCreator.Update(InstanceInfo.Instance.IsWorkPlaneFlipped.GetHashCode());
                }

                // Only geometric parameters stored as integers or doubles feed the hash; all other
                // storage types are skipped.
                foreach (var param in InstanceInfo.Instance.GetOrderedParameters().Where(x => x.IsGeometric()))
                {
                    switch (param.StorageType)
                    {
                        case Autodesk.Revit.DB.StorageType.Integer:
                            hashCodeCreator.Update(param.AsInteger().GetHashCode());
                            break;
                        case Autodesk.Revit.DB.StorageType.Double:
                            hashCodeCreator.Update(param.AsDouble().GetHashCode());
                            break;
                    }
                }

                // When the rotation is incompatible, the whole transform is mixed in, which
                // spreads such instances across hash buckets.
                if (HasIncompatibleRotation(this))
                {
                    hashCodeCreator.Update(InstanceInfo.TotalTransform.GetHashCode());
                }

                _HashCode = hashCodeCreator.HashCode;
            }

            return _HashCode;
        }

        /// <summary>
        /// The cast sends the call to Equals(object), which returns false for a null or
        /// non-matching right-hand side instead of dereferencing it.
        /// </summary>
        public static bool operator ==(BaseFootprintInfo a, BaseFootprintInfo b) => a is null ? b is null : a.Equals((object?)b);

        public static bool operator !=(BaseFootprintInfo a, BaseFootprintInfo b) => !(a == b);
    }
}
