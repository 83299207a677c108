#pragma warning disable CS1591
#pragma warning disable CS0162
#pragma warning disable CS0219

namespace Valrefen.Helios.My.Resources {
   /// <summary>
/// A strongly-typed resource class, for looking up localized strings, etc.
/// </summary>
    [Microsoft.VisualBasic.HideModuleName()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    public static class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Valrefen.Helios.My_Project.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Accuracy.
        /// </summary>
        public static string Accuracy {
            get {
                return ResourceManager.GetString("Accuracy", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 1.
        /// </summary>
        public static string AdaptiveSubdivisionLevel_Level1 {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionLevel_Level1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 2.
        /// </summary>
        public static string AdaptiveSubdivisionLevel_Level2 {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionLevel_Level2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 3.
        /// </summary>
        public static string AdaptiveSubdivisionLevel_Level3 {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionLevel_Level3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 4.
        /// </summary>
        public static string AdaptiveSubdivisionLevel_Level4 {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionLevel_Level4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 5.
        /// </summary>
        public static string AdaptiveSubdivisionLevel_Level5 {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionLevel_Level5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 6.
        /// </summary>
        public static string AdaptiveSubdivisionLevel_Level6 {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionLevel_Level6", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 7.
        /// </summary>
        public static string AdaptiveSubdivisionLevel_Level7 {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionLevel_Level7", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 8.
        /// </summary>
        public static string AdaptiveSubdivisionLevel_Level8 {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionLevel_Level8", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 9.
        /// </summary>
        public static string AdaptiveSubdivisionLevel_Level9 {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionLevel_Level9", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 10.
        /// </summary>
        public static string AdaptiveSubdivisionLevel_Maximum {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionLevel_Maximum", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Custom.
        /// </summary>
        public static string AdaptiveSubdivisionStatus_Custom {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionStatus_Custom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Disabled.
        /// </summary>
        public static string AdaptiveSubdivisionStatus_Disabled {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionStatus_Disabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to High.
        /// </summary>
        public static string AdaptiveSubdivisionStatus_High {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionStatus_High", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Standard.
        /// </summary>
        public static string AdaptiveSubdivisionStatus_Standard {
            get {
                return ResourceManager.GetString("AdaptiveSubdivisionStatus_Standard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Anti-Aliasing.
        /// </summary>
        public static string Anti_Aliasing {
            get {
                return ResourceManager.GetString("Anti_Aliasing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Automatic.
        /// </summary>
        public static string ColorTemperatureMode_Automatic {
            get {
                return ResourceManager.GetString("ColorTemperatureMode_Automatic", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Custom.
        /// </summary>
        public static string ColorTemperatureMode_Custom {
            get {
                return ResourceManager.GetString("ColorTemperatureMode_Custom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Default.
        /// </summary>
        public static string ColorTemperatureMode_Default {
            get {
                return ResourceManager.GetString("ColorTemperatureMode_Default", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Controls fisheye behavior..
        /// </summary>
        public static string Controls_fisheye_behavior_ {
            get {
                return ResourceManager.GetString("Controls fisheye behavior.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Controls the glossy surface feature..
        /// </summary>
        public static string Controls_the_glossy_surface_feature_ {
            get {
                return ResourceManager.GetString("Controls the glossy surface feature.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Controls the soft shadows feature..
        /// </summary>
        public static string Controls_the_soft_shadows_feature_ {
            get {
                return ResourceManager.GetString("Controls the soft shadows feature.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Coplanar Merging.
        /// </summary>
        public static string Coplanar_Merging {
            get {
                return ResourceManager.GetString("Coplanar Merging", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Custom..
        /// </summary>
        public static string Custom_ {
            get {
                return ResourceManager.GetString("Custom.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Custom Image Height.
        /// </summary>
        public static string Custom_Image_Height {
            get {
                return ResourceManager.GetString("Custom Image Height", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Custom Image Width.
        /// </summary>
        public static string Custom_Image_Width {
            get {
                return ResourceManager.GetString("Custom Image Width", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Daylight Transition Patch Level Modifier.
        /// </summary>
        public static string Daylight_Transition_Patch_Level_Modifier {
            get {
                return ResourceManager.GetString("Daylight Transition Patch Level Modifier", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Determines the fraction of light which must be absorbed before radiosity calculations are considered complete..
        /// </summary>
        public static string Determines_the_fraction_of_light_which_must_be_absorbed_before_radiosity_calculations_are_considered_complete_ {
            get {
                return ResourceManager.GetString("Determines the fraction of light which must be absorbed before radiosity calculations are considered complete.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Determines the fraction of light which must be absorbed before radiosity calculations are considered complete..
        /// </summary>
        public static string Determines_the_fraction_of_light_which_must_be_absorbed_before_radiosity_calculations_are_considered_complete_1 {
            get {
                return ResourceManager.GetString("Determines the fraction of light which must be absorbed before radiosity calculations " +
                        "are considered complete.1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Determines the maximum allowable luminance ratio between adjacent elements..
        /// </summary>
        public static string Determines_the_maximum_allowable_luminance_ratio_between_adjacent_elements_ {
            get {
                return ResourceManager.GetString("Determines the maximum allowable luminance ratio between adjacent elements.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Determines the smallest element that will be produced by adaptive subdivision..
        /// </summary>
        public static string Determines_the_smallest_element_that_will_be_produced_by_adaptive_subdivision_ {
            get {
                return ResourceManager.GetString("Determines the smallest element that will be produced by adaptive subdivision.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Determines the threshold at which patches are considered secondary sources..
        /// </summary>
        public static string Determines_the_threshold_at_which_patches_are_considered_secondary_sources_ {
            get {
                return ResourceManager.GetString("Determines the threshold at which patches are considered secondary sources.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Determines whether adaptive subdivision is enabled and applies defaults..
        /// </summary>
        public static string Determines_whether_adaptive_subdivision_is_enabled_and_applies_defaults_ {
            get {
                return ResourceManager.GetString("Determines whether adaptive subdivision is enabled and applies defaults.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Determines whether coplanar surface merging is enabled..
        /// </summary>
        public static string Determines_whether_coplanar_surface_merging_is_enabled_ {
            get {
                return ResourceManager.GetString("Determines whether coplanar surface merging is enabled.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Determines whether Daylight Factor calculations require an overcast sky and electric lighting disabled..
        /// </summary>
        public static string Determines_whether_Daylight_Factor_calculations_require_an_overcast_sky_and_electric_lighting_disabled_ {
            get {
                return ResourceManager.GetString("Determines whether Daylight Factor calculations require an overcast sky and electric li" +
                        "ghting disabled.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Determines whether luminaire subdivision is enabled..
        /// </summary>
        public static string Determines_whether_luminaire_subdivision_is_enabled_ {
            get {
                return ResourceManager.GetString("Determines whether luminaire subdivision is enabled.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Determines whether secondary sources are enabled..
        /// </summary>
        public static string Determines_whether_secondary_sources_are_enabled_ {
            get {
                return ResourceManager.GetString("Determines whether secondary sources are enabled.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Determines whether tone mapping is applied to raytraced image..
        /// </summary>
        public static string Determines_whether_tone_mapping_is_applied_to_raytraced_image_ {
            get {
                return ResourceManager.GetString("Determines whether tone mapping is applied to raytraced image.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Element Level Modifier.
        /// </summary>
        public static string Element_Level_Modifier {
            get {
                return ResourceManager.GetString("Element Level Modifier", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Element Luminance Threshold.
        /// </summary>
        public static string Element_Luminance_Threshold {
            get {
                return ResourceManager.GetString("Element Luminance Threshold", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Enable Direct Illumination.
        /// </summary>
        public static string Enable_Direct_Illumination {
            get {
                return ResourceManager.GetString("Enable Direct Illumination", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Enable Fisheye.
        /// </summary>
        public static string Enable_Fisheye {
            get {
                return ResourceManager.GetString("Enable Fisheye", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Enable Glossy Surfaces.
        /// </summary>
        public static string Enable_Glossy_Surfaces {
            get {
                return ResourceManager.GetString("Enable Glossy Surfaces", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Enable Soft Shadows.
        /// </summary>
        public static string Enable_Soft_Shadows {
            get {
                return ResourceManager.GetString("Enable Soft Shadows", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Enable Tone Mapping.
        /// </summary>
        public static string Enable_Tone_Mapping {
            get {
                return ResourceManager.GetString("Enable Tone Mapping", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Enabled.
        /// </summary>
        public static string Enabled {
            get {
                return ResourceManager.GetString("Enabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Exitance Distance Tolerance.
        /// </summary>
        public static string Exitance_Distance_Tolerance {
            get {
                return ResourceManager.GetString("Exitance Distance Tolerance", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Exterior Adaptive Subdivision.
        /// </summary>
        public static string Exterior_Adaptive_Subdivision {
            get {
                return ResourceManager.GetString("Exterior Adaptive Subdivision", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Faces which are non-planar will not be meshed..
        /// </summary>
        public static string Faces_which_are_non_planar_will_not_be_meshed_ {
            get {
                return ResourceManager.GetString("Faces which are non-planar will not be meshed.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Faces with a dimension less than the minimum will not be meshed..
        /// </summary>
        public static string Faces_with_a_dimension_less_than_the_minimum_will_not_be_meshed_ {
            get {
                return ResourceManager.GetString("Faces with a dimension less than the minimum will not be meshed.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Faces with an area less than the minimum will not be meshed..
        /// </summary>
        public static string Faces_with_an_area_less_than_the_minimum_will_not_be_meshed_ {
            get {
                return ResourceManager.GetString("Faces with an area less than the minimum will not be meshed.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Faces with an aspect ratio greater than the maximum will not be meshed..
        /// </summary>
        public static string Faces_with_an_aspect_ratio_greater_than_the_maximum_will_not_be_meshed_ {
            get {
                return ResourceManager.GetString("Faces with an aspect ratio greater than the maximum will not be meshed.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Fisheye Angle.
        /// </summary>
        public static string Fisheye_Angle {
            get {
                return ResourceManager.GetString("Fisheye Angle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to High..
        /// </summary>
        public static string High_ {
            get {
                return ResourceManager.GetString("High.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Higher values increase image quality and raytrace time.  Use a value of 0 to disable anti-aliasing..
        /// </summary>
        public static string Higher_values_increase_image_quality_and_raytrace_time___Use_a_value_of_0_to_disable_anti_aliasing_ {
            get {
                return ResourceManager.GetString("Higher values increase image quality and raytrace time.  Use a value of 0 to disable an" +
                        "ti-aliasing.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Clear Day - Sky Type Intermediate.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky01 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Partly Cloudy Day - Sky Type Intermediate.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky02 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Overcast - Sky Type Intermediate.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky03 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Clear Sky - Sky Type Intermediate.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky04 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General Clear Day - Sky Type 01.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky05 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky05", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General Clear Day - Sky Type 02.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky06 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky06", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General Clear Day - Sky Type 03.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky07 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky07", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General Clear Day - Sky Type 04.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky08 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky08", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General Clear Day - Sky Type 05.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky09 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky09", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General Clear Day - Sky Type 06.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky10 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky10", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General Clear Day - Sky Type 07.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky11 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky11", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General Clear Day - Sky Type 08.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky12 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky12", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General Clear Day - Sky Type 09.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky13 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky13", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General Clear Day - Sky Type 10.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky14 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky14", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Clear Day - Sky Type 11.
        /// </summary>
        public static string HR_DaylightSkyCondition_CieGeneralSky15 {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_CieGeneralSky15", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Clear Day.
        /// </summary>
        public static string HR_DaylightSkyCondition_Clear {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_Clear", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Clear Sky.
        /// </summary>
        public static string HR_DaylightSkyCondition_ClearSky {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_ClearSky", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Overcast.
        /// </summary>
        public static string HR_DaylightSkyCondition_Overcast {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_Overcast", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Partly Cloudy.
        /// </summary>
        public static string HR_DaylightSkyCondition_PartlyCloudy {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_PartlyCloudy", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Perez All-Weather.
        /// </summary>
        public static string HR_DaylightSkyCondition_PerezAllWeather {
            get {
                return ResourceManager.GetString("HR_DaylightSkyCondition_PerezAllWeather", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Composite.
        /// </summary>
        public static string HR_DisplayComponent_Composite {
            get {
                return ResourceManager.GetString("HR_DisplayComponent_Composite", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Direct.
        /// </summary>
        public static string HR_DisplayComponent_Direct {
            get {
                return ResourceManager.GetString("HR_DisplayComponent_Direct", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Interreflected.
        /// </summary>
        public static string HR_DisplayComponent_Interreflected {
            get {
                return ResourceManager.GetString("HR_DisplayComponent_Interreflected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Composite.
        /// </summary>
        public static string HR_DisplayEnvironment_Composite {
            get {
                return ResourceManager.GetString("HR_DisplayEnvironment_Composite", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Exterior.
        /// </summary>
        public static string HR_DisplayEnvironment_Exterior {
            get {
                return ResourceManager.GetString("HR_DisplayEnvironment_Exterior", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Interior.
        /// </summary>
        public static string HR_DisplayEnvironment_Interior {
            get {
                return ResourceManager.GetString("HR_DisplayEnvironment_Interior", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Flat - Render.
        /// </summary>
        public static string HR_DisplayMode_RenderFlat {
            get {
                return ResourceManager.GetString("HR_DisplayMode_RenderFlat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Smooth - Render.
        /// </summary>
        public static string HR_DisplayMode_RenderSmooth {
            get {
                return ResourceManager.GetString("HR_DisplayMode_RenderSmooth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Wireframe - Render.
        /// </summary>
        public static string HR_DisplayMode_RenderWireframe {
            get {
                return ResourceManager.GetString("HR_DisplayMode_RenderWireframe", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Wireframe Hidden - Render.
        /// </summary>
        public static string HR_DisplayMode_RenderWireframeHidden {
            get {
                return ResourceManager.GetString("HR_DisplayMode_RenderWireframeHidden", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Shaded.
        /// </summary>
        public static string HR_DisplayMode_Shaded {
            get {
                return ResourceManager.GetString("HR_DisplayMode_Shaded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Wireframe.
        /// </summary>
        public static string HR_DisplayMode_Wireframe {
            get {
                return ResourceManager.GetString("HR_DisplayMode_Wireframe", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Wireframe Hidden.
        /// </summary>
        public static string HR_DisplayMode_WireframeHidden {
            get {
                return ResourceManager.GetString("HR_DisplayMode_WireframeHidden", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore Daylight Factor Conventions.
        /// </summary>
        public static string Ignore_Daylight_Factor_Conventions {
            get {
                return ResourceManager.GetString("Ignore Daylight Factor Conventions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Increases/decreases the element level for every surface in the environment (except daylight transition surfaces)..
        /// </summary>
        public static string Increases_decreases_the_element_level_for_every_surface_in_the_environment__except_daylight_transition_surfaces__ {
            get {
                return ResourceManager.GetString("Increases/decreases the element level for every surface in the environment (except day" +
                        "light transition surfaces).", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Increases/decreases the luminaire subdivision level for luminaires.  Does not affect forced luminaire subdivision..
        /// </summary>
        public static string Increases_decreases_the_luminaire_subdivision_level_for_luminaires___Does_not_affect_forced_luminaire_subdivision_ {
            get {
                return ResourceManager.GetString("Increases/decreases the luminaire subdivision level for luminaires.  Does not affect fo" +
                        "rced luminaire subdivision.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Increases/decreases the patch level for every daylight transition surface in the environment..
        /// </summary>
        public static string Increases_decreases_the_patch_level_for_every_daylight_transition_surface_in_the_environment_ {
            get {
                return ResourceManager.GetString("Increases/decreases the patch level for every daylight transition surface in the enviro" +
                        "nment.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Increases/decreases the patch level for every surface in the environment (except daylight transition surfaces)..
        /// </summary>
        public static string Increases_decreases_the_patch_level_for_every_surface_in_the_environment__except_daylight_transition_surfaces__ {
            get {
                return ResourceManager.GetString("Increases/decreases the patch level for every surface in the environment (except daylig" +
                        "ht transition surfaces).", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Increases/decreases the patch level for every surface in the environment (except daylight transition surfaces)..
        /// </summary>
        public static string Increases_decreases_the_patch_level_for_every_surface_in_the_environment__except_daylight_transition_surfaces__1 {
            get {
                return ResourceManager.GetString("Increases/decreases the patch level for every surface in the environment (except daylig" +
                        "ht transition surfaces).1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Interior Adaptive Subdivision.
        /// </summary>
        public static string Interior_Adaptive_Subdivision {
            get {
                return ResourceManager.GetString("Interior Adaptive Subdivision", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Light Absorbed.
        /// </summary>
        public static string Light_Absorbed {
            get {
                return ResourceManager.GetString("Light Absorbed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Custom.
        /// </summary>
        public static string LightAbsorbedAccuracy_Custom {
            get {
                return ResourceManager.GetString("LightAbsorbedAccuracy_Custom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Disabled.
        /// </summary>
        public static string LightAbsorbedAccuracy_DirectOnly {
            get {
                return ResourceManager.GetString("LightAbsorbedAccuracy_DirectOnly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to High.
        /// </summary>
        public static string LightAbsorbedAccuracy_High {
            get {
                return ResourceManager.GetString("LightAbsorbedAccuracy_High", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Low.
        /// </summary>
        public static string LightAbsorbedAccuracy_Low {
            get {
                return ResourceManager.GetString("LightAbsorbedAccuracy_Low", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Medium.
        /// </summary>
        public static string LightAbsorbedAccuracy_Medium {
            get {
                return ResourceManager.GetString("LightAbsorbedAccuracy_Medium", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Low..
        /// </summary>
        public static string Low_ {
            get {
                return ResourceManager.GetString("Low.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Luminaire Subdivision Enabled.
        /// </summary>
        public static string Luminaire_Subdivision_Enabled {
            get {
                return ResourceManager.GetString("Luminaire Subdivision Enabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Luminaire Subdivision Level.
        /// </summary>
        public static string Luminaire_Subdivision_Level {
            get {
                return ResourceManager.GetString("Luminaire Subdivision Level", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +1.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus1 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +10.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus10 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus10", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +11.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus11 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus11", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +12.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus12 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus12", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +13.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus13 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus13", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +14.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus14 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus14", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +15.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus15 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus15", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +16.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus16 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus16", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +2.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus2 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +3.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus3 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +4.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus4 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +5.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus5 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +6.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus6 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus6", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +7.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus7 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus7", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +8.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus8 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus8", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +9.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Plus9 {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Plus9", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 0.
        /// </summary>
        public static string LuminaireSubdivisionLevel_Zero {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionLevel_Zero", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to By Luminaire.
        /// </summary>
        public static string LuminaireSubdivisionMode_ByLuminaire {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionMode_ByLuminaire", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Disabled.
        /// </summary>
        public static string LuminaireSubdivisionMode_Disabled {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionMode_Disabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Enabled.
        /// </summary>
        public static string LuminaireSubdivisionMode_Enabled {
            get {
                return ResourceManager.GetString("LuminaireSubdivisionMode_Enabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Luminance and Exitance calculations will only be performed for calculation points within the specified distance of a surface.  All other Luminance and Exitance points will report NaN (not a number)..
        /// </summary>
        public static string Luminance_and_Exitance_calculations_will_only_be_performed_for_calculation_points_within_the_specified_distance_of_a_surface___All_other_Luminance_and_Exitance_points_will_report_NaN__not_a_number__ {
            get {
                return ResourceManager.GetString("Luminance and Exitance calculations will only be performed for calculation points with" +
                        "in the specified distance of a surface.  All other Luminance and Exitance points" +
                        " will report NaN (not a number).", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Maximum Bounces.
        /// </summary>
        public static string Maximum_Bounces {
            get {
                return ResourceManager.GetString("Maximum Bounces", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Maximum Face Aspect Ratio.
        /// </summary>
        public static string Maximum_Face_Aspect_Ratio {
            get {
                return ResourceManager.GetString("Maximum Face Aspect Ratio", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Maximum Face Planar Tolerance.
        /// </summary>
        public static string Maximum_Face_Planar_Tolerance {
            get {
                return ResourceManager.GetString("Maximum Face Planar Tolerance", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Maximum number of subdivisions performed during the calculations..
        /// </summary>
        public static string Maximum_number_of_subdivisions_performed_during_the_calculations_ {
            get {
                return ResourceManager.GetString("Maximum number of subdivisions performed during the calculations.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Maximum Subdivision Level.
        /// </summary>
        public static string Maximum_Subdivision_Level {
            get {
                return ResourceManager.GetString("Maximum Subdivision Level", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Medium..
        /// </summary>
        public static string Medium_ {
            get {
                return ResourceManager.GetString("Medium.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Meshing.
        /// </summary>
        public static string Meshing {
            get {
                return ResourceManager.GetString("Meshing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to -1.
        /// </summary>
        public static string MeshLevelModifier_Minus1 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Minus1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to -2.
        /// </summary>
        public static string MeshLevelModifier_Minus2 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Minus2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to -3.
        /// </summary>
        public static string MeshLevelModifier_Minus3 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Minus3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to -4.
        /// </summary>
        public static string MeshLevelModifier_Minus4 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Minus4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to -5.
        /// </summary>
        public static string MeshLevelModifier_Minus5 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Minus5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to -6.
        /// </summary>
        public static string MeshLevelModifier_Minus6 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Minus6", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to -7.
        /// </summary>
        public static string MeshLevelModifier_Minus7 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Minus7", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to -8.
        /// </summary>
        public static string MeshLevelModifier_Minus8 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Minus8", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +1.
        /// </summary>
        public static string MeshLevelModifier_Plus1 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Plus1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +2.
        /// </summary>
        public static string MeshLevelModifier_Plus2 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Plus2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +3.
        /// </summary>
        public static string MeshLevelModifier_Plus3 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Plus3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +4.
        /// </summary>
        public static string MeshLevelModifier_Plus4 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Plus4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +5.
        /// </summary>
        public static string MeshLevelModifier_Plus5 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Plus5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +6.
        /// </summary>
        public static string MeshLevelModifier_Plus6 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Plus6", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +7.
        /// </summary>
        public static string MeshLevelModifier_Plus7 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Plus7", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to +8.
        /// </summary>
        public static string MeshLevelModifier_Plus8 {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Plus8", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 0.
        /// </summary>
        public static string MeshLevelModifier_Zero {
            get {
                return ResourceManager.GetString("MeshLevelModifier_Zero", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Minimum Element Area.
        /// </summary>
        public static string Minimum_Element_Area {
            get {
                return ResourceManager.GetString("Minimum Element Area", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Minimum Face Area.
        /// </summary>
        public static string Minimum_Face_Area {
            get {
                return ResourceManager.GetString("Minimum Face Area", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Minimum Face Dimension.
        /// </summary>
        public static string Minimum_Face_Dimension {
            get {
                return ResourceManager.GetString("Minimum Face Dimension", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Patch Level Modifier.
        /// </summary>
        public static string Patch_Level_Modifier {
            get {
                return ResourceManager.GetString("Patch Level Modifier", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Patch Level Modifier.
        /// </summary>
        public static string Patch_Level_Modifier1 {
            get {
                return ResourceManager.GetString("Patch Level Modifier1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Pixels.  Use a value of zero to use rendering window height..
        /// </summary>
        public static string Pixels___Use_a_value_of_zero_to_use_rendering_window_height_ {
            get {
                return ResourceManager.GetString("Pixels.  Use a value of zero to use rendering window height.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Pixels.  Use a value of zero to use rendering window width..
        /// </summary>
        public static string Pixels___Use_a_value_of_zero_to_use_rendering_window_width_ {
            get {
                return ResourceManager.GetString("Pixels.  Use a value of zero to use rendering window width.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Secondary Sources.
        /// </summary>
        public static string Secondary_Sources {
            get {
                return ResourceManager.GetString("Secondary Sources", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Specifies the angle used in the fisheye view, if it is enabled..
        /// </summary>
        public static string Specifies_the_angle_used_in_the_fisheye_view__if_it_is_enabled_ {
            get {
                return ResourceManager.GetString("Specifies the angle used in the fisheye view, if it is enabled.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Status.
        /// </summary>
        public static string Status {
            get {
                return ResourceManager.GetString("Status", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Stopping Criterion.
        /// </summary>
        public static string Stopping_Criterion {
            get {
                return ResourceManager.GetString("Stopping Criterion", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The direct illumination from all specified light sources is ray traced when enabled..
        /// </summary>
        public static string The_direct_illumination_from_all_specified_light_sources_is_ray_traced_when_enabled_ {
            get {
                return ResourceManager.GetString("The direct illumination from all specified light sources is ray traced when enabled.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The maximum number of bounces for each ray. Higher values result in longer raytrace time..
        /// </summary>
        public static string The_maximum_number_of_bounces_for_each_ray__Higher_values_result_in_longer_raytrace_time_ {
            get {
                return ResourceManager.GetString("The maximum number of bounces for each ray. Higher values result in longer raytrace ti" +
                        "me.", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Threshold.
        /// </summary>
        public static string Threshold {
            get {
                return ResourceManager.GetString("Threshold", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Tone Mapping Compression Level.
        /// </summary>
        public static string Tone_Mapping_Compression_Level {
            get {
                return ResourceManager.GetString("Tone Mapping Compression Level", resourceCulture);
            }
        }
    }
}

#pragma warning restore CS1591
#pragma warning restore CS0162
#pragma warning restore CS0219
