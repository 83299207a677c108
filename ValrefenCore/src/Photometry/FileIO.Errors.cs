/*
 * Holds the messages for photometric file parse errors and converts between error numbers and
 * those messages. The Errors enum gives each member the number in its name, starting at 1.
 * GetErrorText maps a member to its message, or to null. ParseErrorNumbers reads a '|'-separated
 * list of numbers into Errors members and uses GetErrorText to drop numbers that have no message.
 */
namespace Valrefen.Core.Photometry;

public static class FileParseErrors {
	/// <summary>
	/// Each constant is the message for the Errors member of the same name, and there is no
	/// AgiPhotoErr24 text. AgiPhotoErr23 and AgiPhotoErr26 end in an unclosed "(Last value read:"
	/// or "(Last line read:" followed by two spaces, so they read as a prefix for a value placed
	/// after them.
	/// </summary>
	public const string
		AgiPhotoErr1  = "File contains exponential data which is not allowed (for example: 3.14E-02). You will have to manually edit this file and replace all exponential numbers with real numbers (for example: 3.14E-02 = 0.0314).",
		AgiPhotoErr2  = "References an external tilt file (not allowed).",
		AgiPhotoErr3  = "Number of lamps must be > 0.",
		AgiPhotoErr4  = "Lumens must be > 0 or = -1 (absolute photometry).",
		AgiPhotoErr5  = "Multiplier must be > 0.",
		AgiPhotoErr6  = "Photometric type must be type C or type B.",
		AgiPhotoErr7  = "Ballast must be > 0.",
		AgiPhotoErr8  = "End of file reading vertical angles.",
		AgiPhotoErr9  = "Vertical angles are not in ascending order.",
		AgiPhotoErr10 = "First vertical must be 0 or 90.",
		AgiPhotoErr11 = "Last vertical angle must be 90 or 180.",
		AgiPhotoErr12 = "First vertical angle must be 0 or -90.",
		AgiPhotoErr13 = "Last vertical angle must be 90.",
		AgiPhotoErr14 = "End of file reading horizontal angles.",
		AgiPhotoErr15 = "Horizontal angles are not in ascending order.",
		AgiPhotoErr16 = "First horizontal angle must be 0 or 90.",
		AgiPhotoErr17 = "Last horizontal must be 270 when first horizontal angles = 90.",
		AgiPhotoErr18 = "Last horizontal angle must be 0, 90, 180, or 360 when first horizontal angle = 0.",
		AgiPhotoErr19 = "Last horizontal angle must be 0 or -90.",
		AgiPhotoErr20 = "End of file reading candela values.",
		AgiPhotoErr21 = "File contains one or more negative candela values.",
		AgiPhotoErr22 = "Nadir candela values are not equal.",
		AgiPhotoErr23 = "Premature end of file. Check file format, data may not be delimited properly (Last value read:  ",
		AgiPhotoErr25 = "First horizontal angle must be 0 or -90.",
		AgiPhotoErr26 = "File not delimted properly (Last line read:  ",
		AgiPhotoErr27 = "Number of Lamps must be an integer.",
		AgiPhotoErr28 = "Number of Angles must be an integer.",
		AgiPhotoErr29 = "Photometric Type must be an integer.",
		AgiPhotoErr30 = "Units Type must be an integer.",
		AgiPhotoErr31 = "File does not contain proper delimiter (carriage return + line feed). Opening and saving the file using Photometric Toolbox may correct the problem.",
		AgiPhotoErr32 = "All candela values are = 0 (i.e. This luminaire produces no light!).",
		AgiPhotoErr33 = "Not CIBSE (TM14/1) format.",
		AgiPhotoErr34 = "First vertical angle must be >= -90.",
		AgiPhotoErr35 = "Last vertical angle must be <= 90.",
		AgiPhotoErr36 = "First horizontal angle must be 0, 90, or 270.",
		AgiPhotoErr37 = "First horizontal angle must be >= -90.",
		AgiPhotoErr38 = "Last horizontal angle must be <= 90.",
		AgiPhotoErr39 = "Number of vertical angles must be > 0.",
		AgiPhotoErr40 = "Number of horizontal angles must be > 0.";

	/// <summary>
	/// Only the first member is set explicitly and the rest count up from it, so AgiPhotoErrN has
	/// the value N for 1 through 40, AgiPhotoErr24 included.
	/// </summary>
	public enum Errors {
		AgiPhotoErr1 = 1, AgiPhotoErr2, AgiPhotoErr3, AgiPhotoErr4, AgiPhotoErr5, AgiPhotoErr6, AgiPhotoErr7, AgiPhotoErr8,
		AgiPhotoErr9, AgiPhotoErr10, AgiPhotoErr11, AgiPhotoErr12, AgiPhotoErr13, AgiPhotoErr14, AgiPhotoErr15, AgiPhotoErr16,
		AgiPhotoErr17, AgiPhotoErr18, AgiPhotoErr19, AgiPhotoErr20, AgiPhotoErr21, AgiPhotoErr22, AgiPhotoErr23, AgiPhotoErr24,
		AgiPhotoErr25, AgiPhotoErr26, AgiPhotoErr27, AgiPhotoErr28, AgiPhotoErr29, AgiPhotoErr30, AgiPhotoErr31, AgiPhotoErr32,
		AgiPhotoErr33, AgiPhotoErr34, AgiPhotoErr35, AgiPhotoErr36, AgiPhotoErr37, AgiPhotoErr38, AgiPhotoErr39, AgiPhotoErr40
	}

