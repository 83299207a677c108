/*
 * Wraps a Revit family instance as element info and lazily works out where it sits. The local
 * transform comes from the instance itself; the total transform also folds in the link transform
 * when the element was read through a linked document.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;

namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class FamilyInstanceInfo : ElementInfo
	{
		#region Fields

		/// <summary>
		/// Both transform fields stay null until their property is first read, then cache the
		/// result for the life of the object.
		/// </summary>
		Transform3 _LocalTransform;
        Transform3 _TotalTransform;

        #endregion

        #region Constructors

        public FamilyInstanceInfo(FamilyInstance instance) : base(instance)
        {

        }

		public FamilyInstanceInfo(FamilyInstance instance, LinkedDocumentInfo link, Instance linkInstance) : base(instance, link, linkInstance)
		{
			
		}

        #endregion

        #region Properties
        public FamilyInstance Instance => (FamilyInstance)Element;

        public Transform3 LocalTransform
        {
            get
            {
                // The instance is queried only on the first read, so later changes to its
                // placement are not picked up by this object.
                _LocalTransform ??= Instance.GetTotalTransform().ToTransform3();

                return _LocalTransform;
            }
        }

        /// <summary>
        /// Gets the global location or the Instance in the whole project, 
        /// combining multiple transformations if the Instance belongs to a linked document.
        /// </summary>
        public Transform3 TotalTransform
        {
            get
            {
                if (_TotalTransform is null)
                {
                    // With no link transform, or an identity one, the local transform object
                    // itself is reused. Otherwise it is combined with the link transform.
                    _TotalTransform = (LinkTransform is null || LinkTransform.IsIdentity) ? LocalTransform : LocalTransform.PreMultiply(LinkTransform.ToTransform3());
                }

                return _TotalTransform;
            }
        } 
        #endregion
    }
}
