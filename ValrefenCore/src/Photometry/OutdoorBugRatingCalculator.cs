/*
 * Rates a luminaire's outdoor light distribution by placing selected zonal lumen values from
 * PhotometricData against fixed ascending threshold tables, then reporting a backlight, uplight
 * and glare score in one string. Each score looks up one or more elements of ZonalLumensRoadwayLcs
 * in its own table with BinarySearch and converts the result with ToInsertionIndex. It then keeps
 * the largest of those positions, so the worst zone sets the score. The tables are static and
 * shared. The three scores do not depend on each other, so they can be computed in any order.
 */
using System.Collections.Immutable;
using System.Linq;

namespace Valrefen.Core.Photometry
{
    public static class OutdoorBugRatingCalculator
    {
        /// <summary>
        /// Joins the three scores in a fixed B-U-G order: backlight 1, uplight 2 and glare 0 give
        /// "B1-U2-G0".
        /// </summary>
        public static string Calculate(PhotometricData data)
        {
            int b = CalculateBacklightRating(data);
            int u = CalculateUplightRating(data);
            int g = CalculateGlareRating(data);
            return $"B{b}-U{u}-G{g}";
        }

        /// <summary>
        /// Checks elements 6, 5 and 4 of ZonalLumensRoadwayLcs, so the list must hold at least
        /// seven entries. For example, 300 lumens against BackHigh {110, 500, 1000, 2500, 5000} is
        /// not found, and BinarySearch returns -2, the complement of insertion point 1.
        /// </summary>
        public static int CalculateBacklightRating(PhotometricData data)
        {
            int BH = BackHigh.BinarySearch(data.ZonalLumensRoadwayLcs[6].Lumens).ToInsertionIndex();
            int BV = BackMedium.BinarySearch(data.ZonalLumensRoadwayLcs[5].Lumens).ToInsertionIndex();
            int BL = BackLow.BinarySearch(data.ZonalLumensRoadwayLcs[4].Lumens).ToInsertionIndex();
            // The highest of the three positions wins, so one zone over its thresholds raises the
            // whole rating.
            int b = new[] { BH, BV, BL }.Max();
            return b;
        }

        /// <summary>
        /// Reads elements 9 and 8, so ZonalLumensRoadwayLcs needs at least ten entries for this
        /// score.
        /// </summary>
        public static int CalculateUplightRating(PhotometricData data)
        {
            int UH = UpHigh.BinarySearch(data.ZonalLumensRoadwayLcs[9].Lumens).ToInsertionIndex();
            int UL = UpLow.BinarySearch(data.ZonalLumensRoadwayLcs[8].Lumens).ToInsertionIndex();
            int u = new[] { UH, UL }.Max();
            return u;
        }

        public static int CalculateGlareRating(PhotometricData data)
        {
            // Only SymmetricalType4 and SymmetricalType5 get the symmetrical tables; every other
            // classification, including any added later to the enum, falls to the asymmetrical
            // set.
            switch (data.OutdoorTypeClassification)
            {
                case OutdoorTypeClassification.SymmetricalType4:
                case OutdoorTypeClassification.SymmetricalType5:
                    return CalculateGlareRatingSymmetrical(data);
                default:
                    return CalculateGlareRatingAsymmetrical(data);
            }
        }

        /// <summary>
        /// Uses elements 3, 7, 2 and 6, the same zones as the asymmetrical method. Of the four
        /// tables, the two methods differ only in the one applied to element 6.
        /// </summary>
        private static int CalculateGlareRatingSymmetrical(PhotometricData data)
        {
            int VH_1 = GlareSymmetricalFrontVeryHigh.BinarySearch(data.ZonalLumensRoadwayLcs[3].Lumens).ToInsertionIndex();
            int VH_2 = GlareSymmetricalBackVeryHigh.BinarySearch(data.ZonalLumensRoadwayLcs[7].Lumens).ToInsertionIndex();
            int H_1 = GlareSymmetricalFrontHigh.BinarySearch(data.ZonalLumensRoadwayLcs[2].Lumens).ToInsertionIndex();
            int H_2 = GlareSymmetricalBackHigh.BinarySearch(data.ZonalLumensRoadwayLcs[6].Lumens).ToInsertionIndex();
            int g = new[] { VH_1, VH_2, H_1, H_2 }.Max();
            return g;
        }

