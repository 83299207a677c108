/*
 * Converts double values, alone or in sequences, rectangular grids and jagged arrays, between
 * members of the Units enum. It multiplies or divides by factors from
 * ValrefenUnitConversionFactors, or uses an offset formula for temperature. ConvertUnits is the
 * entry point: it returns the value for None or equal units, then picks a converter by the target
 * units, and the collection overloads call it once per element. Each two-argument To... method
 * switches on the source units and either returns the value, applies a one-step parameterless
 * helper, chains through a hub unit (Feet for imperial lengths, Meters for metric ones), or throws
 * InvalidOperationException. Per-hour illuminance targets go through a private routine that
 * applies a system step and then a kilo step, and the class holds no fields, so each result
 * depends only on the arguments and the factor values.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Valrefen.Core
{
    /// <summary>
    /// Every public method here is an extension method, so 3.0.ConvertUnits(Units.Feet,
    /// Units.Inches) and a static call with the same arguments run the same code. The two-argument
    /// To... converters are public too. Called directly, they skip the None and equal-units checks
    /// in ConvertUnits, and None, which none of their switches lists, falls to their default branch
    /// and ends in an InvalidOperationException.
    /// </summary>
    public static class ValrefenUnitConversion
    {
        
        #region Convert Units

        /// <summary>
        /// Converts a value from one set of units to another.
        /// </summary>
        public static double ConvertUnits(
            this double value, 
            Units fromUnits,
            Units toUnits)
        {
            // A None on either side means the value carries no units, so it passes through
            // unchanged instead of reaching the switch and throwing.
            if (fromUnits == Units.None)
            {
                // This check runs first, so a None source wins even when the target has no case in
                // the switch below, such as Kelvin: 5 None to Kelvin returns 5.
                return value;
            }

            // Both None checks come before any converter, so a temperature keeps its number when
            // either side is None. For example, 212 Fahrenheit to None returns 212, with no offset
            // applied.
            if (toUnits == Units.None)
            {
                return value;
            }

            // Equal units return here before the switch. This is why Unitless to Unitless or
            // FramesPerSecond to FramesPerSecond succeeds, even though those targets throw below.
            if (fromUnits == toUnits)
            {
                // Equality compares enum members, not meaning. Lux to LumensPerSquareMeter is not
                // equal here, so it reaches the switch, where ToLux returns the value unchanged
                // anyway. NaN and infinity also come back untouched from this return.
                return value;
            }

            // The switch picks a converter by the target units. Each converter then decides
            // whether the source units are supported and throws InvalidOperationException if they
            // are not.
            switch (toUnits)
            {
                case Units.Fraction:
                    // With equal units already handled, only a Percent source changes the value:
                    // 40 Percent gives 40 * PercentToFraction. Every other source, including the
                    // lumen-per-area units, throws inside ToFraction.
                    return value.ToFraction(fromUnits); 
                    
                case Units.Percent:
                    // Only a Fraction source changes the value here: 0.4 Fraction gives 0.4 *
                    // FractionToPercent. Physical units throw inside ToPercent.
                    return value.ToPercent(fromUnits); 
                    
                case Units.Inches:
                    // ToInches accepts all seven length units. For example, 2 Feet gives 2 *
                    // FeetToInches, while 1 Meters gives 1 * MetersToFeet * FeetToInches.
                    return value.ToInches(fromUnits); 
                    
                case Units.Feet:
                    // ToFeet accepts the same seven lengths. For example, 3 Miles gives 3 *
                    // MilesToFeet and 12 Inches gives 12 * InchesToFeet.
                    return value.ToFeet(fromUnits); 

                case Units.Millimeters:
                    // A source other than Millimeters is first converted to Meters. So 2 Feet
                    // gives 2 * FeetToMeters * MetersToMillimeters, and 1 Inches gives 1 *
                    // InchesToFeet * FeetToMeters * MetersToMillimeters.
                    return value.ToMillimeters(fromUnits); 
                    
                case Units.Centimeters:
                    // This follows the same pattern as Millimeters. For example, 1 Inches becomes
                    // 1 * InchesToFeet * FeetToMeters * MetersToCentimeters, which is three
                    // factors in a row.
                    return value.ToCentimeters(fromUnits); 
                    
                case Units.Meters:
                    // Metric sources use one factor each, for example 500 Millimeters gives 500 *
                    // MillimetersToMeters. Imperial sources pass through Feet first.
                    return value.ToMeters(fromUnits); 
                    
                case Units.Degrees:
                    // A Radians source is the only one that changes the value: 2 Radians gives 2 *
                    // RadiansToDegrees.
                    return value.ToDegrees(fromUnits); 
                    
                case Units.Radians:
                    // A Degrees source is the only one that changes the value: 90 Degrees gives 90
                    // * DegreesToRadians. Temperature units throw here as well.
                    return value.ToRadians(fromUnits); 

                // LumensPerSquareFoot and Footcandles share one converter, so either target
                // accepts the same sources and gives the same number.
                case Units.LumensPerSquareFoot:
                case Units.Footcandles:
                    // A lux-family source is divided by SquareMetersToSquareFeet, so 100 Lux gives
                    // 100 / SquareMetersToSquareFeet. A LuxHours source gives the same number,
                    // because ToFootcandles groups it with Lux.
                    return value.ToFootcandles(fromUnits); 
                    
                // LumensPerSquareMeter and Lux share one converter, so either target accepts the
                // same sources and gives the same number.
                case Units.LumensPerSquareMeter:
                case Units.Lux:
                    // A footcandle-family source is divided by SquareFeetToSquareMeters: 100
                    // Footcandles gives 100 / SquareFeetToSquareMeters. ToLux rejects Lux10,
                    // Footcandles10 and the kilo per-hour units.
                    return value.ToLux(fromUnits); 

                case Units.Footcandles10:
                    // ToFootcandles10 accepts only the lumen-per-area units and the plain and
                    // per-hour footcandle and lux units. A Lux source gives value *
                    // LuxToFootcandles10, while Lux10 and the MicroMoles units throw.
                    return value.ToFootcandles10(fromUnits); 
                    
                case Units.Lux10:
                    // A footcandle source gives value * FootcandlesToLux10, and a lux source
                    // passes through unchanged. Footcandles10 is not an accepted source, so
                    // Footcandles10 to Lux10 throws.
                    return value.ToLux10(fromUnits); 
                    
                // Every per-hour target, rounded or not and kilo or not, goes through a single
                // routine. That routine needs both the source and the target units, because it
                // scales by system and by kilo.
                case Units.FootcandleHours:
                case Units.LuxHours:
                case Units.KiloFootcandleHours:
                case Units.KiloLuxHours:
                case Units.FootcandleHours10:
                case Units.LuxHours10:
                case Units.KiloFootcandleHours10:
                case Units.KiloLuxHours10:
                    // A plain illuminance source such as Lux or Footcandles is accepted by this
                    // case but then rejected by the routine's source switch, so Lux to LuxHours
                    // throws.
                    return value.ToIlluminanceHours(fromUnits, toUnits);

                // This target is handled by the footcandle converter, so it gives the same result
                // as converting to Footcandles.
                case Units.MicroMolesPerSecondPerSquareFoot:
                    // So 10 Lux gives 10 / SquareMetersToSquareFeet, and 10
                    // MicroMolesPerSecondPerSquareMeter gives the same result.
                    return value.ToFootcandles(fromUnits); 
                    
                // This target is handled by the lux converter, so it gives the same result as
                // converting to Lux.
                case Units.MicroMolesPerSecondPerSquareMeter:
                    // So 10 Footcandles gives 10 / SquareFeetToSquareMeters, and 10
                    // MicroMolesPerSecondPerSquareFoot gives the same result.
                    return value.ToLux(fromUnits); 

                case Units.WattsPerSquareFoot:
                    // ToWattsPerSquareFoot accepts only the two watt-per-area units. For example,
                    // 10 WattsPerSquareMeter gives 10 / SquareMetersToSquareFeet, and illuminance
                    // sources throw.
                    return value.ToWattsPerSquareFoot(fromUnits); 
                    
                case Units.WattsPerSquareMeter:
                    // 10 WattsPerSquareFoot gives 10 / SquareFeetToSquareMeters, which is the same
                    // divisor the lux and candela-per-meter converters use.
                    return value.ToWattsPerSquareMeter(fromUnits); 
                    
                case Units.CandelaPerSquareFoot:
                    // Only the two candela-per-area units are accepted as sources. For example, 5
                    // CandelaPerSquareMeter gives 5 / SquareMetersToSquareFeet.
                    return value.ToCandelaPerSquareFoot(fromUnits); 
                    
                case Units.CandelaPerSquareMeter:
                    // 5 CandelaPerSquareFoot gives 5 / SquareFeetToSquareMeters. Candela without
                    // an area throws.
                    return value.ToCandelaPerSquareMeter(fromUnits); 
                    
                case Units.Celsius:
                    // 212 Fahrenheit gives (212 - 32) * 5 / 9 = 100, and 32 Fahrenheit gives 0.
                    return value.ToCelsius(fromUnits); 
                    
                case Units.Fahrenheit:
                    // 100 Celsius gives 100 * 9 / 5 + 32 = 212. A value of -40 gives -40, the one
                    // value both scales share.
                    return value.ToFahrenheit(fromUnits); 
                    
                // These units are listed here only to document that they cannot be a target. They
                // reach this point only when the source differs or is not None.
                case Units.Unitless:
                case Units.FramesPerSecond:
                // Every other target also lands here, including Kilometers, Miles, Kelvin, Pixels
                // and the time and byte units. ToKilometers and ToMiles are reached only by
                // calling them directly. The message names both units, or shows the number for a
                // value not defined in Units.
                default:
                    throw new InvalidOperationException(
                        $"Cannot convert units from {fromUnits.ToString()} to {toUnits.ToString()}.") ;
            }
        }

        /// <summary>
        /// Creates a sequence of doubles from a sequence of doubles,
        /// converting them to new units.
        /// </summary>
        public static IEnumerable<double> ConvertUnits(
            this IEnumerable<double> values,
            Units fromUnits,
            Units toUnits)
        {
            // Each enumeration of the result converts the source again. If the source changes
            // between enumerations, the results change with it.
            return values.Select(v => v.ConvertUnits(fromUnits, toUnits)) ;
        }

        /// <summary>
        /// Creates an array of doubles from a Grid of doubles,
        /// converting them to new units.
        /// </summary>
        public static double[,] ConvertUnits(
            this double[,] values,
            Units fromUnits,
            Units toUnits)
        {
            // An empty dimension has an upper bound of -1. That produces a zero-length dimension
            // and skips the loops.
            var i = values.GetUpperBound(0);
            // If values is null, the GetUpperBound call on the previous line has already thrown
            // NullReferenceException, before any allocation.
            var j = values.GetUpperBound(1);

            // One is added to each bound to turn it into a length. For example, bounds of 2 and 3
            // give a 3 by 4 result.
            var newValues = new double[ i+1, j+1];
            // Indexes start at 0, which matches arrays made with new double[rows, cols], and the
            // result is also zero-based. Rows are filled one at a time, each from left to right.
            for (var ii = 0 ; ii <= i; ii++)
            {
                // Each cell calls the scalar ConvertUnits, so the None and equality checks run for
                // every cell and each cell gets the same result it would get alone. A 3 by 4 grid
                // makes 12 calls.
                for (var jj = 0; jj <= j; jj++)
                {
                    // If a pair is unsupported, the first cell throws and no partial array is
                    // returned.
                    newValues[ii,jj] = 
                        values[ii, jj].ConvertUnits(fromUnits, toUnits);
                }
            }

            // The input grid is read but never written; the caller gets a separate array of the
            // same shape.
            return newValues;
        }

        /// <summary>
        /// Converts a jagged array (e.g., Range[array]) 
        /// from one set of units to another.
        /// </summary>
        public static double[][] ConvertUnits(
            this double[][] values,
            Units fromUnits,
            Units toUnits)
        {
            // Each row becomes a lazy Select, so no conversion runs until those sequences are
            // enumerated while the jagged array is built, and an unsupported pair throws only
            // then. A null values throws ArgumentNullException from the outer Select at once. A
            // null row throws it from the inner Select when that row is reached.
            return values.Select(ii => 
                ii.Select(jj => jj.ConvertUnits(fromUnits, toUnits)))
                    .ToJaggedArray() ;
        }

        #endregion

        #region ToFraction

        /// <summary>
        /// Converts a value from the given units to units of Fraction.
        /// </summary>
        public static double ToFraction(
            this double value, 
            Units units)
        {
            // Only Fraction and Percent are accepted as sources. Every other unit throws, because
            // a fraction has no meaning for physical quantities.
            switch (units)
            {
                case Units.Fraction:
                    // The value is returned as is. ConvertUnits never sends Fraction to Fraction
                    // here because of its equality check, so only direct callers reach this case.
                    return value;

                // 25 Percent gives 25 * PercentToFraction through the parameterless overload
                // below.
                case Units.Percent:
                    // This calls the parameterless overload, which assumes the value is in
                    // Percent.
                    return value.ToFraction() ;

                // From here to default, every case throws. The listed members document rejected
                // units. Members not listed, such as None and the lumen-per-area units, reach
                // default and throw the same way, as does any member without a case.
                case Units.Unitless:
                case Units.Millimeters:
                case Units.Centimeters:
                case Units.Meters:
                case Units.Kilometers:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.Feet:
                case Units.FramesPerSecond:
                case Units.Inches:
                case Units.Miles:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    // The message ends with units.ToString(), which is the member name for a
                    // defined value or its number for an undefined one.
                    throw new InvalidOperationException(
                        "Cannot convert units to Fraction:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts a value from units of Percent to units of Fraction.
        /// </summary>
        public static double ToFraction(
            this double value)
        {
            // No unit check is made, so any input is taken as Percent: 25 gives 25 *
            // PercentToFraction. Overload resolution picks this method for value.ToFraction() with
            // no argument.
            return value * ValrefenUnitConversionFactors.PercentToFraction;
        }

        #endregion

        #region ToPercent

        /// <summary>
        /// Converts a value from the given units to units of Percent.
        /// </summary>
        public static double ToPercent(
            this double value, 
            Units units)
        {
            // The mirror of ToFraction: only Fraction and Percent are accepted as sources.
            switch (units)
            {
                // Fraction is the only source that changes the value: 0.25 gives 0.25 *
                // FractionToPercent through the parameterless overload.
                case Units.Fraction:
                    return value.ToPercent() ;

                case Units.Percent:
                    // Percent passes through unchanged. This matters only for direct callers,
                    // because ConvertUnits returns equal units itself.
                    return value;

                // Every case from here down throws, along with None and any member not listed,
                // such as the lumen-per-area units.
                case Units.Unitless:
                case Units.Millimeters:
                case Units.Centimeters:
                case Units.Meters:
                case Units.Kilometers:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.Feet:
                case Units.FramesPerSecond:
                case Units.Inches:
                case Units.Miles:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to Percent:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts units of Fraction to units of Percent.
        /// </summary>
        public static double ToPercent(
            this double value)
        {
            // No unit check is made and the input is taken as a Fraction, so calling this on a
            // value already in Percent scales it a second time.
            return value * ValrefenUnitConversionFactors.FractionToPercent;
        }

        #endregion

        #region ToInches

        /// <summary>
        /// Converts a value from the given units to units
        /// of Inches.
        /// </summary>
        public static double ToInches(
            this double value,
            Units units)
        {
            // Metric sources and Miles are first converted to Feet and then to Inches. Only
            // FeetToInches is needed as a direct factor.
            switch (units)
            {
                // Inches pass through untouched. Each chained route below ends with a call into
                // this method's Feet case, which applies the last factor.
                case Units.Inches:
                    return value;

                case Units.Feet:
                    // This is the only direct factor in ToInches. Every other length eventually
                    // arrives here as Feet, so 2 Feet gives 2 * FeetToInches.
                    return value * ValrefenUnitConversionFactors.FeetToInches;

                case Units.Miles:
                    // 1 Miles gives 1 * MilesToFeet * FeetToInches: the first call returns feet,
                    // and the second enters the Feet case above.
                    return value
                        .ToFeet(Units.Miles)
                        .ToInches(Units.Feet);

                case Units.Millimeters:
                    // 40 Millimeters gives 40 * MillimetersToMeters * MetersToFeet * FeetToInches,
                    // with ToFeet applying the first two factors.
                    return value
                        .ToFeet(Units.Millimeters)
                        .ToInches(Units.Feet);

                case Units.Centimeters:
                    // 30 Centimeters gives 30 * CentimetersToMeters * MetersToFeet * FeetToInches.
                    return value
                        .ToFeet(Units.Centimeters)
                        .ToInches(Units.Feet);
                        
                case Units.Meters:
                    // 2 Meters gives 2 * MetersToFeet * FeetToInches.
                    return value
                        .ToFeet(Units.Meters)
                        .ToInches(Units.Feet);

                // Kilometers goes through Meters first. This reuses the Meters case, which in turn
                // goes through Feet.
                case Units.Kilometers:
                    // So 1 Kilometers gives 1 * KilometersToMeters * MetersToFeet * FeetToInches,
                    // which is three factors in all.
                    return value
                        .ToMeters(Units.Kilometers)
                        .ToInches(Units.Meters);

                // Non-length units throw here, and so do None and any member without a case. The
                // chained calls above always pass a length unit, so they never reach this branch.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to inches:  " 
                        + units.ToString()) ;
            }
        }

        #endregion

        #region ToFeet

        /// <summary>
        /// Converts units of meters to units of feet.
        /// </summary>
        public static double ToFeet(
            this double value)
        {
            // This shares its name with the two-argument ToFeet but takes the input as Meters,
            // without any check. For example, 10 gives 10 * MetersToFeet, the same result as
            // ToFeet(Units.Meters).
            return value * ValrefenUnitConversionFactors.MetersToFeet;
        }

        /// <summary>
        /// Converts a value from the given units to units
        /// of Feet.
        /// </summary>
        public static double ToFeet(
            this double value,
            Units units)
        {
            // Feet is the hub for imperial lengths. Metric sources are converted to Meters first
            // and then scaled by MetersToFeet. For example, 250 mm is multiplied by
            // MillimetersToMeters and then by MetersToFeet.
            switch (units)
            {
                // 12 Inches gives 12 * InchesToFeet.
                case Units.Inches:
                    return value * ValrefenUnitConversionFactors.InchesToFeet ;

                case Units.Feet:
                    return value;

                // 3 Miles gives 3 * MilesToFeet, the only factor for Miles. ToInches and ToMeters
                // route Miles through here.
                case Units.Miles:
                    return value * ValrefenUnitConversionFactors.MilesToFeet;

                case Units.Millimeters:
                    return value 
                        * ValrefenUnitConversionFactors.MillimetersToMeters
                        * ValrefenUnitConversionFactors.MetersToFeet;
                        
                // 30 Centimeters gives 30 * CentimetersToMeters * MetersToFeet.
                case Units.Centimeters:
                    return value 
                        * ValrefenUnitConversionFactors.CentimetersToMeters
                        * ValrefenUnitConversionFactors.MetersToFeet;
                        
                // 10 Meters gives 10 * MetersToFeet, which is also what the parameterless ToFeet
                // returns for 10.
                case Units.Meters:
                    return value * ValrefenUnitConversionFactors.MetersToFeet;

                // 2 Kilometers gives 2 * KilometersToMeters * MetersToFeet.
                case Units.Kilometers:
                    return value 
                        * ValrefenUnitConversionFactors.KilometersToMeters
                        * ValrefenUnitConversionFactors.MetersToFeet;

                // Non-length units, None and any member without a case throw here. The message
                // reports the units as given, for example Lux.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to feet:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts a value from the given units to units
        /// of Miles.
        /// </summary>
        public static double ToMiles(
            this double value,
            Units units)
        {
            // Every source except Miles goes through ToFeet. An unsupported unit therefore throws
            // from ToFeet, with a message about feet rather than miles.
            switch (units)
            {
                // Miles is returned without any factor, so Miles to Miles gives back the input
                // rather than a value multiplied out to feet and back.
                case Units.Miles:
                    return value;

                // Listed and unlisted members alike, None included, take the default branch below.
                // The list itself decides nothing at run time.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Inches:
                case Units.Feet:
                case Units.Millimeters:
                case Units.Centimeters:
                case Units.Meters:
                case Units.Kilometers:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    // 100 Feet gives 100 * FeetToMiles, and 3 Kilometers gives 3 *
                    // KilometersToMeters * MetersToFeet * FeetToMiles.
                    return value
                        .ToFeet(units)
                        * ValrefenUnitConversionFactors.FeetToMiles;
            }
        }

        #endregion

        #region ToMeters

        /// <summary>
        /// Converts a value from the given units to units
        /// of Meters.
        /// </summary>
        public static double ToMeters(
            this double value,
            Units units)
        {
            // Meters is the hub for metric lengths. Imperial sources are converted to Feet first,
            // and only FeetToMeters is used across the two systems.
            switch (units)
            {
                case Units.Inches:
                    // 12 Inches gives 12 * InchesToFeet * FeetToMeters, with the second step
                    // coming from the Feet case below.
                    return value.ToFeet(Units.Inches).ToMeters(Units.Feet) ;

                case Units.Feet:
                    // This is the one factor that crosses from feet to meters. Inches and Miles
                    // reach it through the calls above and below.
                    return value * ValrefenUnitConversionFactors.FeetToMeters;

                case Units.Miles:
                    // 1 Miles gives 1 * MilesToFeet * FeetToMeters.
                    return value.ToFeet(Units.Miles).ToMeters(Units.Feet);

                case Units.Millimeters:
                    // 500 Millimeters gives 500 * MillimetersToMeters.
                    return value * ValrefenUnitConversionFactors.MillimetersToMeters;
                        
                case Units.Centimeters:
                    // 25 Centimeters gives 25 * CentimetersToMeters.
                    return value * ValrefenUnitConversionFactors.CentimetersToMeters;
                        
                case Units.Meters:
                    // Meters pass through unchanged. ToMillimeters, ToCentimeters and ToKilometers
                    // rely on this when given Meters, so their result is the value times their own
                    // factor.
                    return value;

                case Units.Kilometers:
                    // 3 Kilometers gives 3 * KilometersToMeters. ToInches reaches this case for
                    // its Kilometers source.
                    return value * ValrefenUnitConversionFactors.KilometersToMeters;

                // Non-length units, None and any member without a case throw here.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to meters:  " 
                        + units.ToString()) ;
            }
        }

        #endregion

        #region ToMillimeters

        /// <summary>
        /// Converts a value from the given units to units
        /// of Millimeters.
        /// </summary>
        public static double ToMillimeters(
            this double value,
            Units units)
        {
            // Every source except Millimeters goes through ToMeters. Unsupported units throw
            // there, with a message about meters.
            switch (units)
            {
                case Units.Millimeters:
                    // Millimeters is returned without converting, so no factor is applied.
                    return value;

                // Every other member takes default. For example, 5 Centimeters gives 5 *
                // CentimetersToMeters * MetersToMillimeters.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    // 2 Feet gives 2 * FeetToMeters * MetersToMillimeters, and 1 Kilometers gives
                    // 1 * KilometersToMeters * MetersToMillimeters.
                    return value
                        .ToMeters(units)
                        * ValrefenUnitConversionFactors.MetersToMillimeters;
            }
        }

        #endregion

        #region ToCentimeters

        /// <summary>
        /// Converts a value from the given units to units
        /// of Centimeters.
        /// </summary>
        public static double ToCentimeters(
            this double value,
            Units units)
        {
            // Every source except Centimeters goes through ToMeters. Unsupported units throw
            // there, with a message about meters.
            switch (units)
            {
                case Units.Centimeters:
                    // Centimeters is returned without converting, so no factor is applied.
                    return value;

                // Every other member goes to default, including Millimeters: 40 Millimeters gives
                // 40 * MillimetersToMeters * MetersToCentimeters.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Millimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    // 3 Meters gives 3 * MetersToCentimeters, and 1 Miles gives 1 * MilesToFeet *
                    // FeetToMeters * MetersToCentimeters.
                    return value
                        .ToMeters(units)
                        * ValrefenUnitConversionFactors.MetersToCentimeters;
            }
        }

        #endregion

        #region ToKilometers

        /// <summary>
        /// Converts a value from the given units to units 
        /// of Kilometers.
        /// </summary>
        public static double ToKilometers(
            this double value,
            Units units)
        {
            // Every source except Kilometers goes through ToMeters. Unsupported units throw there,
            // with a message about meters.
            switch (units)
            {
                case Units.Kilometers:
                    // Kilometers is returned without converting, so no factor is applied.
                    return value;

                // Every other member takes default. For example, 500 Meters gives 500 *
                // MetersToKilometers, and 1 Miles gives 1 * MilesToFeet * FeetToMeters *
                // MetersToKilometers.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Meters:
                case Units.Millimeters:
                case Units.Centimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    // 20 Centimeters gives 20 * CentimetersToMeters * MetersToKilometers. A
                    // non-length source throws inside ToMeters before MetersToKilometers is
                    // applied.
                    return value
                        .ToMeters(units)
                        * ValrefenUnitConversionFactors.MetersToKilometers;
            }
        }

        #endregion

        #region ToSquareMeters

        /// <summary>
        /// Converts units of SquareFeet to units 
        /// of SquareMeters.
        /// </summary>
        public static double ToSquareMeters(
            this double value)
        {
            // The input is taken as square feet with no units check: 100 gives 100 *
            // SquareFeetToSquareMeters. ConvertUnits never calls this, and the same factor is the
            // divisor in ToLux, ToWattsPerSquareMeter and ToCandelaPerSquareMeter.
            return value * ValrefenUnitConversionFactors.SquareFeetToSquareMeters;
        }

        #endregion

        #region ToSquareFeet

        /// <summary>
        /// Converts units of SquareMeters to units 
        /// of SquareFeet.
        /// </summary>
        public static double ToSquareFeet(
            this double value)
        {
            // The input is taken as square meters: 10 gives 10 * SquareMetersToSquareFeet. The
            // same factor is the divisor in ToFootcandles, ToWattsPerSquareFoot and
            // ToCandelaPerSquareFoot.
            return value * ValrefenUnitConversionFactors.SquareMetersToSquareFeet;
        }

        #endregion

        #region ToCubicMeters

        /// <summary>
        /// Converts units of CubicFeet to units 
        /// of CubicMeters.
        /// </summary>
        public static double ToCubicMeters(
            this double value)
        {
            // The input is taken as cubic feet without a check: 10 gives 10 *
            // CubicFeetToCubicMeters. No Units member leads here from ConvertUnits.
            return value * ValrefenUnitConversionFactors.CubicFeetToCubicMeters;
        }

        #endregion

        #region ToCubicFeet

        /// <summary>
        /// Converts units of CubicMeters to units 
        /// of CubicFeet.
        /// </summary>
        public static double ToCubicFeet(
            this double value)
        {
            // The input is taken as cubic meters without a check: 2 gives 2 *
            // CubicMetersToCubicFeet. ConvertUnits does not call this either.
            return value * ValrefenUnitConversionFactors.CubicMetersToCubicFeet;
        }

        #endregion

        #region ToLux

        /// <summary>
        /// Converts a value from the given units to units 
        /// of Lux.
        /// </summary>
        public static double ToLux(
            this double value,
            Units units)
        {
            // Per-hour sources are grouped with their plain units. Only the area basis is
            // converted, and the time basis is carried through unchanged. Kilo and rounded sources
            // are not accepted and throw.
            switch (units)
            {
                // Foot-based sources, including the MicroMoles per square foot unit, are divided
                // by SquareFeetToSquareMeters. For example, 10 Footcandles gives 10 /
                // SquareFeetToSquareMeters, and 10 FootcandleHours gives the same number.
                case Units.LumensPerSquareFoot:
                case Units.Footcandles:
                case Units.FootcandleHours:
                case Units.MicroMolesPerSecondPerSquareFoot:
                    return value.ToLux() ;

                // Meter-based sources come back unchanged, so 10 LuxHours returns 10.
                case Units.LumensPerSquareMeter:
                case Units.Lux:
                case Units.LuxHours:
                case Units.MicroMolesPerSecondPerSquareMeter:
                    return value;

                // Lux10 and Footcandles10 are in this rejected list, so values in those units
                // cannot be brought back to Lux by this method. None and unlisted members throw
                // too.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to lux:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts a value from the given units to units 
        /// of Lux10.
        /// </summary>
        public static double ToLux10(
            this double value,
            Units units)
        {
            // Footcandle sources are scaled by FootcandlesToLux10. Lux sources are returned as
            // they are.
            switch (units)
            {
                // 10 Footcandles gives 10 * FootcandlesToLux10, a separate factor from the one
                // ToLux divides by. The MicroMoles units, which ToLux accepts, are rejected here.
                case Units.LumensPerSquareFoot:
                case Units.Footcandles:
                case Units.FootcandleHours:
                    return value.ToLux10() ;

                // Lux sources pass through with no factor, so 10 Lux gives 10 Lux10.
                case Units.LumensPerSquareMeter:
                case Units.Lux:
                case Units.LuxHours:
                    return value;

                // Lux10 itself is among the rejected sources, so a direct call
                // ToLux10(Units.Lux10) throws. Through ConvertUnits, the equality check returns
                // first.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to lux10:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts units of footcandles to units of lux.
        /// </summary>
        public static double ToLux(
            this double value)
        {
            // This divides by SquareFeetToSquareMeters instead of multiplying by a footcandle
            // factor: 10 gives 10 / SquareFeetToSquareMeters. No unit check is made.
            return value / ValrefenUnitConversionFactors.SquareFeetToSquareMeters;
        }

        /// <summary>
        /// Converts units of Footcandles to units of Lux10.
        /// </summary>
        public static double ToLux10(
            this double value)
        {
            // This multiplies by FootcandlesToLux10, so for the same input ToLux and ToLux10 agree
            // only when FootcandlesToLux10 equals 1 / SquareFeetToSquareMeters.
            return value * ValrefenUnitConversionFactors.FootcandlesToLux10;
        }

        #endregion

        #region ToFootcandles

        /// <summary>
        /// Converts a value from the given units to units
        /// of Footcandles.
        /// </summary>
        public static double ToFootcandles(
            this double value,
            Units units)
        {
            // The counterpart of ToLux: foot-based sources pass through, and meter-based sources
            // are divided by the area factor. Per-hour units are grouped with their plain units.
            switch (units)
            {
                // Foot-based sources come back unchanged, so 10 FootcandleHours returns 10.
                case Units.LumensPerSquareFoot:
                case Units.Footcandles:
                case Units.FootcandleHours:
                case Units.MicroMolesPerSecondPerSquareFoot:
                    return value;

                // Meter-based sources, including the MicroMoles per square meter unit, are divided
                // by SquareMetersToSquareFeet: 100 Lux gives 100 / SquareMetersToSquareFeet.
                case Units.LumensPerSquareMeter:
                case Units.Lux:
                case Units.LuxHours:
                case Units.MicroMolesPerSecondPerSquareMeter:
                    return value.ToFootcandles() ;

                // Rounded units, kilo per-hour units, None and any member without a case throw
                // here.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to footcandles:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts a value from the given units to units
        /// of Footcandles10.
        /// </summary>
        public static double ToFootcandles10(
            this double value,
            Units units)
        {
            // Foot-based sources pass through unchanged. Meter-based sources are scaled by
            // LuxToFootcandles10.
            switch (units)
            {
                // Foot sources return unchanged, so Footcandles to Footcandles10 gives the same
                // number back.
                case Units.LumensPerSquareFoot:
                case Units.Footcandles:
                case Units.FootcandleHours:
                    return value;

                // 10 Lux gives 10 * LuxToFootcandles10, a separate factor from the area factor
                // that ToFootcandles uses.
                case Units.LumensPerSquareMeter:
                case Units.Lux:
                case Units.LuxHours:
                    return value.ToFootcandles10();

                // Footcandles10 itself, both MicroMoles units and the kilo units throw here.
                // ConvertUnits avoids the Footcandles10 case only through its equality check.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to footcandles10:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts units of lux to units of footcandles.
        /// </summary>
        public static double ToFootcandles(
            this double value)
        {
            // 10 gives 10 / SquareMetersToSquareFeet. A round trip through ToLux and then
            // ToFootcandles returns the input, up to rounding, only if SquareFeetToSquareMeters
            // times SquareMetersToSquareFeet is 1.
            return value / ValrefenUnitConversionFactors.SquareMetersToSquareFeet;
        }

        /// <summary>
        /// Converts units of Lux to units of Footcandles10.
        /// </summary>
        public static double ToFootcandles10(
            this double value)
        {
            // 10 gives 10 * LuxToFootcandles10 without a unit check, and no area factor is
            // involved.
            return value * ValrefenUnitConversionFactors.LuxToFootcandles10;
        }

        #endregion

        #region ToIlluminanceHours

        /// <summary>
        /// Converts units of FootcandleHours or LuxHours
        /// to the units specified in the toUnits parameter.
        /// </summary>
        private static double ToIlluminanceHours(
            this double value,
            Units fromUnits,
            Units toUnits)
        {
            // The value changes in at most two stages: an optional system step, then an optional
            // kilo step. Both stages can run in one call.
            var convertedValue = value;

            // Both systems are read once, up front. What UnitsSystem returns for each illuminance
            // unit decides whether the system stage below runs at all.
            var fromUnitsSystem = fromUnits.UnitsSystem() ;
            var toUnitsSystem = toUnits.UnitsSystem() ;

            // No system conversion happens if either side is Noncustomary, or if both sides are
            // already in the same system. In those cases only the kilo stage can change the value.
            if ((fromUnitsSystem != toUnitsSystem)
                && (fromUnitsSystem != UnitsSystem.Noncustomary)
                && (toUnitsSystem != UnitsSystem.Noncustomary))
            {
                // The target's system sets the direction: a Metric target uses the lux helpers,
                // and any other target system uses the footcandle helpers. Either way, the helpers
                // take the value as already being in the source system.
                if (toUnitsSystem == UnitsSystem.Metric)
                {
                    // A target counts as rounded when it equals its own rounded form, and as
                    // unrounded when it equals its own unrounded form. If neither is true, the
                    // pair is rejected.
                    if (toUnits 
                        == toUnits.ToRoundedIlluminanceUnits())
                    {
                        // The parameterless converters treat the value as footcandles or lux. The
                        // per-hour and kilo part of the units is left for the switch below.
                        convertedValue = convertedValue.ToLux10() ;
                    }
                    else if (toUnits 
                        == toUnits.ToUnroundedIlluminanceUnits())
                    {
                        // An unrounded metric target divides by SquareFeetToSquareMeters, so 100
                        // becomes 100 / SquareFeetToSquareMeters before the kilo stage.
                        convertedValue = convertedValue.ToLux() ;
                    }
                    else
                    {
                        // This throws before the kilo stage, so an unmatched target never reaches
                        // the source switch below.
                        throw new InvalidOperationException($"Cannot convert units from {fromUnits.ToString()} to {toUnits.ToString()}.") ;
                    }
                }
                else
                {
                    // As in the metric branch, the rounded form is tested first, so a target equal
                    // to both its rounded and unrounded forms takes the rounded helper.
                    if (toUnits == toUnits.ToRoundedIlluminanceUnits())
                    {
                        // A rounded target multiplies by LuxToFootcandles10, so 100 becomes 100 *
                        // LuxToFootcandles10.
                        convertedValue = convertedValue.ToFootcandles10() ;
                    }
                    else if (toUnits == toUnits.ToUnroundedIlluminanceUnits())
                    {
                        // An unrounded target divides by SquareMetersToSquareFeet, so 100 becomes
                        // 100 / SquareMetersToSquareFeet.
                        convertedValue = convertedValue.ToFootcandles() ;
                    }
                    else
                    {
                        throw new InvalidOperationException($"Cannot convert units from {fromUnits.ToString()} to {toUnits.ToString()}.") ;
                    }
                }
            }

            // Any source that is not a per-hour unit throws here, even after a successful system
            // conversion above.
            switch (fromUnits)
            {
                // This switch treats rounded and unrounded per-hour units alike, and only the
                // system stage above can apply a rounded-unit factor. So when UnitsSystem gives
                // both sides the same system, LuxHours to LuxHours10 returns the value unchanged.
                case Units.FootcandleHours:
                case Units.LuxHours:
                case Units.FootcandleHours10:
                case Units.LuxHours10:
                    switch (toUnits)
                    {
                        // A per-hour to per-hour pair keeps whatever the system stage produced.
                        // For a same-system pair, that is the input.
                        case Units.FootcandleHours:
                        case Units.LuxHours:
                        case Units.FootcandleHours10:
                        case Units.LuxHours10:
                            // No change.
                            break ;
                        
                        // When the system stage also ran, both steps apply in order. For an
                        // unrounded Metric target, v becomes v / SquareFeetToSquareMeters, and
                        // that result is then divided by Kilo.
                        case Units.KiloFootcandleHours:
                        case Units.KiloLuxHours:
                        case Units.KiloFootcandleHours10:
                        case Units.KiloLuxHours10:
                            // Going from per-hour units to kilo per-hour units divides by Kilo.
                            // For example, 5000 LuxHours gives 5000 / Kilo KiloLuxHours.
                            convertedValue = convertedValue 
                                / ValrefenUnitConversionFactors.Kilo ;
                            break;

                        case Units.Unitless:
                        case Units.Fraction:
                        case Units.Percent:
                        case Units.Miles:
                        case Units.Feet:
                        case Units.Inches:
                        case Units.Kilometers:
                        case Units.Meters:
                        case Units.Centimeters:
                        case Units.Millimeters:
                        case Units.Lux:
                        case Units.Lux10:
                        case Units.Footcandles:
                        case Units.Footcandles10:
                        case Units.MicroMolesPerSecondPerSquareFoot:
                        case Units.MicroMolesPerSecondPerSquareMeter:
                        case Units.WattsPerSquareFoot:
                        case Units.WattsPerSquareMeter:
                        case Units.CandelaPerSquareFoot:
                        case Units.CandelaPerSquareMeter:
                        case Units.FramesPerSecond:
                        case Units.Pixels:
                        case Units.Bytes:
                        case Units.Kilobytes:
                        case Units.Megabytes:
                        case Units.Gigabytes:
                        case Units.Terabytes:
                        case Units.Petabytes:
                        case Units.Exabytes:
                        case Units.Zettabytes:
                        case Units.Yottabytes:
                        case Units.Watts:
                        case Units.Candela:
                        case Units.Lumens:
                        case Units.Degrees:
                        case Units.Radians:
                        case Units.Fahrenheit:
                        case Units.Celsius:
                        case Units.Kelvin:
                        case Units.Milliseconds:
                        case Units.Seconds:
                        case Units.Minutes:
                        case Units.Hours:
                        case Units.Days:
                        case Units.Weeks:
                        case Units.Months:
                        case Units.Years:
                        default:
                            throw new InvalidOperationException(
                                $"Cannot convert units from {fromUnits.ToString()} to {toUnits.ToString()}.") ;
                    }
                    // This leaves the outer switch once the inner switch has set convertedValue or
                    // thrown.
                    break;

                // Kilo per-hour sources mirror the block above, with the kilo step reversed.
                case Units.KiloFootcandleHours:
                case Units.KiloLuxHours:
                case Units.KiloFootcandleHours10:
                case Units.KiloLuxHours10:
                    switch (toUnits)
                    {
                        case Units.KiloFootcandleHours:
                        case Units.KiloLuxHours:
                        case Units.KiloFootcandleHours10:
                        case Units.KiloLuxHours10:
                            // No change.
                            break ;
                        
                        // For example, 3 KiloLuxHours to LuxHours gives 3 * Kilo. A cross-system
                        // pair applies the system helper before that multiplication.
                        case Units.FootcandleHours:
                        case Units.LuxHours:
                        case Units.FootcandleHours10:
                        case Units.LuxHours10:
                            // Going from kilo per-hour units to per-hour units multiplies by Kilo,
                            // which is the inverse of the division above.
                            convertedValue = convertedValue 
                                * ValrefenUnitConversionFactors.Kilo ;
                            break;

                        case Units.Unitless:
                        case Units.Fraction:
                        case Units.Percent:
                        case Units.Miles:
                        case Units.Feet:
                        case Units.Inches:
                        case Units.Kilometers:
                        case Units.Meters:
                        case Units.Centimeters:
                        case Units.Millimeters:
                        case Units.Lux:
                        case Units.Lux10:
                        case Units.Footcandles:
                        case Units.Footcandles10:
                        case Units.MicroMolesPerSecondPerSquareFoot:
                        case Units.MicroMolesPerSecondPerSquareMeter:
                        case Units.WattsPerSquareFoot:
                        case Units.WattsPerSquareMeter:
                        case Units.CandelaPerSquareFoot:
                        case Units.CandelaPerSquareMeter:
                        case Units.FramesPerSecond:
                        case Units.Pixels:
                        case Units.Bytes:
                        case Units.Kilobytes:
                        case Units.Megabytes:
                        case Units.Gigabytes:
                        case Units.Terabytes:
                        case Units.Petabytes:
                        case Units.Exabytes:
                        case Units.Zettabytes:
                        case Units.Yottabytes:
                        case Units.Watts:
                        case Units.Candela:
                        case Units.Lumens:
                        case Units.Degrees:
                        case Units.Radians:
                        case Units.Fahrenheit:
                        case Units.Celsius:
                        case Units.Kelvin:
                        case Units.Milliseconds:
                        case Units.Seconds:
                        case Units.Minutes:
                        case Units.Hours:
                        case Units.Days:
                        case Units.Weeks:
                        case Units.Months:
                        case Units.Years:
                        default:
                            throw new InvalidOperationException(
                                $"Cannot convert units from {fromUnits.ToString()} to {toUnits.ToString()}.") ;
                    }
                    break;

                // None is not listed here but never arrives, because ConvertUnits returns for None
                // before it chooses this routine.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        $"Cannot convert units from {fromUnits.ToString()} to {toUnits.ToString()}.") ;
            }

            // The value is returned after both stages. A same-system per-hour pair with matching
            // kilo-ness gives back the input.
            return convertedValue; 
        }

        #endregion

        #region ToWattsPerSquareMeter

        /// <summary>
        /// Converts a value from the given units to units
        /// of WattsPerSquareMeter.
        /// </summary>
        public static double ToWattsPerSquareMeter(
            this double value,
            Units units)
        {
            // Only the two irradiance units are accepted. Other units throw, including illuminance
            // units.
            switch (units)
            {
                // 10 WattsPerSquareFoot gives 10 / SquareFeetToSquareMeters through the
                // parameterless overload.
                case Units.WattsPerSquareFoot:
                    return value.ToWattsPerSquareMeter() ;

                // This passes through unchanged. Only direct callers reach it, because
                // ConvertUnits returns equal units first.
                case Units.WattsPerSquareMeter:
                    return value ;

                // Lux and footcandle units throw here even though they are also per-area
                // quantities, and None and unlisted members throw too.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to WattsPerSquareMeter:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts units of WattsPerSquareFoot to units of 
        /// WattsPerSquareMeter.
        /// </summary>
        public static double ToWattsPerSquareMeter(
            this double value)
        {
            // This divides by SquareFeetToSquareMeters with no unit check: 10 gives 10 /
            // SquareFeetToSquareMeters, the same arithmetic as the parameterless ToLux.
            return value / ValrefenUnitConversionFactors.SquareFeetToSquareMeters;
        }

        #endregion

        #region ToWattsPerSquareFoot

        /// <summary>
        /// Converts a value from the given units to units
        /// of WattsPerSquareFoot.
        /// </summary>
        public static double ToWattsPerSquareFoot(
            this double value,
            Units units)
        {
            // Only WattsPerSquareFoot and WattsPerSquareMeter are accepted; every other member,
            // listed or not, throws.
            switch (units)
            {
                case Units.WattsPerSquareFoot:
                    return value ;

                case Units.WattsPerSquareMeter:
                    // 10 WattsPerSquareMeter gives 10 / SquareMetersToSquareFeet.
                    return value.ToWattsPerSquareFoot() ;

                // Footcandle, lux and candela units are rejected, so this method never converts
                // between illuminance and irradiance.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to WattsPerSquareFoot:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts units of WattsPerSquareMeter to units of 
        /// WattsPerSquareFoot.
        /// </summary>
        public static double ToWattsPerSquareFoot(
            this double value)
        {
            // This divides by SquareMetersToSquareFeet with no unit check, the same arithmetic as
            // the parameterless ToFootcandles.
            return value / ValrefenUnitConversionFactors.SquareMetersToSquareFeet;
        }

        #endregion

        #region ToCandelaPerSquareMeter

        /// <summary>
        /// Converts a value from the given units to units
        /// of CandelaPerSquareMeter.
        /// </summary>
        public static double ToCandelaPerSquareMeter(
            this double value,
            Units units)
        {
            // Only the two luminance units are accepted. Other units throw.
            switch (units)
            {
                case Units.CandelaPerSquareFoot:
                    // 5 CandelaPerSquareFoot gives 5 / SquareFeetToSquareMeters.
                    return value.ToCandelaPerSquareMeter() ;

                case Units.CandelaPerSquareMeter:
                    // This passes through unchanged for direct callers.
                    return value ;

                // Candela without an area throws here, along with the illuminance and irradiance
                // units, None and unlisted members.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to CandelaPerSquareMeter:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts units of CandelaPerSquareFoot to units of 
        /// CandelaPerSquareMeter.
        /// </summary>
        public static double ToCandelaPerSquareMeter(
            this double value)
        {
            // This divides by SquareFeetToSquareMeters without a unit check: 5 gives 5 /
            // SquareFeetToSquareMeters.
            return value / ValrefenUnitConversionFactors.SquareFeetToSquareMeters;
        }

        #endregion

        #region ToCandelaPerSquareFoot

        /// <summary>
        /// Converts a value from the given units to units
        /// of CandelaPerSquareFoot.
        /// </summary>
        public static double ToCandelaPerSquareFoot(
            this double value,
            Units units)
        {
            // Only CandelaPerSquareFoot and CandelaPerSquareMeter are accepted; everything else
            // throws.
            switch (units)
            {
                case Units.CandelaPerSquareFoot:
                    return value ;

                case Units.CandelaPerSquareMeter:
                    // 5 CandelaPerSquareMeter gives 5 / SquareMetersToSquareFeet.
                    return value.ToCandelaPerSquareFoot() ;

                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to CandelaPerSquareFoot:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts units of CandelaPerSquareMeter to units of 
        /// CandelaPerSquareFoot.
        /// </summary>
        public static double ToCandelaPerSquareFoot(
            this double value)
        {
            // This divides by SquareMetersToSquareFeet without a unit check: 5 gives 5 /
            // SquareMetersToSquareFeet.
            return value / ValrefenUnitConversionFactors.SquareMetersToSquareFeet;
        }

        #endregion

        #region ToDegrees

        /// <summary>
        /// Converts a value from the given units to units
        /// of Degrees.
        /// </summary>
        public static double ToDegrees(
            this double value,
            Units units)
        {
            // Only Degrees and Radians are accepted. Celsius and Fahrenheit are temperatures, not
            // angles, and they throw here.
            switch (units)
            {
                case Units.Degrees:
                    // Degrees pass through unchanged for direct callers.
                    return value ;

                case Units.Radians:
                    // 3 Radians gives 3 * RadiansToDegrees.
                    return value.ToDegrees() ;

                // Every non-angle unit throws, and so do None and members without a case.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to degrees:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts units of Radians to units of 
        /// Degrees.
        /// </summary>
        public static double ToDegrees(
            this double value)
        {
            // The input is taken as radians with no check: 2 gives 2 * RadiansToDegrees.
            return value * ValrefenUnitConversionFactors.RadiansToDegrees;
        }

        #endregion

        #region ToRadians

        /// <summary>
        /// Converts a value from the given units to units
        /// of Radians.
        /// </summary>
        public static double ToRadians(
            this double value,
            Units units)
        {
            // Only Degrees and Radians are accepted. Celsius and Fahrenheit throw, as they do in
            // ToDegrees.
            switch (units)
            {
                case Units.Degrees:
                    // 90 Degrees gives 90 * DegreesToRadians.
                    return value.ToRadians() ;

                case Units.Radians:
                    return value ;

                // Non-angle units, None and unlisted members throw.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Fahrenheit:
                case Units.Celsius:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to radians:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts units of Degrees to units of 
        /// Radians.
        /// </summary>
        public static double ToRadians(
            this double value)
        {
            // The input is taken as degrees with no check: 180 gives 180 * DegreesToRadians.
            return value * ValrefenUnitConversionFactors.DegreesToRadians;
        }

        #endregion

        #region ToCelsius

        /// <summary>
        /// Converts a value from the given units to units
        /// of Degrees Celsius.
        /// </summary>
        public static double ToCelsius(
            this double value,
            Units units)
        {
            // Only Celsius and Fahrenheit are accepted. Kelvin is listed here and throws.
            switch (units)
            {
                case Units.Celsius:
                    // Celsius passes through unchanged for direct callers.
                    return value ;

                case Units.Fahrenheit:
                    // 212 Fahrenheit gives (212 - 32) * 5 / 9 = 100.
                    return value.ToCelsius() ;

                // Non-temperature units throw, and so do None and unlisted members. Degrees throws
                // too, because here it is an angle.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to Celsius:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts units of Degrees Fahrenheit to units of 
        /// Degrees Celsius.
        /// </summary>
        public static double ToCelsius(
            this double value)
        {
            // The subtraction happens before the multiplication, so the formula is not a pure
            // scale factor. The same applies to any sequence or grid converted with these units.
            return (value - 32.0)
                    * 5.0 / 9.0;
        }

        #endregion

        #region ToFahrenheit

        /// <summary>
        /// Converts a value from the given units to units
        /// of Degrees Fahrenheit.
        /// </summary>
        public static double ToFahrenheit(
            this double value,
            Units units)
        {
            // Only Celsius and Fahrenheit are accepted. Kelvin throws, as it does in ToCelsius.
            switch (units)
            {
                case Units.Celsius:
                    // 100 Celsius gives 100 * 9 / 5 + 32 = 212.
                    return value.ToFahrenheit() ;

                case Units.Fahrenheit:
                    // Fahrenheit passes through unchanged for direct callers.
                    return value ;

                // Non-temperature units, Kelvin, None and unlisted members throw.
                case Units.Unitless:
                case Units.Fraction:
                case Units.Percent:
                case Units.Miles:
                case Units.Feet:
                case Units.Inches:
                case Units.Kilometers:
                case Units.Meters:
                case Units.Centimeters:
                case Units.Millimeters:
                case Units.Lux:
                case Units.Lux10:
                case Units.KiloLuxHours:
                case Units.LuxHours:
                case Units.LuxHours10:
                case Units.KiloLuxHours10:
                case Units.Footcandles:
                case Units.Footcandles10:
                case Units.KiloFootcandleHours:
                case Units.FootcandleHours:
                case Units.FootcandleHours10:
                case Units.KiloFootcandleHours10:
                case Units.MicroMolesPerSecondPerSquareFoot:
                case Units.MicroMolesPerSecondPerSquareMeter:
                case Units.WattsPerSquareFoot:
                case Units.WattsPerSquareMeter:
                case Units.CandelaPerSquareFoot:
                case Units.CandelaPerSquareMeter:
                case Units.FramesPerSecond:
                case Units.Pixels:
                case Units.Bytes:
                case Units.Kilobytes:
                case Units.Megabytes:
                case Units.Gigabytes:
                case Units.Terabytes:
                case Units.Petabytes:
                case Units.Exabytes:
                case Units.Zettabytes:
                case Units.Yottabytes:
                case Units.Watts:
                case Units.Candela:
                case Units.Lumens:
                case Units.Degrees:
                case Units.Radians:
                case Units.Kelvin:
                case Units.Milliseconds:
                case Units.Seconds:
                case Units.Minutes:
                case Units.Hours:
                case Units.Days:
                case Units.Weeks:
                case Units.Months:
                case Units.Years:
                default:
                    throw new InvalidOperationException(
                        "Cannot convert units to Fahrenheit:  " 
                        + units.ToString()) ;
            }
        }

        /// <summary>
        /// Converts units of Degrees Celsius to units of 
        /// Degrees Fahrenheit.
        /// </summary>
        public static double ToFahrenheit(
            this double value)
        {
            // The multiplication and division run before 32 is added, so 0 gives 32, and -40 gives
            // -40 * 9 / 5 + 32 = -40. ToCelsius reverses this, so 212 passed back through
            // ToCelsius gives 100.
            return value * 9.0 / 5.0 + 32.0;
        }

        #endregion
    }    
}
