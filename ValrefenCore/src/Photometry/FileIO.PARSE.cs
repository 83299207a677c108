/*
 * Turns IES LM-63 text and TM-33 XML into PhotometricData and wraps the result, the raw text and
 * the error list in a PhotometricFile, passing the data on only when no error was recorded. The
 * LM-63 path finds the TILT line, keeps the lines above it as keywords and flattens the rest into
 * one token queue, which TokenReader consumes in the fixed LM-63 header order. The TM-33 path
 * strips namespaces, deserializes, and regrids the first emitter's scattered intensity points into
 * a table with one row per horizontal angle. Both paths end in the shared Validate, so the same
 * angle and candela rules apply to either format.
 */
using System.Collections.Immutable;
using System.Globalization;
using System.IO;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;
using TM33 = Valrefen.Core.IESTM33;

namespace Valrefen.Core.Photometry;

public partial class PhotometricData {
    /// <summary>
    /// Reads IES LM-63 files. The first problem found ends the read; it is reported in the
    /// file's ParseErrors with the texts of <see cref="FileParseErrors"/>, and Data stays null.
    /// </summary>
    public static class FileParserIes {
        public static PhotometricFile Parse( string filePath ) {
            // File.ReadAllText failures are not caught, so they reach the caller rather than
            // ParseErrors.
            return Parse( filePath, Path.GetFileName( filePath ), File.ReadAllText( filePath ) );
        }

        public static PhotometricFile Parse( string? filePath, string fileName, string fileData ) {
            var errors = new List<string>();
            // A null text becomes "", which has no TILT line and so fails with error 23.
            var data   = Read( fileName, fileData ?? "", errors );
            return new PhotometricFile( filePath, fileName, fileData, errors, errors.Count == 0 ? data : null );
        }

