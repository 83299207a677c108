/*
 * Presents a Statistics result set for display through component-model attributes and adds an
 * editable value range. The wrapper keeps the Statistics it was built from and copies that basis's
 * range into RangeMinimum and RangeMaximum. Every read of Statistics builds a new Statistics from
 * the basis results and series with the current range, so a changed range reaches the range-based
 * values on the next read. Each display property reads through Statistics, so each property read
 * builds a new object. The Metric shown is the one shared by all results, or Metric.None.
 */
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Properties;
using System.Linq;

#nullable enable

namespace Valrefen.Core
{
   public class StatisticsWrapper
   {
      /// <summary>
      /// Leaves Basis unset. Only instances built from a Statistics basis can read the statistics
      /// properties, because the Statistics getter dereferences Basis.
      /// </summary>
      public StatisticsWrapper() { }
      /// <summary>
      /// Seeds the editable range from the basis, so a wrapper whose range is never edited passes
      /// the basis's own range back in.
      /// </summary>
      public StatisticsWrapper(Statistics basis)
      {
         this.Basis = basis;
         this.RangeMinimum = basis.RangeMinimum;
         this.RangeMaximum = basis.RangeMaximum;
      }

      /// <summary>
      /// Getter-only and assigned only by the basis constructor, so the wrapper never swaps the
      /// data it describes; only the range can change.
      /// </summary>
      private Statistics Basis { get; }

      [System.ComponentModel.Browsable(false)]
      public Statistics Statistics
      {
         get
         {
            // When the basis has no options, null is passed and RangeMinimum and RangeMaximum do
            // not reach the rebuilt statistics. Otherwise the range comes from this wrapper and
            // both uniformity gradient settings come from the basis.
            CalcPoints.StatisticsOptions? statisticsOptions = null;
            if (Basis.Options != null)
            {
               statisticsOptions = new CalcPoints.StatisticsOptions(
                  rangeMinimum: this.RangeMinimum,
                  rangeMaximum: this.RangeMaximum,
                  uniformityGradientReferenceDistance: Basis.Options.UniformityGradientReferenceDistance,
                  uniformityGradientReferenceRadius: Basis.Options.UniformityGradientReferenceRadius
                  );
            }

            // A new instance is built on every get. A caller that needs several values can keep
            // one result instead of reading each wrapper property in turn.
            return new CalcPoints.Statistics(Basis.Results, Basis.Series, statisticsOptions);
         }
      }

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Name))]
      public string Name => Statistics.Name;

      /// <summary>
      /// Reads Statistics twice, so two instances are built. Examples: result metrics A, A, A give
      /// A; A, B give None; no results give None.
      /// </summary>
      private Metric GetSingleMetricOrDefault()
      {
         Metric firstMetric = Statistics.Results.FirstOrDefault()?.Metric ?? Metric.None;
         bool allMatchFirstMetrics = Statistics.Results.Skip(1).All(x => x.Metric == firstMetric);
         if (!allMatchFirstMetrics)
            return Metric.None;

         return firstMetric;
      }

      /// <summary>
      /// Each property below forwards to a freshly built Statistics. The attributes supply a
      /// resource-based label, help text and the NumericStringTypeConverter.
      /// </summary>
      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Points_Count))]
      [System.ComponentModel.Description("Total number of calculation points.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public int Count => Statistics.Count;

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Average))]
      [System.ComponentModel.Description("Average value of calculation points.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double Average => Statistics.Average;

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Minimum))]
      [System.ComponentModel.Description("Minimum value of calculation points.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double Minimum => Statistics.Minimum;

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Maximum))]
      [System.ComponentModel.Description("Maximum value of calculation points.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double Maximum => Statistics.Maximum;

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Avg_Min_Ratio))]
      [System.ComponentModel.Description("Ratio of Average to Minimum value.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double AverageToMinimumRatio => Statistics.AverageToMinimumRatio;

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Max_Min_Ratio))]
      [System.ComponentModel.Description("Ratio of Maximum to Minimum value.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double MaximumToMinimumRatio => Statistics.MaximumToMinimumRatio;
      
      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Max_Avg_Ratio))]
      [System.ComponentModel.Description("Ratio of Maximum to Average value.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double MaximumToAverageRatio => Statistics.MaximumToAverageRatio;

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Min_Avg_Ratio))]
      [System.ComponentModel.Description("Ratio of Minimum to Average value.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double MinimumToAverageRatio => Statistics.MinimumToAverageRatio;

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Min_Max_Ratio))]
      [System.ComponentModel.Description("Ratio of Minimum to Maximum value.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double MinimumToMaximumRatio => Statistics.MinimumToMaximumRatio;

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Avg_Max_Ratio))]
      [System.ComponentModel.Description("Ratio of Average to Maximum value.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double AverageToMaximumRatio => Statistics.AverageToMaximumRatio;

      /// <summary>
      /// These are plain settable values that the Statistics getter reads back. Setting one
      /// recomputes nothing until a statistics property is next read.
      /// </summary>
      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Range_Minimum))]
      [System.ComponentModel.Description("Specify a Range Minimum for Points In Range.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double RangeMinimum { get; set; }

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Range_Maximum))]
      [System.ComponentModel.Description("Specify a Range Maximum for Points In Range.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double RangeMaximum { get; set; }

      /// <summary>
      /// RangeMinimum and RangeMaximum reach this count only when the basis has options, because
      /// only then are they passed into the rebuilt Statistics. The same holds for
      /// PointsInRangeFraction.
      /// </summary>
      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Points_In_Range))]
      [System.ComponentModel.Description("Quantity of points in specified value range.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public int PointsInRange => Statistics.PointsInRange;

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Points_In_Range_Fraction))]
      [System.ComponentModel.Description("Fraction of points in specified value range.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double PointsInRangeFraction => Statistics.PointsInRangeFraction;

      /// <summary>
      /// Marked not browsable, so property browsing hides it while code can still read it, as with
      /// the Statistics property itself.
      /// </summary>
      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Standard_Deviation))]
      [System.ComponentModel.Browsable(false)]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double StandardDeviation => Statistics.StandardDeviation;

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Coefficient_Of_Variation))]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double CoefficientOfVariation => Statistics.CoefficientOfVariation;

      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Maximum_Uniformity_Gradient))]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public double MaximumUniformityGradient => Statistics.MaximumUniformityGradient;

      /// <summary>
      /// Unlike the other properties, this derives its value from the results instead of forwarding
      /// a single member of Statistics.
      /// </summary>
      [System.ComponentModel.DataAnnotations.Display(ResourceType = typeof(Resources), Name = nameof(Resources.Metric))]
      [System.ComponentModel.Description("The calculation metric reported by the statistics.")]
      [System.ComponentModel.TypeConverter(typeof(NumericStringTypeConverter))]
      public Metric Metric => GetSingleMetricOrDefault();
   }
}
