using Newtonsoft.Json;
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// provides properties to choose which statistics of calculation points are shown.
    /// </summary>
    /// <seealso cref="System.Object" />
    [System.ComponentModel.TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [DataContract(Namespace = "")]
    public class CalcPointsStatisticsSettings
    {
        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="CalcPointsStatisticsSettings"/> is count.
        /// </summary>
        /// <value>
        ///   <c>true</c> if count; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType =typeof(Valrefen.Core.Properties.Resources), Name = "Points_Count")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(true)]
        public bool Count
        {
            // The DefaultValue here has to stay in step with Initialize, which is what really sets
            // Count to true on construction and before deserialization.
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="CalcPointsStatisticsSettings"/> is average.
        /// </summary>
        /// <value>
        ///   <c>true</c> if average; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Average")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(true)]
        public bool Average
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="CalcPointsStatisticsSettings"/> is minimum.
        /// </summary>
        /// <value>
        ///   <c>true</c> if minimum; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Minimum")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(true)]
        public bool Minimum
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="CalcPointsStatisticsSettings"/> is maximum.
        /// </summary>
        /// <value>
        ///   <c>true</c> if maximum; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Maximum")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(true)]
        public bool Maximum
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [average to minimum ratio].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [average to minimum ratio]; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Avg_Min_Ratio")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(true)]
        public bool AverageToMinimumRatio
        {
            // Like the four statistics above, this starts as true; the value comes from
            // Initialize, not from the attribute.
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [maximum to minimum ratio].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [maximum to minimum ratio]; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Max_Min_Ratio")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(true)]
        public bool MaximumToMinimumRatio
        {
            // Starts as true through Initialize. The inverse ratio, MinimumtoMaximumRatio, is off
            // by default and is a separate flag.
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [maximumto average ratio].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [maximumto average ratio]; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Max_Avg_Ratio")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(false)]
        public bool MaximumtoAverageRatio
        {
            // The lower-case "to" is part of the serialized member name, because DataMember takes
            // the property name when none is given. Renaming the property changes the stored key,
            // and saved settings would then fall back to false.
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [minimum to average ratio].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [minimum to average ratio]; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Min_Avg_Ratio")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(false)]
        public bool MinimumToAverageRatio
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [minimumto maximum ratio].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [minimumto maximum ratio]; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Min_Max_Ratio")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(false)]
        public bool MinimumtoMaximumRatio
        {
            // The serialized name is taken from this exact spelling as well. A rename leaves
            // values stored under the old name unread, so they revert to false.
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [average to maximum ratio].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [average to maximum ratio]; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Avg_Max_Ratio")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(false)]
        public bool AverageToMaximumRatio
        {
            get; set;
        }

        /// <summary>
        /// Gets a value indicating whether the range minimum is shown.
        /// </summary>
        [Browsable(false)]
        public bool RangeMinimum { get { return PointsInRange; } }

        /// <summary>
        /// Gets a value indicating whether the range maximum is shown.
        /// </summary>
        [Browsable(false)]
        public bool RangeMaximum { get { return PointsInRange; } }

        /// <summary>
        /// Gets or sets a value indicating whether [points in range].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [points in range]; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Points_In_Range")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(false)]
        public bool PointsInRange
        {
            // This is the only stored switch for the range statistics. RangeMinimum, RangeMaximum
            // and PointsInRangeFraction just return it, carry no DataMember and are hidden from
            // the property grid, so they are never saved on their own.
            get; set;
        }

        /// <summary>
        /// Gets a value indicating whether the percentage of points in range is shown.
        /// </summary>
        [Browsable(false)]
        public bool PointsInRangeFraction { get { return PointsInRange; } }
        
        /// <summary>
        /// Gets or sets a value indicating whether [standard deviation].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [standard deviation]; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Standard_Deviation")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(false)]
        public bool StandardDeviation
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [coefficient of variation].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [coefficient of variation]; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Coefficient_Of_Variation")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(false)]
        public bool CoefficientOfVariation
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [maximum uniformity gradient].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [maximum uniformity gradient]; otherwise, <c>false</c>.
        /// </value>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Maximum_Uniformity_Gradient")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(false)]
        public bool MaximumUniformityGradient
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the spatial statistic is shown.
        /// </summary>
        [DataMember()]
        [Display(ResourceType = typeof(Valrefen.Core.Properties.Resources), Name = "Spatial")]
        [LocalizedDescription("Determines whether this statistic is visible in statistical reports.")]
        [DefaultValue(false)]
        public bool Spatial
        {
            get; set;
        }

        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String" /> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            return "";
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CalcPointsStatisticsSettings"/> class.
        /// </summary>
        public CalcPointsStatisticsSettings()
        {
            // Initialize is shared with the deserializing callback so that new and loaded
            // instances start from the same defaults.
            Initialize();
        }

        /// <summary>
        /// Initializes this instance.
        /// </summary>
        private void Initialize()
        {
            // These six are the only properties set to true; every other bool stays false, which
            // matches its DefaultValue(false). The DefaultValue attributes assign nothing
            // themselves, so any change to a default has to be made both here and in the
            // attribute.
            Count = true;
            Average = true;
            Minimum = true;
            Maximum = true;
            AverageToMinimumRatio = true;
            MaximumToMinimumRatio = true;
        }

        /// <summary>
        /// Gets all the statistic types enabled by these settings.
        /// </summary>
        public StatisticType GetStatisticTypes()
        {
            // Only properties listed in this chain reach the returned flags, so a new statistic
            // property must be added here as well. RangeMinimum, RangeMaximum and PointsInRange
            // all read PointsInRange, so those three flags are always asked for together. With the
            // defaults, six flags are requested: Count, Average, Minimum, Maximum,
            // AverageToMinimumRatio and MaximumToMinimumRatio.
            return StatisticType.None.SetEnumFlag(StatisticType.Count, Count)
                .SetEnumFlag(StatisticType.Average, Average)
                .SetEnumFlag(StatisticType.Minimum, Minimum)
                .SetEnumFlag(StatisticType.Maximum, Maximum)
                .SetEnumFlag(StatisticType.AverageToMinimumRatio, AverageToMinimumRatio)
                .SetEnumFlag(StatisticType.MinimumToAverageRatio, MinimumToAverageRatio)
                .SetEnumFlag(StatisticType.AverageToMaximumRatio, AverageToMaximumRatio)
                .SetEnumFlag(StatisticType.MaximumToAverageRatio, MaximumtoAverageRatio)
                .SetEnumFlag(StatisticType.MaximumToMinimumRatio, MaximumToMinimumRatio)
                .SetEnumFlag(StatisticType.MinimumToMaximumRatio, MinimumtoMaximumRatio)
                .SetEnumFlag(StatisticType.RangeMinimum, RangeMinimum)
                .SetEnumFlag(StatisticType.RangeMaximum, RangeMaximum)
                .SetEnumFlag(StatisticType.PointsInRange, PointsInRange)
                .SetEnumFlag(StatisticType.StandardDeviation, StandardDeviation)
                .SetEnumFlag(StatisticType.CoefficientOfVariation, CoefficientOfVariation)
                .SetEnumFlag(StatisticType.MaximumUniformityGradient, MaximumUniformityGradient)
                .SetEnumFlag(StatisticType.Spatial, Spatial);
        }

        #region Serialization Callbacks

        /// <summary>
        /// Called when [deserializing method].
        /// </summary>
        /// <param name="context">The context.</param>
        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
            // DataContractSerializer builds the object without running the constructor, so the
            // defaults are applied here, before any members are read. A member missing from the
            // stored data keeps its default: for example, Count stays true rather than falling to
            // false.
            Initialize();
        }

        /// <summary>
        /// Called when [deserialized method].
        /// </summary>
        /// <param name="context">The context.</param>
        [OnDeserialized]
        private void OnDeserializedMethod(StreamingContext context)
        {
           
        }

        #endregion
    }    

}
