/*
 * Holds a sample illuminance criterion and a static routine that turns luminous flux over an area
 * into an average illuminance, then passes it to minimum, target and maximum criteria in
 * footcandles.
 */
using System.Linq;
using Valrefen.Core.CalcPoints;

namespace Valrefen.Core
{
    public class CriteriaEvaluator
    {
        private Criterion Criterion;
        private CalcPoints.Series Series;


        /// <summary>
        /// Threshold 5 in MinimumInclusive mode, applied to the Minimum statistic of illuminance in
        /// footcandles.
        /// </summary>
        Criterion c1 = new Criterion(5, CriterionMode.MinimumInclusive, StatisticType.Minimum, CalcPoints.Metric.Illuminance, Units.Footcandles);

        public CriteriaEvaluator()
        {


        }

        private double Test(CalcPoints.Series s, Criterion criterion)
        {
            return 0;
        }
        private double FluxTest(double lumens, double area, Criterion criterion)
        {
            return 0;
        }
        /// <summary>
        /// Divides lumens by area in double arithmetic, so an area of 0 yields infinity or NaN
        /// instead of throwing. For example, 1000 lumens over 20 gives 50, equal to the target and
        /// inside the 5 to 100 range. Footcandles are lumens per square foot, so the quotient is in
        /// footcandles only when area is in square feet.
        /// </summary>
        public static void FluxTIlluminanceTest(double lumens, double area)
        {
             
            double illuminance = lumens/area;
            double minValue = 5;
            double targValue = 50;
            double maxValue = 100;
            double variance = 0;
            Units units = Units.Footcandles;

            VarianceMode varianceMode = VarianceMode.AbsoluteInclusive;
            Metric metric = Metric.Illuminance;
            Criterion min = new Criterion(minValue, CriterionMode.MinimumInclusive, StatisticType.Minimum, metric,units, variance, varianceMode);
            Criterion targ= new Criterion(targValue, CriterionMode.Target, StatisticType.Average, metric, units, variance, varianceMode);
            Criterion max = new Criterion(maxValue, CriterionMode.MaximumInclusive, StatisticType.Maximum, metric, units, variance, varianceMode);
        
            min.IsMet(illuminance, units);
            targ.IsMet(illuminance, units);
            max.IsMet(illuminance, units);
        }
    }
}