        private static PhotometricData? Read( string fileName, string text, List<string> errors ) {
            // "\r\n" is listed first so a CRLF pair counts as one line break, not two.
            var lines     = text.Split( ["\r\n", "\n", "\r"], StringSplitOptions.None );
            var tiltIndex = Array.FindIndex( lines, l => l.TrimStart().StartsWith( "TILT", StringComparison.OrdinalIgnoreCase ) );
            if ( tiltIndex < 0 ) {
                // The message is error 23 plus the last non-blank line and a closing ")"; with no
                // such line, nothing goes between them.
                errors.Add( FileParseErrors.AgiPhotoErr23 + lines.LastOrDefault( l => l.Trim().Length > 0 ) + ")" );
                return null;
            }

            // Takes the text after the first '='; with no '=' IndexOf gives -1, so the whole line
            // is taken, and "TILT NONE" fails the check below.
            var tilt = lines[tiltIndex].Substring( lines[tiltIndex].IndexOf( '=' ) + 1 ).Trim().ToUpperInvariant();
            // Any other value, such as a file name, is rejected.
            if ( tilt != "NONE" && tilt != "INCLUDE" ) {
                errors.Add( FileParseErrors.AgiPhotoErr2 );
                return null;
            }

            // Line structure is dropped here: values may wrap across lines freely, and commas
            // count as separators like spaces and tabs.
            var tokens = new Queue<string>( lines.Skip( tiltIndex + 1 )
                .SelectMany( l => l.Split( [' ', '\t', ','], StringSplitOptions.RemoveEmptyEntries ) ) );
            // The reader adds to the same error list, so the checks below see any failure it
            // records.
            var reader = new TokenReader( tokens, errors );

            // Tilt data is skipped: lamp-to-luminaire geometry, the count, then angles and factors.
            if ( tilt == "INCLUDE" ) {
                reader.Number();
                // The tilt count is followed by that many angles and then that many factors, hence
                // 2 * tiltCount reads; a count of zero or less skips them.
                var tiltCount = reader.Integer( FileParseErrors.AgiPhotoErr28 );
                for ( int i = 0; i < 2 * tiltCount && errors.Count == 0; i++ ) { reader.Number(); }
            }

            var lampCount       = reader.Integer( FileParseErrors.AgiPhotoErr27 );
            var lampLumens      = reader.Number();
            var multiplier      = reader.Number();
            var verticalCount   = reader.Integer( FileParseErrors.AgiPhotoErr28 );
            var horizontalCount = reader.Integer( FileParseErrors.AgiPhotoErr28 );
            var type            = reader.Integer( FileParseErrors.AgiPhotoErr29 );
            var units           = reader.Integer( FileParseErrors.AgiPhotoErr30 );
            var width           = reader.Number();
            var length          = reader.Number();
            var height          = reader.Number();
            var ballastFactor   = reader.Number();
            // The value here is read only to keep the token order and is then discarded.
            reader.Number();
            var inputWatts      = reader.Number();
            // A missing or non-numeric token stops the read before any range check.
            if ( errors.Count > 0 ) { return null; }

            // Checks run in this order and only the first failure is reported; a lampLumens of -1
            // passes. For example, with lampCount 0 and multiplier 0, only error 3 appears.
            var headerError =
                lampCount <= 0 ? FileParseErrors.AgiPhotoErr3 :
                lampLumens <= 0 && lampLumens != -1 ? FileParseErrors.AgiPhotoErr4 :
                multiplier <= 0 ? FileParseErrors.AgiPhotoErr5 :
                type != (int)PhotometricType.TypeC && type != (int)PhotometricType.TypeB ? FileParseErrors.AgiPhotoErr6 :
                ballastFactor <= 0 ? FileParseErrors.AgiPhotoErr7 :
                verticalCount <= 0 ? FileParseErrors.AgiPhotoErr39 :
                horizontalCount <= 0 ? FileParseErrors.AgiPhotoErr40 : null;
            if ( headerError != null ) {
                errors.Add( headerError );
                return null;
            }

            var verticalAngles   = reader.Numbers( verticalCount, FileParseErrors.AgiPhotoErr8 );
            var horizontalAngles = reader.Numbers( horizontalCount, FileParseErrors.AgiPhotoErr14 );
            // ToList forces every row to be read now, before the error check; the Select alone
            // would defer the reads. This gives horizontalCount rows of verticalCount values each.
            var candela          = Enumerable.Range( 0, horizontalCount ).Select( _ => reader.Numbers( verticalCount, FileParseErrors.AgiPhotoErr20 ) ).ToList();
            if ( errors.Count > 0 ) { return null; }

            var photometricType = (PhotometricType)type;
            // The checks above ensure both counts are positive, so Validate gets non-empty angle
            // lists.
            Validate( photometricType, verticalAngles, horizontalAngles, candela, errors );
            if ( errors.Count > 0 ) { return null; }

            // Any units code other than the Meters value is read as feet.
            var unitsType = units == (int)UnitsType.Meters ? UnitsType.Meters : UnitsType.Feet;
            // Sizes are kept in feet: metres are scaled by this factor, and the signs are kept.
            // Length, width and height map to X, Y and Z.
            var toFeet    = unitsType == UnitsType.Meters ? ValrefenUnitConversion.ConvertUnits( 1, Units.Meters, Units.Feet ) : 1;
            return new PhotometricData(
                fileName, lines.Take( tiltIndex ), lampCount, lampLumens, photometricType, unitsType,
                new Vector3( length * toFeet, width * toFeet, height * toFeet ), ballastFactor, inputWatts,
                verticalAngles, horizontalAngles, candela.Select( row => row.Select( q => q * multiplier ) ) );
        }

        /// <summary>
        /// Once the error list is non-empty, every read returns null without consuming a token or
        /// adding an error, so a parse records at most one reader error.
        /// </summary>
        private sealed class TokenReader( Queue<string> tokens, List<string> errors ) {
            /// <summary>
            /// The last token taken, quoted in the generic end-of-data message to show where
            /// reading stopped.
            /// </summary>
            private string _Last = "";

            /// <summary>
            /// A missing or unparsable value gives 0; the failure is already in the error list.
            /// </summary>
            public double Number() => Read( null ) ?? 0;

            public int Integer( string notIntegerError ) {
                var value = Read( null );
                // A value such as 2.5 records the given error but is still truncated to 2 by the
                // cast; the recorded error makes the parse fail anyway.
                if ( value is double v && v != Math.Floor( v ) && errors.Count == 0 ) { errors.Add( notIntegerError ); }
                return (int)( value ?? 0 );
            }

            public double[] Numbers( int count, string endOfFileError ) {
                var values = new double[count];
                // After an error the loop stops, and the remaining slots stay 0.
                for ( int i = 0; i < count && errors.Count == 0; i++ ) {
                    values[i] = Read( endOfFileError ) ?? 0;
                }
                return values;
            }

