/*
 * Ties a family instance to a shared base footprint and places that footprint in project space. It
 * does this by applying the instance's total transform, which already includes any link offset.
 */
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Graphics;

namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class FootprintInfo
	{
		#region Fields

		BaseFootprintInfo _BaseFootPrintInfo;
		Region3 _FootPrint;

		#endregion

		#region Constructors

		public FootprintInfo(FamilyInstanceInfo familyInstance, BaseFootprintInfo baseFootPrint)
		{
			Info = familyInstance;
			_BaseFootPrintInfo = baseFootPrint;
		}

		#endregion

		#region Properties

		public FamilyInstanceInfo Info { get; private set; }

		public FamilyInstance FamilyInstance => (FamilyInstance)Info.Element;

		public BaseFootprintInfo BaseFootPrintInfo => _BaseFootPrintInfo;

		public Region3 FootPrint
		{
			get
			{
				// The footprint is transformed only on the first read and then reused.
				_FootPrint ??= BaseFootPrintInfo.BaseFootPrint.Transform(Info.TotalTransform);
				return _FootPrint;
			}
		}

		#endregion
	}
}
