/*
 * Holds the metrics attached to a PhotometricFile: four classification strings, three ratio
 * doubles, a nullable BugRating and a BeamSpread, with no logic of its own.
 */
namespace Valrefen.Core.ValrefenDex {
    public class CalulatedMetrics {
        public string IndoorClassification { get; set; }
        public string RoadwayClassification { get; set; }
        public string LongitudialClassification { get; set; }
        public string CutoffClassification { get; set; }
        public double LuminaireEfficiency { get; set; }
        public double LuminareEfficacyRatio { get; set; }
        public double UpwardWasteLightRatio { get; set; }
        public BugRating? BugRating { get; set; }
        public BeamSpread BeamSpread { get; set; }
    }
}
