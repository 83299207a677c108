/*
 * Maps each CalcPointsFamilyKind to a Revit family name, a family type name and an .rfa path under
 * a folder beside the running assembly. It also picks the starting Z offset for new level-hosted
 * instances from a plan view's range. get_FamilyFilePath builds on get_FamilyName and can add a
 * culture suffix. Three cached sets group the names for all kinds, for the two main definition
 * kinds and for the result kinds. A nested class derives the path and name of a face-based
 * illuminance family whose file name carries the Revit version.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Analysis;
using Valrefen.Core;
using Valrefen.UI;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using LU = Valrefen.UI.Globals;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
	public sealed class CalcPointsFamilyInfo
	{
		#region Member Fields

		/// <summary>
		/// The type has only static members, and the private constructor stops anyone from creating
		/// an instance.
		/// </summary>
		private CalcPointsFamilyInfo() { }
		#endregion

		#region Public Methods

		/// <summary>
		/// Example: FaceHostedMain with local true under the "deu" culture gives
		/// "&lt;ProductNameId&gt; Calc Points, Face Hosted - Deu.rfa" inside the assembly
		/// directory's Revit\Families\CalcPoints folder. Callers must pass a kind that
		/// get_FamilyName names, because for other kinds ChangeExtension yields null and
		/// Path.Combine throws ArgumentNullException.
		/// </summary>
		public static string get_FamilyFilePath(
			CalcPointsFamilyKind kind, bool local)
		{
			string familyFolderName = get_FamilyName(kind);

			if (local)
			{
				// Only the two main kinds have localized files, so the NoParameters variants and
				// all other kinds keep the default name even when local is true.
				switch (kind)
				{
					case CalcPointsFamilyKind.LevelHostedMain:
					case CalcPointsFamilyKind.FaceHostedMain:
						{
							familyFolderName =
								GetLocalName(familyFolderName);
							break;
						}
				}
			}

			string path = Path.Combine(Path.GetDirectoryName(
				AssemblyData.Location), RelativeFolderPath,
				Path.ChangeExtension(familyFolderName, ".rfa"));

			return path;
		}

		/// <summary>
		/// Most kinds get ApplicationData.ProductNameId followed by a fixed description. The
		/// obsolete and result shape or value kinds return literal names that do not use the
		/// prefix.
		/// </summary>
		public static string get_FamilyName(CalcPointsFamilyKind kind)
		{
			switch (kind)
			{
				case CalcPointsFamilyKind.LevelHostedMainNoParameters:
					return ApplicationData.ProductNameId +
						" Calc Points, Level Hosted, No Parameters";
				case CalcPointsFamilyKind.FaceHostedMainNoParameters:
					return ApplicationData.ProductNameId +
						" Calc Points, Face Hosted, No Parameters";
				case CalcPointsFamilyKind.LevelHostedMain:
					return ApplicationData.ProductNameId +
						" Calc Points, Level Hosted";
				case CalcPointsFamilyKind.FaceHostedMain:
					return ApplicationData.ProductNameId +
						" Calc Points, Face Hosted";
				case CalcPointsFamilyKind.Illuminance:
					return ApplicationData.ProductNameId +
						" Calc Points, Illuminance";
				case CalcPointsFamilyKind.Exitance:
					return ApplicationData.ProductNameId +
						" Calc Points, Exitance";
				case CalcPointsFamilyKind.Luminance:
					return ApplicationData.ProductNameId +
						" Calc Points, Luminance";
				case CalcPointsFamilyKind.UnifiedGlareRating:
					return ApplicationData.ProductNameId +
						" Calc Points, Unified Glare Rating";
				case CalcPointsFamilyKind.DaylightFactor:
					return ApplicationData.ProductNameId +
						" Calc Points, Daylight Factor";
				case CalcPointsFamilyKind.Horticulture:
					return ApplicationData.ProductNameId +
						" Calc Points, Horticulture";
				case CalcPointsFamilyKind.CylindricalIlluminance:
					return ApplicationData.ProductNameId +
						" Calc Points, Cylindrical Illuminance";
				case CalcPointsFamilyKind.CylindricalIlluminanceToIlluminance:
					return ApplicationData.ProductNameId +
						" Calc Points, Cylindrical Illuminance To Illuminance";
				// This kind takes its name from the nested class, so the name follows
				// ApplicationData.RevitVersion instead of being a fixed literal.
				case CalcPointsFamilyKind.ObsoleteFaceBasedIlluminanceByYear:
					return ObsoleteFacedBasedIlluminanceByYear.
						CalcPointsFamilyName;

				case CalcPointsFamilyKind.ObsoleteFaceBasedIlluminance2014:
					return "CalculationPoints FaceBased Illuminance (2014)";
				case CalcPointsFamilyKind.ObsoleteFaceBasedIlluminance2015:
					return "CalculationPoints FaceBased Illuminance (2015)";
				case CalcPointsFamilyKind.ObsoleteFaceBasedIlluminance2016:
					return "CalculationPoints FaceBased Illuminance (2016)";
				case CalcPointsFamilyKind.ResultShape:
					return "ElumTools Calc Point Result Shape";
				case CalcPointsFamilyKind.ResultValue:
					return "ElumTools Calc Point Result Value";
				case CalcPointsFamilyKind.LineGridUserDefinedByOrigin:
					return ApplicationData.ProductNameId +
						" Calc Points, Line Grid User Defined By Origin";
				case CalcPointsFamilyKind.LineGridUserDefinedByOriginWithDescription:
					return ApplicationData.ProductNameId +
						" Calc Points, Line Grid User Defined By Origin With Description";
			}
			// Kinds without a case land here. The name sets run their results through
			// WhereNotNullValrefen.
			return null;
		}

		/// <summary>
		/// The two main kinds place the family type named "Medium". The by-year kind uses the same
		/// string as its family name, and every other kind gets null.
		/// </summary>
		public static string get_FamilySymbolName(CalcPointsFamilyKind kind)
		{
			switch (kind)
			{
				case CalcPointsFamilyKind.ObsoleteFaceBasedIlluminanceByYear:
					return ObsoleteFacedBasedIlluminanceByYear.CalcPointsFamilyName;
				case CalcPointsFamilyKind.LevelHostedMain:
				case CalcPointsFamilyKind.FaceHostedMain:
					return "Medium";
			}
			return null;
		}

		/// <summary>
		/// Only the Z component is set. Floor and area plans use the cut plane offset and ceiling
		/// plans use the top clip plane offset, both read from the view's range. For example, a cut
		/// plane offset of 4.0 gives (0, 0, 4.0).
		/// </summary>
		public static Valrefen.Core.Vector3 get_NewLevelHostedInstanceLocationOffset(
			Autodesk.Revit.DB.View view)
		{
			if (view is ViewPlan plan)
			{
				switch (plan.ViewType)
				{
					case ViewType.FloorPlan:
					case ViewType.AreaPlan:
						{
							PlanViewRange viewRange = plan.GetViewRange();
							double z = viewRange.GetOffset(PlanViewPlane.CutPlane);
							Vector3 vector = new Vector3(0, 0, z);
							return vector;
						}
					case ViewType.CeilingPlan:
						{
							PlanViewRange viewRange = plan.GetViewRange();
							double zPrime = viewRange.GetOffset(PlanViewPlane.TopClipPlane);
							Vector3 vectorPrime = new Vector3(0, 0, zPrime);
							return vectorPrime;
						}
				}
			}

			// Non-plan views and plan views of any other type fall through to this fixed offset.
			return new Vector3(0, 0, 7.5);
		}
		#endregion

		#region Public Properties

		/// <summary>
		/// Built from every CalcPointsFamilyKind value on first read and cached after that. Kinds
		/// that map to the same name are stored once.
		/// </summary>
		public static HashSet<string> FamilyNames
		{
			get
			{
				if (_FamilyNames == null)
				{
					_FamilyNames = new HashSet<string>(
						Enum.GetValues(typeof(CalcPointsFamilyKind)).
						Cast<CalcPointsFamilyKind>().Select(
						f => get_FamilyName(f)).WhereNotNullValrefen());
				}
				return _FamilyNames;
			}
		}

		/// <summary>
		/// Holds the non-localized main names only, so a family loaded from a " - Deu" file name is
		/// not a member.
		/// </summary>
		public static HashSet<string> DefinitionFamilyNames
		{
			get
			{
				if (_DefinitionFamilyNames == null)
				{
					_DefinitionFamilyNames = new HashSet<string>(
						new List<CalcPointsFamilyKind>()
						{
							CalcPointsFamilyKind.LevelHostedMain,
							CalcPointsFamilyKind.FaceHostedMain,
						}.Select(f => get_FamilyName(f)).WhereNotNullValrefen());
				}
				return _DefinitionFamilyNames;
			}
		}

		/// <summary>
		/// Lists the eight metric kinds. ResultShape and ResultValue are not part of this set.
		/// </summary>
		public static HashSet<string> ResultFamilyNames
		{
			get
			{
				if (_ResultFamilyNames == null)
				{
					_ResultFamilyNames = new HashSet<string>(
						new List<CalcPointsFamilyKind>()
						{
							CalcPointsFamilyKind.Illuminance,
							CalcPointsFamilyKind.Exitance,
							CalcPointsFamilyKind.Luminance,
							CalcPointsFamilyKind.UnifiedGlareRating,
							CalcPointsFamilyKind.DaylightFactor,
							CalcPointsFamilyKind.Horticulture,
							CalcPointsFamilyKind.CylindricalIlluminance,
							CalcPointsFamilyKind.CylindricalIlluminanceToIlluminance
						}.Select(f => get_FamilyName(f)).WhereNotNullValrefen());
				}
				return _ResultFamilyNames;
			}
		}
		#endregion

		#region Private Methods

		/// <summary>
		/// The culture code "deu" adds the " - Deu" suffix. Any other culture returns the name
		/// unchanged.
		/// </summary>
		private static string GetLocalName(string defaultName)
		{
			if (LU.GetCurrentSupportedCulture() == "deu")
			{
				return defaultName + " - Deu";
			}

			return defaultName;
		}

		#endregion

		#region Private Fields

		/// <summary>
		/// Combined with the assembly's directory in get_FamilyFilePath. The nested class uses the
		/// same folder string.
		/// </summary>
		private static string RelativeFolderPath =
			"Revit\\Families\\CalcPoints";

		/// <summary>
		/// Each set stays null until its property is first read, and the property then builds and
		/// keeps it.
		/// </summary>
		private static HashSet<string> _FamilyNames;
		private static HashSet<string> _DefinitionFamilyNames;
		private static HashSet<string> _ResultFamilyNames;

		/// <summary>
		/// Resolves the face-based illuminance family file whose name depends on the running Revit
		/// version.
		/// </summary>
		public sealed class ObsoleteFacedBasedIlluminanceByYear
		{
			#region Member Fields

			private ObsoleteFacedBasedIlluminanceByYear() { }

			#endregion

			#region Public Properties

			public static string CalcPointsFamilyFilePath
			{
				get
				{
					return Path.Combine(Path.GetDirectoryName(
						AssemblyData.Location),
						CalcPointsFamilyRelativeFolderPath,
						CalcPointsFamilyFileName);
				}
			}

			/// <summary>
			/// Strips the directory and the .rfa extension from the path, which leaves
			/// "CalculationPoints FaceBased Illuminance (" plus the version and ")".
			/// </summary>
			public static string CalcPointsFamilyName
			{
				get
				{
					return Path.GetFileNameWithoutExtension(
						CalcPointsFamilyFilePath);
				}
			}
			#endregion

			#region Private Fields

			private static string CalcPointsFamilyRelativeFolderPath =
			"Revit\\Families\\CalcPoints";

			/// <summary>
			/// Set once when the nested type is initialized, so the version is read a single time.
			/// </summary>
			private static string CalcPointsFamilyFileName =
				string.Format(
					"CalculationPoints FaceBased Illuminance ({0}).rfa",
					ApplicationData.RevitVersion);

			private static string _CalcPointsTokenFamilyFileName =
				string.Format("CalcPointsToken({0}).rfa",
				ApplicationData.RevitVersion);

			#endregion
		}
		#endregion
	}
}
