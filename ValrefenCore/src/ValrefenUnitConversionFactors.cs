/*
 * Holds multiplicative conversion factors as static read-only doubles. Each inverse is one over
 * its forward factor, and the composite length, area and volume factors are built from the
 * inch-to-centimeter definition, so a value converts by multiplying it by the named factor.
 */
using System;
using System.Runtime.CompilerServices;
using System.IO.Compression;
 
namespace Valrefen.Core
{
    public static class ValrefenUnitConversionFactors
    {
        public static readonly double FractionToPercent = 100;
        public static readonly double PercentToFraction = 1 / FractionToPercent;
        public static readonly double FeetToInches = 12;
        public static readonly double InchesToFeet = 1 / FeetToInches;
        public static readonly double MilesToFeet = 5280;
        public static readonly double FeetToMiles = 1 / MilesToFeet;
        public static readonly double KilometersToMeters = Math.Pow(10, 3);
        public static readonly double MetersToKilometers = 1 / KilometersToMeters;
        public static readonly double MetersToCentimeters = Math.Pow(10, 2);
        public static readonly double CentimetersToMeters = 1 / MetersToCentimeters;
        public static readonly double MetersToMillimeters = Math.Pow(10, 3);
        public static readonly double MillimetersToMeters = 1 / MetersToMillimeters;
        public static readonly double CentimetersToMillimeters = 10;
        public static readonly double MillimetersToCentimeters = 1 / CentimetersToMillimeters;
        public static readonly double Kilo = Math.Pow(10, 3);
        public static readonly double Mega = Math.Pow(10, 6);
        public static readonly double InchesToCentimeters = 2.54;
        public static readonly double CentimetersToInches = 1 / InchesToCentimeters;
        /// <summary>
        /// Static fields initialize in textual order, so these inputs must stay declared above this
        /// line; if moved below, they would be read as zero here. 12 × 2.54 × 0.01 gives 0.3048.
        /// </summary>
        public static readonly double FeetToMeters = FeetToInches * InchesToCentimeters * CentimetersToMeters;
        public static readonly double MetersToFeet = 1 / FeetToMeters;
        /// <summary>
        /// Area squares the length factor and volume cubes it: 0.3048² ≈ 0.0929 and 0.3048³ ≈
        /// 0.0283.
        /// </summary>
        public static readonly double SquareFeetToSquareMeters = Math.Pow(FeetToMeters, 2);
        public static readonly double SquareMetersToSquareFeet = 1 / SquareFeetToSquareMeters;
        public static readonly double CubicFeetToCubicMeters = Math.Pow(FeetToMeters, 3);
        public static readonly double CubicMetersToCubicFeet = 1 / CubicFeetToCubicMeters;
        public static readonly double RadiansToDegrees =180/Math.PI;
        public static readonly double DegreesToRadians = 1 / RadiansToDegrees;
        /// <summary>
        /// 1 / 0.0929 ≈ 10.764, so the inverse on the next line equals the
        /// square-foot-to-square-meter factor.
        /// </summary>
        public static readonly double FootcandlesToLux = 1 / SquareFeetToSquareMeters;
        public static readonly double LuxToFootcandles = 1 / SquareMetersToSquareFeet;
        /// <summary>
        /// Fixed factors of 10 and 0.1, separate from the exact 10.764 pair above.
        /// </summary>
        public static readonly double FootcandlesToLux10 = 10;
        public static readonly double LuxToFootcandles10 = 0.1;
    }
}