            private double? Read( string? endOfFileError ) {
                if ( errors.Count > 0 ) { return null; }
                if ( tokens.Count == 0 ) {
                    // The + binds tighter than ??, so a specific end-of-data error is used as it
                    // stands, and only the generic one gets the last token and ")".
                    errors.Add( endOfFileError ?? FileParseErrors.AgiPhotoErr23 + _Last + ")" );
                    return null;
                }
                _Last = tokens.Dequeue();
                // Parsing uses the invariant culture with exponents allowed, so "1.5e3" reads as
                // 1500.
                if ( !double.TryParse( _Last, NumberStyles.Float, CultureInfo.InvariantCulture, out var value ) ) {
                    errors.Add( FileParseErrors.AgiPhotoErr26 + _Last + ")" );
                    return null;
                }
                return value;
            }
        }
    }

    /// <summary>
    /// Reads IES TM-33 XML documents into <see cref="TM33.IESTM33"/>, whatever XML namespace the
    /// document uses, and takes the luminous intensity data of its first emitter.
    /// </summary>
    public static class FileParserTM33 {
        public static PhotometricFile Parse( string filePath ) {
            // As for LM-63, file read errors are not caught here.
            return Parse( filePath, Path.GetFileName( filePath ), File.ReadAllText( filePath ) );
        }

        public static PhotometricFile Parse( string? filePath, string fileName, string fileData ) {
            var errors = new List<string>();
            PhotometricData? data = null;
            try {
                var document = XDocument.Parse( fileData );
                // The snapshot keeps the walk off the tree while elements are renamed.
                foreach ( var element in document.Descendants().ToList() ) {
                    element.Name = element.Name.LocalName;
                    element.Attributes().Where( a => a.IsNamespaceDeclaration ).Remove();
                }
                // A document whose shape does not match the TM-33 types makes Deserialize throw
                // InvalidOperationException, which is caught below.
                var tm33 = (TM33.IESTM33)new XmlSerializer( typeof( TM33.IESTM33 ) ).Deserialize( document.CreateReader() );
                data = Convert( fileName, tm33, errors );
            }
            catch ( Exception e ) when ( e is XmlException || e is InvalidOperationException ) {
                // GetBaseException gives the innermost message, which usually names the failing
                // element rather than a generic wrapper message.
                errors.Add( e.GetBaseException().Message );
            }
            return new PhotometricFile( filePath, fileName, fileData, errors, errors.Count == 0 ? data : null );
        }

        private static PhotometricData? Convert( string fileName, TM33.IESTM33 tm33, List<string> errors ) {
            // Only the first emitter is used; any others are ignored.
            var emitter   = tm33.Emitter?.FirstOrDefault();
            var intensity = emitter?.LuminousData?.LuminousIntensity;
            if ( intensity?.IntensityData is not { Count: > 0 } points ) {
                errors.Add( FileParseErrors.AgiPhotoErr20 );
                return null;
            }

            // The type is Type B when the gonioradiometer type contains a "B" in any case;
            // otherwise, including when it is missing, the type is Type C.
            var type = tm33.Equipment?.Gonioradiometer?.Type?.ToUpperInvariant().Contains( "B" ) == true ? PhotometricType.TypeB : PhotometricType.TypeC;
            var horizontalAngles = points.Select( p => p.HorizontalAngle ).Distinct().OrderBy( q => q ).ToList();
            var verticalAngles   = points.Select( p => p.VerticalAngle ).Distinct().OrderBy( q => q ).ToList();
            // Where the same angle pair appears twice, the first intensity wins.
            var lookup     = points.GroupBy( p => ( p.HorizontalAngle, p.VerticalAngle ) ).ToDictionary( g => g.Key, g => g.First().Intensity );
            var multiplier = (double)( intensity.Multiplier ?? 1 );
            // Grid points with no measurement get 0. For example, points at (0,0), (0,90) and
            // (90,0) give a 2×2 table with 0 at (90,90). The multiplier is applied to every value.
            var candela    = horizontalAngles.Select( h => verticalAngles.Select( v => ( lookup.TryGetValue( ( h, v ), out var value ) ? value : 0 ) * multiplier ).ToList() ).ToList();
            Validate( type, verticalAngles, horizontalAngles, candela, errors );
            if ( errors.Count > 0 ) { return null; }

            var header = tm33.Header;
            // Pairs whose values are null or empty are dropped; the report date is written as
            // yyyy-MM-dd.
            var keywords = new (string Keyword, object? Value)[] {
                ( "[TEST]", header?.ReportNumber ), ( "[TESTLAB]", header?.Laboratory ), ( "[ISSUEDATE]", header?.ReportDate.ToString( "yyyy-MM-dd", CultureInfo.InvariantCulture ) ),
                ( "[MANUFAC]", header?.Manufacturer ), ( "[LUMCAT]", header?.CatalogNumber ), ( "[LUMINAIRE]", header?.Description ),
                ( "[LAMPCAT]", emitter!.CatalogNumber ), ( "[LAMP]", emitter.Description ),
            }.Where( k => !string.IsNullOrEmpty( k.Value?.ToString() ) ).Select( k => $"{k.Keyword} {k.Value}" );

            var lampCount  = emitter.Quantity ?? 1;
            // -1 marks absolute photometry; it is also used when no rated lumens are given.
            var lampLumens = intensity.AbsolutePhotometry || emitter.RatedLumens is null ? -1 : (double)emitter.RatedLumens.Value;
            var dimensions = tm33.Luminaire?.Dimensions;
            var toFeet     = ValrefenUnitConversion.ConvertUnits( 1, Units.Meters, Units.Feet );
            // Without dimensions the size is zero, which PhotometricData reads as a point source.
            var size       = dimensions is null ? Vector3.Origin : new Vector3( dimensions.Length * toFeet, dimensions.Width * toFeet, dimensions.Height * toFeet );
            return new PhotometricData(
                fileName, keywords.Prepend( "IESNA:LM-63-2002" ), lampCount, lampLumens, type, UnitsType.Meters, size,
                (double)( emitter.BallastFactor ?? 1 ), (double)emitter.InputWattage, verticalAngles, horizontalAngles, candela );
        }
    }

