/*
 * Maps help topics to numeric ids. Unnumbered members count up by one from the member before them,
 * and the later names reuse those ids as aliases.
 */
namespace Valrefen.Revit {
	public enum ElumToolsHelpId {
		None = 0,
		/// <summary>
		/// Starts the implicit run, so Introduction is 1001 and Luminaire_Switching___Dimming is
		/// 1013.
		/// </summary>
		Getting_Started = 1000,
		Introduction,
		Appendix_A___Calculation_Methodology,
		Appendix_B___Radiosity_Visualization,
		Calculated_Results,
		Interactive_Visualization,
		Statistics_Available_to_Revit,
		Add_Sampling_Points,
		Aiming_Angles,
		Calculate_Other_Geometry,
		Calculate_Rooms_and_Spaces,
		Edit_Sampling_Points,
		Luminaire_Manager___About_Luminaire_Families,
		Luminaire_Switching___Dimming,
		/// <summary>
		/// 1014 matches what the run would give anyway. If a member is inserted above,
		/// Luminaire_Switching___Dimming also becomes 1014 and the two silently share a value.
		/// </summary>
		Luminaire_Manager___Definition_Tab = 1014,
		Luminaire_Manager___Description_Tab,
		Luminaire_Manager___Light_Source_Tab,
		Luminaire_Manager___Photometric_Web_Tab,
		Luminaire_Manager___Polar_Curves_Tab,
		Luminaire_Manager,
		Materials_Mapping,
		Settings,
		View_Results,
		License_Manager,
		Lightmeter_Aiming,
		Color_Bleed,
		Color_Reflectance_or_Transmittance,
		Luminance_Calibration,
		Luminance_Color,
		Mesh_Level,
		Scheduling_Calculation_Results,
		Transparency_vs_Transmittance,
		Transparency,
		Readme,
		/// <summary>
		/// Readme is 1033, so the pinned 1034 again matches the run, and Analysis_Modes follows at
		/// 1035.
		/// </summary>
		Calculation_Viewer___calculation_points = 1034, // Calculation Points tab
		Calculation_Viewer___Analysis_Modes, // Analysis modes
		/// <summary>
		/// Pinned out of order, with 1037 here and then 1036, 1046 and 1038. Viewpoint at 1038
		/// restarts the run, so Rendering_the_Calculated_Results through
		/// Luminaire_Manager___Emergency_Tab take 1039 to 1045, which leaves 1046 to
		/// Calculation_Options with no clash.
		/// </summary>
		Emergency_Mode = 1037,  // Emergency mode
		Calculation_Viewer___Display_Options = 1036, // Display Properties tab
		Calculation_Viewer___Calculation_Options = 1046, // Calculation Properties tab
		Calculation_Viewer___Viewpoint = 1038, // Viewpoint tab
		Rendering_the_Calculated_Results,
		Support,
		Using_the_MultiUser_License,
		Known_Limitations,
		Calculation__Viewer___Precision_Mode_table,
		Add_Calculation_Points_Planar_Face,
		Luminaire_Manager___Emergency_Tab,
		/// <summary>
		/// Pinned at 1047, one past Calculation_Options, and restarts the run.
		/// Layout_Assistant_Basic is 1048 and CylindricalIlluminance ends the run at 1086.
		/// </summary>
		ElumTools_2013_v_2012 = 1047,
		Layout_Assistant_Basic,
		Layout_Assistant_dialog,
		Layout_Assistant_Selection,
		ET_to_Revit_file,
		Daylighting_Site_Locations,
		Daylighting_Parameters,
		Daylighting_Weather_Stations,
		Settings_Advanced_Geometry,
		Rendering_Manager,
		Raytrace_Settings,
		Raytrace_Viewer,
		Photometric_Instabase,
		Project_Information,
		View_Renderings,
		ElumTools_Luminaire_Families,
		Newsreel,
		Specularity,
		Glossiness,
		Operating_Modes,
		Add_Calc_Points_Area,
		Add_Calc_Points_Line,
		Add_Calc_Points_Region,
		Add_Calc_Points_Room_Space,
		Calculate_Areas,
		Add_Calc_Points_Projected,
		Calculate_Multiple,
		Calculate_Regions,
		Calculation_Points_Family,
		Utilities,
		Calculate_Active_View,
		Calculate_Views,
		Create_Daylighting_Views,
		Contour_Settings,
		Add_Calc_Points_Topography,
		Add_Calc_Points_Stairs,
		Mask_Calc_Points,
		Light_Component_Modes,
		Metrics,
		CylindricalIlluminance,
		/// <summary>
		/// From here each member either names a topic above or takes a fixed value from 2000 to
		/// 2004. Names that share a value are equal, for example ViewCalculationResults,
		/// ViewCalculationResultsDefault and ViewCalculationResultsSelect all at 1022.
		/// Enum.ToString on a shared value may return any one of its names.
		/// </summary>
		ActivateLicense = License_Manager,
		ActiveView = Calculate_Active_View,
		AddCalcPoints = Add_Sampling_Points,
		AddCalcPointsFaceHosted = Add_Calculation_Points_Planar_Face,
		AddCalcPointsFilledRegions = Add_Calc_Points_Region,
		AddCalcPointsMasking = Mask_Calc_Points,
		AddCalcPointsRegions = Add_Calc_Points_Region,
		AddFace = Add_Calculation_Points_Planar_Face,
		AddLine = Add_Calc_Points_Line,
		AddProjectedPoint = Add_Calc_Points_Projected,
		AddStairs = Add_Calc_Points_Stairs,
		AddTneTopography = Add_Calc_Points_Topography,
		ApplicationSettings = Settings,
		AreaCalculate = Calculate_Areas,
		CalcPoints = Add_Sampling_Points,
		/// <summary>
		/// One of the five self-valued members in this section, which take 2000 through 2004,
		/// outside the 1000 to 1086 topic range.
		/// </summary>
		CalcPointsFacade = 2000,
		CalcPointsRoadway = 2001,
		Calculate = Calculate_Rooms_and_Spaces,
		CalculateBoundaries = Calculate_Rooms_and_Spaces,
		CalculateSelectedElements = Calculate_Multiple,
		CalculateViews = Calculate_Views,
		CalculationMode = Operating_Modes,
		Component = 2002,
		CreateDaylightingViews = Create_Daylighting_Views,
		CreateSchedule = Scheduling_Calculation_Results,
		DaylightingMode = Operating_Modes,
		DaylightingParameters = Daylighting_Parameters,
		EditCalcPoints = Edit_Sampling_Points,
		ElumToolsLuminaireFamilies = ElumTools_Luminaire_Families,
		ElumToolsNewsreel = Newsreel,
		EmergencyMode = Emergency_Mode,
		FilledRegionCalculate = Calculate_Regions,
		FormsCommonDaylightSites = Daylighting_Site_Locations,
		FormsCommonDaylightStations = Daylighting_Weather_Stations,
		FormsCommonDaylighting = Daylighting_Parameters,
		HelpDocumentation = Getting_Started,
		HelpElumToolsProductInfo = Introduction,
		HelpSupportRequest = Support,
		InitializeProject = Getting_Started,
		Instabase = Photometric_Instabase,
		LayoutAssistant = Layout_Assistant_Basic,
		LuminaireManager = Luminaire_Manager,
		MainHelp = Getting_Started,
		MaterialMapping = Materials_Mapping,
		MultiUserLicense = Using_the_MultiUser_License,
		MultipleViews = Calculate_Views,
		PDFPrint = Scheduling_Calculation_Results,
		ProjectInformation = Project_Information,
		RenderingManager = Rendering_Manager,
		SpecPanelComponentLuminaires = 2003,
		ToggleCalcPointsFamilyVisibility = Calculation_Points_Family,
		ToggleLightSourceVisibility = Light_Component_Modes,
		UIRegion = 2004,
		ViewCalculationResults = View_Results,
		ViewCalculationResultsDefault = View_Results,
		ViewCalculationResultsSelect = View_Results,
		ViewRendering = View_Renderings,
	};
}
