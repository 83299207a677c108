/*
 * Builds the text of an IES-style photometric file in a string from values passed as separate
 * arguments. The short overload forwards to the full one with no custom keyword. The full one may
 * first convert the luminous dimensions, then appends, in fixed order, the keyword lines,
 * TILT=NONE, two tab-separated header lines, the vertical and horizontal angle lines, and one line
 * per intensity row.
 */
using System.Collections.Immutable;
using System.Text;

namespace Valrefen.Core.Photometry;

public class FileBuilderIes {
    /// <summary>
    /// Same as the full overload with customKeyword null, so at most one keyword line comes before
    /// TILT=NONE.
    /// </summary>
    public static string BuildIesFile(
        string keywords, int lampCount, double lampLumens, double intensityMultiplier,
        double luminousLength, double luminousWidth, double luminousHeight,
        PhotometricType photometricType, UnitsType photometricUnits, double ballastFactor,
        double inputWatts, ImmutableArray<double> verticalAngles, ImmutableArray<double> horizontalAngles, 
        ImmutableArray<ImmutableArray<double>> intensityValues, double intensityValuesMultiplier
    ) {
        return BuildIesFile(
            keywords,
            null,
            lampCount,
            lampLumens,
            intensityMultiplier,
            luminousLength,
            luminousWidth,
            luminousHeight,
            photometricType,
            photometricUnits,
            ballastFactor,
            inputWatts,
            verticalAngles,
            horizontalAngles,
            intensityValues,
            intensityValuesMultiplier
        );
    }

    public static string BuildIesFile(
        string keywords, string customKeyword, int lampCount, double lampLumens, double intensityMultiplier, 
        double luminousLength, double luminousWidth,double luminousHeight, 
        PhotometricType photometricType, UnitsType photometricUnits, double ballastFactor, double inputWatts, 
        ImmutableArray<double> verticalAngles, ImmutableArray<double> horizontalAngles, 
        ImmutableArray<ImmutableArray<double>> intensityValues, double intensityValuesMultiplier
    ) {
        // For Meters, length, width and height go through ConvertUnits with Feet as source and
        // Meters as target before they are written, so the incoming dimensions are treated as
        // feet; other units leave them unchanged.
        if ( photometricUnits == UnitsType.Meters ) {
            luminousLength = ValrefenUnitConversion.ConvertUnits( luminousLength, Units.Feet, Units.Meters );
            luminousWidth  = ValrefenUnitConversion.ConvertUnits( luminousWidth, Units.Feet, Units.Meters );
            luminousHeight = ValrefenUnitConversion.ConvertUnits( luminousHeight, Units.Feet, Units.Meters );
        }

        StringBuilder iesText = new();

        // A null or empty keywords or customKeyword adds no line, so the text can start directly
        // with TILT=NONE.
        if ( !string.IsNullOrEmpty( keywords ) ) {
            iesText.AppendLine( keywords );
        }

        if ( !string.IsNullOrEmpty( customKeyword ) ) {
            iesText.AppendLine( customKeyword );
        }

        iesText.AppendLine( "TILT=NONE" );

        // Field order: lamps, lumens, intensity multiplier, vertical count, horizontal count, type
        // and units as their enum integers, then width before length, then height.
        iesText.AppendLine( string.Join( "\t", [
            lampCount.ToInvariantString()                       , lampLumens.ToInvariantString(), 
            intensityMultiplier.ToInvariantString()             , verticalAngles.Count().ToInvariantString(), 
            horizontalAngles.Count().ToInvariantString()        , ( (int)photometricType ).ToInvariantString(), 
            ( (int)photometricUnits ).ToInvariantString()       , luminousWidth.ToInvariantString(), 
            luminousLength.ToInvariantString()                  , luminousHeight.ToInvariantString()
        ] ) );

        iesText.AppendLine( string.Join( "\t", [
            ballastFactor.ToInvariantString(), 
            ( 1 ).ToInvariantString()        , 
            inputWatts.ToInvariantString()
        ] ) );

        iesText.AppendLine( string.Join( "\t", verticalAngles.Select( x => x.ToInvariantString() ) ) );
        iesText.AppendLine( string.Join( "\t", horizontalAngles.Select( x => x.ToInvariantString() ) ) );

        // Each inner array becomes one line with every value scaled by intensityValuesMultiplier;
        // for example, 250 with multiplier 2 is written as 500. The number of lines comes from
        // intensityValues, not from the angle counts in the header.
        foreach ( var vertical in intensityValues ) {
            iesText.AppendLine( string.Join( "\t", vertical.Select( x => ( x * intensityValuesMultiplier ).ToInvariantString() ) ) );
        }

        // AppendLine uses Environment.NewLine, so line endings follow the host platform, and the
        // text ends with a newline.
        return iesText.ToString();
    }
}