    /// <summary>
    /// The angle and candela rules shared by both formats; the first rule broken is reported.
    /// </summary>
    private static void Validate( PhotometricType type, IReadOnlyList<double> vertical, IReadOnlyList<double> horizontal, IReadOnlyList<IReadOnlyList<double>> candela, List<string> errors ) {
        // Requires strictly increasing angles, so a repeated angle fails; a single angle passes.
        bool Ascending( IReadOnlyList<double> angles ) => angles.Zip( angles.Skip( 1 ), ( a, b ) => a < b ).All( q => q );
        // Indexing the first and last elements needs non-empty lists, which both callers ensure.
        double firstV = vertical[0], lastV = vertical[vertical.Count - 1], firstH = horizontal[0], lastH = horizontal[horizontal.Count - 1];
        var typeC = type == PhotometricType.TypeC;
        // Example of a Type C rule: horizontal angles from 0 to 270 fail with error 18, because
        // after a start of 0 the end must be 0, 90, 180 or 360. A table that is all zeros fails
        // only after the negative-value check.
        var error =
            !Ascending( vertical ) ? FileParseErrors.AgiPhotoErr9 :
            typeC && firstV != 0 && firstV != 90 ? FileParseErrors.AgiPhotoErr10 :
            typeC && lastV != 90 && lastV != 180 ? FileParseErrors.AgiPhotoErr11 :
            !typeC && firstV != 0 && firstV != -90 ? FileParseErrors.AgiPhotoErr12 :
            !typeC && lastV != 90 ? FileParseErrors.AgiPhotoErr13 :
            !Ascending( horizontal ) ? FileParseErrors.AgiPhotoErr15 :
            typeC && firstH != 0 && firstH != 90 ? FileParseErrors.AgiPhotoErr16 :
            typeC && firstH == 90 && lastH != 270 ? FileParseErrors.AgiPhotoErr17 :
            typeC && firstH == 0 && lastH != 0 && lastH != 90 && lastH != 180 && lastH != 360 ? FileParseErrors.AgiPhotoErr18 :
            !typeC && firstH != 0 && firstH != -90 ? FileParseErrors.AgiPhotoErr25 :
            !typeC && lastH != 90 ? FileParseErrors.AgiPhotoErr38 :
            candela.Any( row => row.Any( q => q < 0 ) ) ? FileParseErrors.AgiPhotoErr21 :
            candela.All( row => row.All( q => q == 0 ) ) ? FileParseErrors.AgiPhotoErr32 : null;
        if ( error != null ) { errors.Add( error ); }
    }
}