	/// <summary>
	/// Returns null for AgiPhotoErr24 and for any value outside 1 through 40, such as 0 or 41 cast
	/// to Errors, because the switch has no message for them.
	/// </summary>
	public static string? GetErrorText( Errors errorNum ) {
		return errorNum switch {
			Errors.AgiPhotoErr1  => AgiPhotoErr1,
			Errors.AgiPhotoErr2  => AgiPhotoErr2,
			Errors.AgiPhotoErr3  => AgiPhotoErr3,
			Errors.AgiPhotoErr4  => AgiPhotoErr4,
			Errors.AgiPhotoErr5  => AgiPhotoErr5,
			Errors.AgiPhotoErr6  => AgiPhotoErr6,
			Errors.AgiPhotoErr7  => AgiPhotoErr7,
			Errors.AgiPhotoErr8  => AgiPhotoErr8,
			Errors.AgiPhotoErr9  => AgiPhotoErr9,
			Errors.AgiPhotoErr10 => AgiPhotoErr10,
			Errors.AgiPhotoErr11 => AgiPhotoErr11,
			Errors.AgiPhotoErr12 => AgiPhotoErr12,
			Errors.AgiPhotoErr13 => AgiPhotoErr13,
			Errors.AgiPhotoErr14 => AgiPhotoErr14,
			Errors.AgiPhotoErr15 => AgiPhotoErr15,
			Errors.AgiPhotoErr16 => AgiPhotoErr16,
			Errors.AgiPhotoErr17 => AgiPhotoErr17,
			Errors.AgiPhotoErr18 => AgiPhotoErr18,
			Errors.AgiPhotoErr19 => AgiPhotoErr19,
			Errors.AgiPhotoErr20 => AgiPhotoErr20,
			Errors.AgiPhotoErr21 => AgiPhotoErr21,
			Errors.AgiPhotoErr22 => AgiPhotoErr22,
			Errors.AgiPhotoErr23 => AgiPhotoErr23,
			Errors.AgiPhotoErr24 => null,
			Errors.AgiPhotoErr25 => AgiPhotoErr25,
			Errors.AgiPhotoErr26 => AgiPhotoErr26,
			Errors.AgiPhotoErr27 => AgiPhotoErr27,
			Errors.AgiPhotoErr28 => AgiPhotoErr28,
			Errors.AgiPhotoErr29 => AgiPhotoErr29,
			Errors.AgiPhotoErr30 => AgiPhotoErr30,
			Errors.AgiPhotoErr31 => AgiPhotoErr31,
			Errors.AgiPhotoErr32 => AgiPhotoErr32,
			Errors.AgiPhotoErr33 => AgiPhotoErr33,
			Errors.AgiPhotoErr34 => AgiPhotoErr34,
			Errors.AgiPhotoErr35 => AgiPhotoErr35,
			Errors.AgiPhotoErr36 => AgiPhotoErr36,
			Errors.AgiPhotoErr37 => AgiPhotoErr37,
			Errors.AgiPhotoErr38 => AgiPhotoErr38,
			Errors.AgiPhotoErr39 => AgiPhotoErr39,
			Errors.AgiPhotoErr40 => AgiPhotoErr40,
			_ => null
		};
	}

	/// <summary>
	/// A null input returns null. An empty or all-space string returns an empty list, because
	/// splitting it yields only one empty piece.
	/// </summary>
	public static List<Errors>? ParseErrorNumbers( string? errors ) {
		if ( errors == null ) { return null; }
		// Spaces are removed before splitting, so "3 | 2 1" becomes "3|21": spaces between
		// separators vanish, and spaces inside a number join its digits.
		errors = errors.Replace( " ", "" );
		var    errorsArray   = errors.Split( '|' ).ToList();
		List<Errors> returnList = [];
		foreach ( var item in errorsArray ) {
			// Casting an int to Errors accepts any value, so the GetErrorText check is what drops
			// 24 and numbers outside 1 through 40. A piece that is not an integer makes
			// Convert.ToInt32 throw a FormatException, and one too large for int throws an
			// OverflowException.
			if ( !string.IsNullOrEmpty( item ) && GetErrorText(  (Errors)Convert.ToInt32( item ) ) != null ) {
				// Duplicates are kept in input order; for example, "3|21||99|3" gives
				// AgiPhotoErr3, AgiPhotoErr21, AgiPhotoErr3, skipping the empty piece and 99.
				returnList.Add( (Errors)Convert.ToInt32( item ) );
			}
		}
		return returnList;
	}
}
