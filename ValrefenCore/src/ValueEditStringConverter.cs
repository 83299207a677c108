/*
 * Turns a stored numeric value into display text and back: values are bounded, rounded to an
 * increment and converted from ValueUnits to DisplayUnits before formatting, while parsed text is
 * only converted back to ValueUnits. The m_ fields become observable properties through the
 * toolkit's source generator, so changes to any setting raise change notifications.
 */
namespace Valrefen.Core;

using System;
using System.ComponentModel;
using CommunityToolkit.Mvvm.ComponentModel;

[TypeConverter(typeof(SerializableExpandableObjectConverter))]
public partial class ValueEditStringConverter : ObservableObject
{
	[ObservableProperty] private Units m_valueUnits;

	[ObservableProperty] private Units m_displayUnits;

	[ObservableProperty] private ValueBoundingMode m_valueBoundingMode;

	[ObservableProperty] private double m_valueIncrement;

	[ObservableProperty] private DisplayPrecisionMode m_displayPrecisionMode = DisplayPrecisionMode.Automatic;

	[ObservableProperty] private int m_displayPrecision = 2;

	[ObservableProperty] private string m_displayFormat;

	[ObservableProperty] private double m_minimumValue;

	[ObservableProperty] private double m_maximumValue;

	public string Convert(double value)
	{
		var valueDouble = value;
		valueDouble = ValidateValue(valueDouble);
		valueDouble = ValrefenUnitConversion.ConvertUnits(valueDouble, ValueUnits, DisplayUnits);
		return DisplayText(valueDouble);
	}

	/// <summary>
	/// Text is neither bounded nor rounded here, so the result can lie outside the limits that
	/// Convert(double) enforces.
	/// </summary>
	public double Convert(string text)
	{
		return ValrefenUnitConversion.ConvertUnits(text.ToDouble(), DisplayUnits, ValueUnits);
	}

	private double ValidateValue(double value)
	{
		value = BoundValue(value, ValueBoundingMode);
		value = ValrefenMath.RoundNearest(value, ValueIncrement);
		return value;
	}

	private double BoundValue(double value, ValueBoundingMode mode)
	{
		switch (mode)
		{
			case ValueBoundingMode.MinimumInclusive:
				value = Math.Max(value, MinimumValue);
				break;
			case ValueBoundingMode.MaximumInclusive:
				value = Math.Min(value, MaximumValue);
				break;
			case ValueBoundingMode.MinAndMaxInclusive:
				value = value.Bound(MinimumValue, MaximumValue);
				break;
			// A nonpositive value becomes one display unit expressed in value units; if that
			// conversion throws, plain 1 is used.
			case ValueBoundingMode.GreaterThanZero:
				try
				{
					if (value <= 0)
					{
						value = ValrefenUnitConversion.ConvertUnits(1, DisplayUnits, ValueUnits);
					}
				}
				catch
				{
					if (value <= 0)
					{
						value = 1;
					}
				}

				break;
			// Scales the magnitude into (0.1, 1]: for 250, ceiling(log10 250) is 3 and 250 / 1000
			// gives 0.25, while 100 gives exactly 1.
			case ValueBoundingMode.Fraction:
				if (value != 0)
				{
					value = Math.Abs(value);
					value /= Math.Pow(10, Math.Ceiling(Math.Log10(value)));
				}

				break;
			// Wraps by whole turns into the range: with limits -180 and 180, a value of 400
			// becomes 40.
			case ValueBoundingMode.Angle:
				while (value > MaximumValue)
				{
					value -= 360;
				}

				while (value < MinimumValue)
				{
					value += 360;
				}

				break;
		}

		return value;
	}

	private string DisplayText(double value)
	{
		if (string.IsNullOrEmpty(DisplayFormat))
		{
			return value.ToNumericString(DisplayPrecisionMode, DisplayPrecision);
		}

		return value.ToString(DisplayFormat);
	}
}
