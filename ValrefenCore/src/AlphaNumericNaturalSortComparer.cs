/*
 * Orders strings naturally by splitting each into runs of letters, digits, whitespace or other
 * characters and comparing the runs pair by pair, so "file9" sorts before "file10". Digit runs
 * compare by numeric value and other runs ordinally, and the first unequal pair decides.
 */
namespace Valrefen.Core;

using System;
using System.Collections.Generic;
using System.Numerics;
using System.Text;

public class AlphaNumericNaturalSortComparer : IComparer<string>
{
	public int Compare(string string1, string string2)
	{
		// A null on either side counts as equal, so null gets no fixed place in the order.
		if (string1 == null || string2 == null)
		{
			return 0;
		}

		var i1 = 0;
		var i2 = 0;

		while (i1 < string1.Length || i2 < string2.Length)
		{
			// When one string runs out while every run so far matched, that string sorts first, so
			// "file" precedes "file2".
			if (i1 >= string1.Length && i2 < string2.Length)
			{
				return -1;
			}

			if (i1 < string1.Length && i2 >= string2.Length)
			{
				return 1;
			}

			var char1 = string1[i1];
			var char2 = string2[i2];

			var section1 = new StringBuilder();
			var section2 = new StringBuilder();

			// Collects one run: characters are added until the next one differs in class from the
			// run's first character, which leaves i1 on that next character.
			while (i1 < string1.Length)
			{
				section1.Append(char1);

				if (++i1 < string1.Length)
				{
					char1 = string1[i1];
				}

				if (section1.Length == 0 || SectionBreak(char1, section1[0]))
				{
					break;
				}
			}

			while (i2 < string2.Length)
			{
				section2.Append(char2);

				if (++i2 < string2.Length)
				{
					char2 = string2[i2];
				}

				if (section2.Length == 0 || SectionBreak(char2, section2[0]))
				{
					break;
				}
			}

			if (char.IsDigit(section1[0]) && char.IsDigit(section2[0]))
			{
				// Parses digit runs as BigInteger, so runs of any length compare by value.
				// Equal values such as "01" and "1" fall through and the
				// comparison continues.
				var value1 = BigInteger.Parse(section1.ToString());
				var value2 = BigInteger.Parse(section2.ToString());

				if (value1 < value2)
				{
					return -1;
				}

				if (value1 > value2)
				{
					return 1;
				}
			}
			else
			{
				var compare = string.Compare(section1.ToString(), section2.ToString(), StringComparison
					.Ordinal);

				if (compare != 0)
				{
					return compare;
				}
			}
		}

		return 0;
	}

	/// <summary>
	/// Returns true when the two characters differ in being a letter, a digit or whitespace;
	/// punctuation and symbols all share one class.
	/// </summary>
	private static bool SectionBreak(char char1, char char2)
	{
		if (char.IsLetter(char1) != char.IsLetter(char2))
		{
			return true;
		}

		if (char.IsDigit(char1) != char.IsDigit(char2))
		{
			return true;
		}

		if (char.IsWhiteSpace(char1) != char.IsWhiteSpace(char2))
		{
			return true;
		}

		return false;
	}
}
