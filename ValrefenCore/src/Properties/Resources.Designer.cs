using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Resources;

namespace Valrefen.Core.Properties;

[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
[DebuggerNonUserCode]
public class Resources
{
    private static ResourceManager resourceMan;
    private static CultureInfo resourceCulture;

    internal Resources()
    {
    }

    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public static ResourceManager ResourceManager
    {
        get
        {
            if (resourceMan == null)
                resourceMan = new ResourceManager("Valrefen.Core.Properties.Resources", typeof(Resources).Assembly);
            return resourceMan;
        }
    }

    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public static CultureInfo Culture
    {
        get => resourceCulture;
        set => resourceCulture = value;
    }

    private static string Get(string key) => ResourceManager.GetString(key, resourceCulture);

    public static string AnnualDaylightViewType_CalculationSummary => Get("AnnualDaylightViewType_CalculationSummary");
    public static string AnnualDaylightViewType_Rendering => Get("AnnualDaylightViewType_Rendering");
    public static string AnnualDaylightViewType_SpatialMap => Get("AnnualDaylightViewType_SpatialMap");
    public static string AnnualDaylightViewType_TemporalMapChart => Get("AnnualDaylightViewType_TemporalMapChart");
    public static string AnnualDaylightViewType_TemporalMapTable => Get("AnnualDaylightViewType_TemporalMapTable");
    public static string Average => Get("Average");
    public static string Avg_Max_Ratio => Get("Avg/Max Ratio");
    public static string Avg_Min_Ratio => Get("Avg/Min Ratio");
    public static string CalcGridMeterAiming_Directional => Get("CalcGridMeterAiming_Directional");
    public static string CalcGridMeterAiming_HorizontalDown => Get("CalcGridMeterAiming_HorizontalDown");
    public static string CalcGridMeterAiming_HorizontalUp => Get("CalcGridMeterAiming_HorizontalUp");
    public static string CalcGridMeterAiming_None => Get("CalcGridMeterAiming_None");
    public static string CalcGridMeterAiming_Normal => Get("CalcGridMeterAiming_Normal");
    public static string CalcGridMeterAiming_VerticalEast => Get("CalcGridMeterAiming_VerticalEast");
    public static string CalcGridMeterAiming_VerticalNorth => Get("CalcGridMeterAiming_VerticalNorth");
    public static string CalcGridMeterAiming_VerticalSouth => Get("CalcGridMeterAiming_VerticalSouth");
    public static string CalcGridMeterAiming_VerticalWest => Get("CalcGridMeterAiming_VerticalWest");
    public static string CalcPointsMode_Daylighting => Get("CalcPointsMode_Daylighting");
    public static string CalcPointsMode_Default => Get("CalcPointsMode_Default");
    public static string CalcPointsMode_Emergency => Get("CalcPointsMode_Emergency");
    public static string CalcPointsMode_None => Get("CalcPointsMode_None");
    public static string CieTypeIndoor_Direct => Get("CieTypeIndoor_Direct");
    public static string CieTypeIndoor_GeneralDiffuse => Get("CieTypeIndoor_GeneralDiffuse");
    public static string CieTypeIndoor_Indirect => Get("CieTypeIndoor_Indirect");
    public static string CieTypeIndoor_None => Get("CieTypeIndoor_None");
    public static string CieTypeIndoor_SemiDirect => Get("CieTypeIndoor_SemiDirect");
    public static string CieTypeIndoor_SemiIndirect => Get("CieTypeIndoor_SemiIndirect");
    public static string Coefficient_Of_Variation => Get("Coefficient Of Variation");
    public static string DaylightMetric_AnnualDaylightExposure => Get("DaylightMetric_AnnualDaylightExposure");
    public static string DaylightMetric_AnnualSunlightExposure => Get("DaylightMetric_AnnualSunlightExposure");
    public static string DaylightMetric_AverageIlluminance => Get("DaylightMetric_AverageIlluminance");
    public static string DaylightMetric_BasicDaylightAutonomy => Get("DaylightMetric_BasicDaylightAutonomy");
    public static string DaylightMetric_ContinuousDaylightAutonomy => Get("DaylightMetric_ContinuousDaylightAutonomy");
    public static string DaylightMetric_Illuminance => Get("DaylightMetric_Illuminance");
    public static string DaylightMetric_MaximumDaylightAutonomy => Get("DaylightMetric_MaximumDaylightAutonomy");
    public static string DaylightMetric_MaximumIlluminance => Get("DaylightMetric_MaximumIlluminance");
    public static string DaylightMetric_MinimumDaylightAutonomy => Get("DaylightMetric_MinimumDaylightAutonomy");
    public static string DaylightMetric_MinimumIlluminance => Get("DaylightMetric_MinimumIlluminance");
    public static string DaylightMetric_UsefulDaylightAutonomy => Get("DaylightMetric_UsefulDaylightAutonomy");
    public static string DaylightMetric_UsefulDaylightAutonomyExcessive => Get("DaylightMetric_UsefulDaylightAutonomyExcessive");
    public static string DaylightMetric_UsefulDaylightAutonomySupplementary => Get("DaylightMetric_UsefulDaylightAutonomySupplementary");
    public static string DaylightTemporalMapType_AverageDaily => Get("DaylightTemporalMapType_AverageDaily");
    public static string DaylightTemporalMapType_AverageHourly => Get("DaylightTemporalMapType_AverageHourly");
    public static string DaylightTemporalMapType_AverageHourlyPerMonth => Get("DaylightTemporalMapType_AverageHourlyPerMonth");
    public static string DaylightTemporalMapType_MaximumDaily => Get("DaylightTemporalMapType_MaximumDaily");
    public static string DaylightTemporalMapType_MaximumHourly => Get("DaylightTemporalMapType_MaximumHourly");
    public static string DaylightTemporalMapType_MaximumHourlyPerMonth => Get("DaylightTemporalMapType_MaximumHourlyPerMonth");
    public static string DaylightTemporalMapType_MinimumDaily => Get("DaylightTemporalMapType_MinimumDaily");
    public static string DaylightTemporalMapType_MinimumHourly => Get("DaylightTemporalMapType_MinimumHourly");
    public static string DaylightTemporalMapType_MinimumHourlyPerMonth => Get("DaylightTemporalMapType_MinimumHourlyPerMonth");
    public static string Determines_whether_this_statistic_is_visible_in_statistical_reports_ => Get("Determines whether this statistic is visible in statistical reports.");
    public static string DisplayPrecisionMode_Automatic => Get("DisplayPrecisionMode_Automatic");
    public static string DisplayPrecisionMode_FixedDecimals => Get("DisplayPrecisionMode_FixedDecimals");
    public static string DisplayPrecisionMode_NaturalDecimals => Get("DisplayPrecisionMode_NaturalDecimals");
    public static string DisplayPrecisionMode_SignificantFigures => Get("DisplayPrecisionMode_SignificantFigures");
    public static string Max_Avg_Ratio => Get("Max/Avg Ratio");
    public static string Max_Min_Ratio => Get("Max/Min Ratio");
    public static string Maximum => Get("Maximum");
    public static string Maximum_Uniformity_Gradient => Get("Maximum Uniformity Gradient");
    public static string MeterAimingMode_AlongLine => Get("MeterAimingMode_AlongLine");
    public static string MeterAimingMode_AlongLineReverse => Get("MeterAimingMode_AlongLineReverse");
    public static string MeterAimingMode_AtPoint => Get("MeterAimingMode_AtPoint");
    public static string MeterAimingMode_Directional => Get("MeterAimingMode_Directional");
    public static string MeterAimingMode_HorizontalDown => Get("MeterAimingMode_HorizontalDown");
    public static string MeterAimingMode_HorizontalUp => Get("MeterAimingMode_HorizontalUp");
    public static string MeterAimingMode_None => Get("MeterAimingMode_None");
    public static string MeterAimingMode_Normal => Get("MeterAimingMode_Normal");
    public static string MeterAimingMode_NormalReverse => Get("MeterAimingMode_NormalReverse");
    public static string MeterAimingMode_PerpendicularToLineAbove => Get("MeterAimingMode_PerpendicularToLineAbove");
    public static string MeterAimingMode_PerpendicularToLineBelow => Get("MeterAimingMode_PerpendicularToLineBelow");
    public static string MeterAimingMode_PerpendicularToLineLeft => Get("MeterAimingMode_PerpendicularToLineLeft");
    public static string MeterAimingMode_PerpendicularToLineRight => Get("MeterAimingMode_PerpendicularToLineRight");
    public static string MeterAimingMode_Specified => Get("MeterAimingMode_Specified");
    public static string MeterAimingMode_Topological => Get("MeterAimingMode_Topological");
    public static string MeterAimingMode_VerticalAlongLine => Get("MeterAimingMode_VerticalAlongLine");
    public static string MeterAimingMode_VerticalAlongLineReverse => Get("MeterAimingMode_VerticalAlongLineReverse");
    public static string MeterAimingMode_VerticalEast => Get("MeterAimingMode_VerticalEast");
    public static string MeterAimingMode_VerticalNorth => Get("MeterAimingMode_VerticalNorth");
    public static string MeterAimingMode_VerticalSouth => Get("MeterAimingMode_VerticalSouth");
    public static string MeterAimingMode_VerticalWest => Get("MeterAimingMode_VerticalWest");
    public static string Metric => Get("Metric");
    public static string Metric_AnnualDaylightExposure => Get("Metric_AnnualDaylightExposure");
    public static string Metric_AnnualSunlightExposure => Get("Metric_AnnualSunlightExposure");
    public static string Metric_AverageDaylightIlluminance => Get("Metric_AverageDaylightIlluminance");
    public static string Metric_BasicDaylightAutonomy => Get("Metric_BasicDaylightAutonomy");
    public static string Metric_ContinuousDaylightAutonomy => Get("Metric_ContinuousDaylightAutonomy");
    public static string Metric_CylindricalIlluminance => Get("Metric_CylindricalIlluminance");
    public static string Metric_CylindricalIlluminanceToIlluminance => Get("Metric_CylindricalIlluminanceToIlluminance");
    public static string Metric_DaylightFactor => Get("Metric_DaylightFactor");
    public static string Metric_DirectIlluminance => Get("Metric_DirectIlluminance");
    public static string Metric_DirectPhotosyntheticPhotonFluxDensity => Get("Metric_DirectPhotosyntheticPhotonFluxDensity");
    public static string Metric_Exitance => Get("Metric_Exitance");
    public static string Metric_GlareRating => Get("Metric_GlareRating");
    public static string Metric_HemisphericalIlluminance => Get("Metric_HemisphericalIlluminance");
    public static string Metric_Illuminance => Get("Metric_Illuminance");
    public static string Metric_InterreflectedIlluminance => Get("Metric_InterreflectedIlluminance");
    public static string Metric_InterreflectedPhotosyntheticPhotonFluxDensity => Get("Metric_InterreflectedPhotosyntheticPhotonFluxDensity");
    public static string Metric_LuminanceDiffuse => Get("Metric_LuminanceDiffuse");
    public static string Metric_MaximumDaylightAutonomy => Get("Metric_MaximumDaylightAutonomy");
    public static string Metric_MaximumDaylightIlluminance => Get("Metric_MaximumDaylightIlluminance");
    public static string Metric_MaximumIntensity => Get("Metric_MaximumIntensity");
    public static string Metric_MinimumDaylightAutonomy => Get("Metric_MinimumDaylightAutonomy");
    public static string Metric_MinimumDaylightIlluminance => Get("Metric_MinimumDaylightIlluminance");
    public static string Metric_ModelingRatio => Get("Metric_ModelingRatio");
    public static string Metric_PhotosyntheticPhotonFluxDensity => Get("Metric_PhotosyntheticPhotonFluxDensity");
    public static string Metric_RoadwayLuminance => Get("Metric_RoadwayLuminance");
    public static string Metric_SemicylindricalIlluminance => Get("Metric_SemicylindricalIlluminance");
    public static string Metric_SurroundIlluminance => Get("Metric_SurroundIlluminance");
    public static string Metric_ThreshholdIncrement => Get("Metric_ThreshholdIncrement");
    public static string Metric_UnifiedGlareRating => Get("Metric_UnifiedGlareRating");
    public static string Metric_UsefulDaylightAutonomy => Get("Metric_UsefulDaylightAutonomy");
    public static string Metric_UsefulDaylightAutonomyExcessive => Get("Metric_UsefulDaylightAutonomyExcessive");
    public static string Metric_UsefulDaylightAutonomySupplementary => Get("Metric_UsefulDaylightAutonomySupplementary");
    public static string Metric_VeilingLuminance => Get("Metric_VeilingLuminance");
    public static string Metric_VerticalIlluminance => Get("Metric_VerticalIlluminance");
    public static string Min_Avg_Ratio => Get("Min/Avg Ratio");
    public static string Min_Max_Ratio => Get("Min/Max Ratio");
    public static string Minimum => Get("Minimum");
    public static string Name => Get("Name");
    public static string Points_Count => Get("Points Count");
    public static string Points_In_Range => Get("Points In Range");
    public static string Points_In_Range_Fraction => Get("Points In Range Fraction");
    public static string Points_Name => Get("Name");
    public static string Range_Maximum => Get("Range Maximum");
    public static string Range_Minimum => Get("Range Minimum");
    public static string Spatial => Get("Spatial");
    public static string StaggerSpacing_FifthSpacing => Get("StaggerSpacing_FifthSpacing");
    public static string StaggerSpacing_FourthSpacing => Get("StaggerSpacing_FourthSpacing");
    public static string StaggerSpacing_HalfSpacing => Get("StaggerSpacing_HalfSpacing");
    public static string StaggerSpacing_None => Get("StaggerSpacing_None");
    public static string StaggerSpacing_SixthSpacing => Get("StaggerSpacing_SixthSpacing");
    public static string StaggerSpacing_ThirdSpacing => Get("StaggerSpacing_ThirdSpacing");
    public static string Standard_Deviation => Get("Standard Deviation");
    public static string StatisticType_AverageToMaximumRatio => Get("StatisticType_AverageToMaximumRatio");
    public static string StatisticType_AverageToMinimumRatio => Get("StatisticType_AverageToMinimumRatio");
    public static string StatisticType_CoefficientOfVariation => Get("StatisticType_CoefficientOfVariation");
    public static string StatisticType_MaximumToAverageRatio => Get("StatisticType_MaximumToAverageRatio");
    public static string StatisticType_MaximumToMinimumRatio => Get("StatisticType_MaximumToMinimumRatio");
    public static string StatisticType_MaximumUniformityGradient => Get("StatisticType_MaximumUniformityGradient");
    public static string StatisticType_MinimumToAverageRatio => Get("StatisticType_MinimumToAverageRatio");
    public static string StatisticType_MinimumToMaximumRatio => Get("StatisticType_MinimumToMaximumRatio");
    public static string StatisticType_PointsInRange => Get("StatisticType_PointsInRange");
    public static string StatisticType_RangeMaximum => Get("StatisticType_RangeMaximum");
    public static string StatisticType_RangeMinimum => Get("StatisticType_RangeMinimum");
    public static string Units_Footcandles => Get("Units_Footcandles");
    public static string Units_Lux => Get("Units_Lux");
}