        private static int CalculateGlareRatingAsymmetrical(PhotometricData data)
        {
            int VH_1 = GlareAsymmetricalFrontVeryHigh.BinarySearch(data.ZonalLumensRoadwayLcs[3].Lumens).ToInsertionIndex();
            int VH_2 = GlareAsymmetricalBackVeryHigh.BinarySearch(data.ZonalLumensRoadwayLcs[7].Lumens).ToInsertionIndex();
            int H_1 = GlareAsymmetricalFrontHigh.BinarySearch(data.ZonalLumensRoadwayLcs[2].Lumens).ToInsertionIndex();
            int H_2 = GlareAsymmetricalBackHigh.BinarySearch(data.ZonalLumensRoadwayLcs[6].Lumens).ToInsertionIndex();
            int g = new[] { VH_1, VH_2, H_1, H_2 }.Max();
            return g;
        }

        #region Static Fields

        /// <summary>
        /// Every table must stay sorted ascending, because BinarySearch gives meaningless positions
        /// on unsorted data. Each table holds five thresholds, so a value above the last one lands
        /// at insertion point 5.
        /// </summary>
        private static System.Collections.Immutable.ImmutableArray<double> BackHigh = new double[]
        {
            110,
            500,
            1000,
            2500,
            5000,
        }.ToImmutableArray();

        private static System.Collections.Immutable.ImmutableArray<double> BackMedium = new double[]
        {
            220,
            1000,
            2500,
            5000,
            8500,
        }.ToImmutableArray();

        private static System.Collections.Immutable.ImmutableArray<double> BackLow = new double[]
        {
            110,
            500,
            1000,
            2500,
            5000,
        }.ToImmutableArray();

        private static System.Collections.Immutable.ImmutableArray<double> UpHigh = new double[]
        {
            0,
            10,
            50,
            500,
            1000,
        }.ToImmutableArray();

        private static System.Collections.Immutable.ImmutableArray<double> UpLow = new double[]
        {
            0,
            10,
            50,
            500,
            1000,
        }.ToImmutableArray();

        private static System.Collections.Immutable.ImmutableArray<double> GlareSymmetricalFrontVeryHigh = new double[]
        {
            10,
            100,
            225,
            500,
            750,
        }.ToImmutableArray();

        private static System.Collections.Immutable.ImmutableArray<double> GlareSymmetricalBackVeryHigh = new double[]
        {
            10,
            100,
            225,
            500,
            750,
        }.ToImmutableArray();

        private static System.Collections.Immutable.ImmutableArray<double> GlareSymmetricalFrontHigh = new double[]
        {
            660,
            1800,
            5000,
            7500,
            12000,
        }.ToImmutableArray();

        private static System.Collections.Immutable.ImmutableArray<double> GlareSymmetricalBackHigh = new double[]
        {
            660,
            1800,
            5000,
            7500,
            12000,
        }.ToImmutableArray();

        private static System.Collections.Immutable.ImmutableArray<double> GlareAsymmetricalFrontVeryHigh = new double[]
        {
            10,
            100,
            225,
            500,
            750,
        }.ToImmutableArray();

        private static System.Collections.Immutable.ImmutableArray<double> GlareAsymmetricalBackVeryHigh = new double[]
        {
            10,
            100,
            225,
            500,
            750,
        }.ToImmutableArray();

        private static System.Collections.Immutable.ImmutableArray<double> GlareAsymmetricalFrontHigh = new double[]
        {
            660,
            1800,
            5000,
            7500,
            12000,
        }.ToImmutableArray();

        /// <summary>
        /// Starts at 110 rather than 660 as in GlareSymmetricalBackHigh, so element 6 reaches a
        /// given glare position at fewer lumens for asymmetrical types.
        /// </summary>
        private static System.Collections.Immutable.ImmutableArray<double> GlareAsymmetricalBackHigh = new double[]
        {
            110,
            500,
            1000,
            2500,
            5000,
        }.ToImmutableArray();

        #endregion
    }
}
