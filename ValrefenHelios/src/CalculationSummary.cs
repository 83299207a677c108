using System.ComponentModel;
using Valrefen.Core;

namespace Valrefen.Helios
{
    /// <summary>
    /// The read-only summary of a calculation that the viewer shows: radiosity results and the
    /// environment they were calculated on.
    /// </summary>
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class CalculationSummary
    {
        public CalculationSummary()
        {
        }

        public CalculationSummary(CalculationParameters calculation, EnvironmentStatistics environment)
        {
            Radiosity = new RadiositySummary(calculation);
            Environment = new EnvironmentSummary(environment);
            CalculationTime = calculation.CalculationTimes.Total;
        }

        [Category("Calculation")]
        public string CalculationTime { get; set; }

        [Category("Calculation")]
        public RadiositySummary Radiosity { get; set; }

        [Category("Environment")]
        public EnvironmentSummary Environment { get; set; }

        public override string ToString() => "";
    }
}
