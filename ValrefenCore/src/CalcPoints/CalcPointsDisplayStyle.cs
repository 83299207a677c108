/*
 * Holds an immutable set of display settings for calculation points. These cover text, point,
 * indicator, region, line and contour styles, visibility switches, size factors, a text
 * orientation transform, alignment and number precision. The shorter constructors derive a text
 * size or an orientation and chain into the full constructor, which replaces null style arguments
 * with the static defaults and a null transform with the identity. Each With method clones the
 * instance and changes one field, so the receiver is unchanged while reference-typed styles are
 * shared with the copy. PointRadius and IndicatorSize are computed on each read from the stored
 * font size and the size factors.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
	/// <summary>
	/// Style properties for calculation point definitions and calculation point series. If a property is <see langword="null"/>, the value is taken from the parent series or parent definition.
	/// </summary>
	[DataContract(Namespace = "")]
	[System.ComponentModel.ImmutableObject(true)]
	public class CalcPointsDisplayStyle
	{
		/// <summary>
		/// With no arguments C# picks this constructor over the all-optional one, so the point
		/// spacing is 1.0 and the text size becomes 1.0 × 0.3 = 0.3.
		/// </summary>
		public CalcPointsDisplayStyle()
			: this(1.0) { }
		/// <summary>
		/// Turns point spacing into text size by multiplying by TextSizeSpacingFactor. An int
		/// argument binds to the float overload instead, because float is the better conversion
		/// target, so it is taken as a text size.
		/// </summary>
		public CalcPointsDisplayStyle(double pointSpacing)
			: this((float)(pointSpacing * TextSizeSpacingFactor)) { }
		/// <summary>
		/// Lays text in the plane with normal UnitZ, reading along UnitX.
		/// </summary>
		public CalcPointsDisplayStyle(float textSize)
			: this(textSize, Vector3.UnitZ, Vector3.UnitX) { }
		public CalcPointsDisplayStyle(double pointSpacing, Vector3 textNormal, Vector3 textDirection)
			: this((float)(pointSpacing * TextSizeSpacingFactor), textNormal, textDirection) { }
		/// <summary>
		/// Builds the orientation with readability flipping on and passes every other value
		/// explicitly. With normal UnitZ and direction UnitX the right vector is UnitY, so no flip
		/// is applied.
		/// </summary>
		public CalcPointsDisplayStyle(float textSize, Vector3 textNormal, Vector3 textDirection)
			: this(DefaultTextStyle.WithFont(DefaultTextStyle.Font.WithSize(textSize)), null, null, null, null, null, null, null,
			true, true, true, false, true, false, false, false, 1, 1, 1, CalculateTextOrientation(textNormal, textDirection, true),
			AlignVertical.Top, AlignHorizontal.Left, DisplayPrecisionMode.Automatic, 2) { }

		public CalcPointsDisplayStyle(
			TextStyle textStyle = null, SurfaceStyle pointStyle = null, LineStyle indicatorStyle = null,
			SurfaceStyle regionStyle = null, SurfaceStyle regionOffsetStyle = null, LineStyle lineStyle = null, LineStyle lineOffsetStyle = null, ContourStyles contourStyles = null,
			bool calcPointsEnabled = true, bool pointsVisible = true, bool valuesVisible = true, bool indicatorsVisible = false, bool definitionGeometryVisible = true,
			bool contoursEnabled = false, bool isolinesVisible = false, bool spatialMapVisible = false,
			double textSizeFactor = 1, double pointSizeFactor = 1, double indicatorSizeFactor = 1, Transform3 transform = null,
			AlignVertical verticalAlignment = AlignVertical.Top, AlignHorizontal horizontalAlignment = AlignHorizontal.Left,
			DisplayPrecisionMode precisionMode = DisplayPrecisionMode.Automatic, int precision = 2)
		{
			// _TextStyle must be assigned before the next line, which reads it through the
			// TextStyle property.
			_TextStyle = textStyle ?? DefaultTextStyle;
			// The fallback point style takes the color of the chosen text style rather than using
			// DefaultPointStyle, so a custom text color carries over to the points.
			_PointStyle = pointStyle ?? new SurfaceStyle(TextStyle.Color, -1);
			_IndicatorStyle = indicatorStyle ?? DefaultIndicatorStyle;
			_RegionStyle = regionStyle ?? DefaultRegionStyle;
			_RegionOffsetStyle = regionOffsetStyle ?? DefaultRegionOffsetStyle;
			_LineStyle = lineStyle ?? DefaultLineStyle;
			_LineOffsetStyle = lineOffsetStyle ?? DefaultLineOffsetStyle;
			_ContourStyles = contourStyles ?? DefaultContourStyle;
			_TextSizeFactor = textSizeFactor;
			_PointSizeFactor = pointSizeFactor;
			_IndicatorSizeFactor = indicatorSizeFactor;
			_CalcPointsEnabled = calcPointsEnabled;
			_PointsVisible = pointsVisible;
			_ValuesVisible = valuesVisible;
			_IndicatorsVisible = indicatorsVisible;
			_DefinitionGeometryVisible = definitionGeometryVisible;
			_ContoursEnabled = contoursEnabled;
			_IsolinesVisible = isolinesVisible;
			_SpatialMapVisible = spatialMapVisible;
			// A null transform becomes the identity, so Transform is not null after this
			// constructor.
			_Transform = transform ?? Transform3.Identity;
			_VerticalAlignment = verticalAlignment;
			_HorizontalAlignment = horizontalAlignment;
			_PrecisionMode = precisionMode;
			_Precision = precision;
			_TextSizeFactor = textSizeFactor;
		}

		/// <summary>
		/// The DataMember names fix the serialized names. DataContractSerializer fills these fields
		/// without running a constructor, so the null fallbacks above do not apply to members
		/// missing from the stream.
		/// </summary>
		[DataMember(Name = "TextStyle")]
		private TextStyle _TextStyle;
		[DataMember(Name = "PointStyle")]
		private SurfaceStyle _PointStyle;
		[DataMember(Name = "IndicatorStyle")]
		private LineStyle _IndicatorStyle;
		[DataMember(Name = "RegionStyle")]
		private SurfaceStyle _RegionStyle;
		[DataMember(Name = "RegionOffsetStyle")]
		private SurfaceStyle _RegionOffsetStyle;
		[DataMember(Name = "LineStyle")]
		private LineStyle _LineStyle;
		[DataMember(Name = "LineOffsetStyle")]
		private LineStyle _LineOffsetStyle;
		[DataMember(Name = "ContourStyles")]
		private ContourStyles _ContourStyles;
		[DataMember(Name = "Transform")]
		private Transform3 _Transform;
		[DataMember(Name = "VerticalAlignment")]
		private AlignVertical _VerticalAlignment;
		[DataMember(Name = "HorizontalAlignment")]
		private AlignHorizontal _HorizontalAlignment;
		/// <summary>
		/// Enable/disable calculation points for a <see cref="Definition"/> or a <see cref="Series"/>.
		/// </summary>
		[DataMember(Name = "CalcPointsEnabled")]
		private bool _CalcPointsEnabled;
		/// <summary>
		/// Control the display of calculation markers at the calculation point locations.
		/// </summary>
		[DataMember(Name = "PointsVisible")]
		private bool _PointsVisible;
		/// <summary>
		/// Control the display of calculation values at the calculation point locations.
		/// </summary>
		[DataMember(Name = "ValuesVisible")]
		private bool _ValuesVisible;
		/// <summary>
		/// Control the display of the geometry from which the calculation points are derived.
		/// </summary>
		[DataMember(Name = "DefinitionGeometryVisible")]
		private bool _DefinitionGeometryVisible;
		/// <summary>
		/// Control the display of indicator lines (the lines connecting the geometry to the calculation points).
		/// </summary>
		[DataMember(Name = "IndicatorsVisible")]
		private bool _IndicatorsVisible;
		/// <summary>
		/// Enable/disable contours for the calculation point series.
		/// </summary>
		[DataMember(Name = "ContoursEnabled")]
		private bool _ContoursEnabled;
		/// <summary>
		/// Control the display of contours visualized by isolines for the calculation point series.
		/// </summary>
		[DataMember(Name = "IsolinesVisible")]
		private bool _IsolinesVisible;
		/// <summary>
		/// Control the display of the result bitmaps where associated with calculation point series.
		/// </summary>
		[DataMember(Name = "SpatialMapVisible")]
		private bool _SpatialMapVisible;
		[DataMember(Name = "PrecisionMode")]
		private DisplayPrecisionMode _PrecisionMode;
		[DataMember(Name = "Precision")]
		private int _Precision;

		[DataMember(Name = "TextSizeFactor")]
		private double _TextSizeFactor;
		[DataMember(Name = "PointSizeFactor")]
		private double _PointSizeFactor;
		[DataMember(Name = "IndicatorSizeFactor")]
		private double _IndicatorSizeFactor;

		/// <summary>
		/// MemberwiseClone copies every field, including style references, so the action sets a
		/// field on the copy only and cannot alter this instance.
		/// </summary>
		private CalcPointsDisplayStyle ShallowCopyWith(Action<CalcPointsDisplayStyle> action)
		{
			var copy = (CalcPointsDisplayStyle)MemberwiseClone();
			action(copy);
			return copy;
		}

		public TextStyle TextStyle => _TextStyle;
		/// <summary>
		/// Each With method stores its value as given; unlike the constructor, a null here is not
		/// replaced by a default.
		/// </summary>
		public CalcPointsDisplayStyle WithTextStyle(TextStyle value) => ShallowCopyWith(copy => copy._TextStyle = value);

		public SurfaceStyle PointStyle => _PointStyle;
		public CalcPointsDisplayStyle WithPointStyle(SurfaceStyle value) => ShallowCopyWith(copy => copy._PointStyle = value);

		public LineStyle IndicatorStyle => _IndicatorStyle;
		public CalcPointsDisplayStyle WithIndicatorStyle(LineStyle value) => ShallowCopyWith(copy => copy._IndicatorStyle = value);

		public SurfaceStyle RegionStyle => _RegionStyle;
		public CalcPointsDisplayStyle WithRegionStyle(SurfaceStyle value) => ShallowCopyWith(copy => copy._RegionStyle = value);

		public SurfaceStyle RegionOffsetStyle => _RegionOffsetStyle;
		public CalcPointsDisplayStyle WithRegionOffsetStyle(SurfaceStyle value) => ShallowCopyWith(copy => copy._RegionOffsetStyle = value);

		public LineStyle LineStyle => _LineStyle;
		public CalcPointsDisplayStyle WithLineStyle(LineStyle value) => ShallowCopyWith(copy => copy._LineStyle = value);

		public LineStyle LineOffsetStyle => _LineOffsetStyle;
		public CalcPointsDisplayStyle WithLineOffsetStyle(LineStyle value) => ShallowCopyWith(copy => copy._LineOffsetStyle = value);

		public ContourStyles ContourStyles => _ContourStyles;
		public CalcPointsDisplayStyle WithContourStyles(ContourStyles value) => ShallowCopyWith(copy => copy._ContourStyles = value);

		public Transform3 Transform => _Transform;
		public CalcPointsDisplayStyle WithTransform(Transform3 value) => ShallowCopyWith(copy => copy._Transform = value);

		public AlignVertical VerticalAlignment => _VerticalAlignment;
		public CalcPointsDisplayStyle WithVerticalAlignment(AlignVertical value) => ShallowCopyWith(copy => copy._VerticalAlignment = value);

		public AlignHorizontal HorizontalAlignment => _HorizontalAlignment;
		public CalcPointsDisplayStyle WithHorizontalAlignment(AlignHorizontal value) => ShallowCopyWith(copy => copy._HorizontalAlignment = value);

		public bool CalcPointsEnabled => _CalcPointsEnabled;
		public CalcPointsDisplayStyle WithCalcPointsEnabled(bool value) => ShallowCopyWith(copy => copy._CalcPointsEnabled = value);

		public bool PointsVisible => _PointsVisible;
		public CalcPointsDisplayStyle WithPointsVisible(bool value) => ShallowCopyWith(copy => copy._PointsVisible = value);

		public bool ValuesVisible => _ValuesVisible;
		public CalcPointsDisplayStyle WithValuesVisible(bool value) => ShallowCopyWith(copy => copy._ValuesVisible = value);

		public bool DefinitionGeometryVisible => _DefinitionGeometryVisible;
		public CalcPointsDisplayStyle WithDefinitionGeometryVisible(bool value) => ShallowCopyWith(copy => copy._DefinitionGeometryVisible = value);

		public bool IndicatorsVisible => _IndicatorsVisible;
		public CalcPointsDisplayStyle WithIndicatorsVisible(bool value) => ShallowCopyWith(copy => copy._IndicatorsVisible = value);

		public bool ContoursEnabled => _ContoursEnabled;
		public CalcPointsDisplayStyle WithContoursEnabled(bool value) => ShallowCopyWith(copy => copy._ContoursEnabled = value);

		public bool IsolinesVisible => _IsolinesVisible;
		public CalcPointsDisplayStyle WithIsolinesVisible(bool value) => ShallowCopyWith(copy => copy._IsolinesVisible = value);

		public bool SpatialMapVisible => _SpatialMapVisible;
		public CalcPointsDisplayStyle WithSpatialMapVisible(bool value) => ShallowCopyWith(copy => copy._SpatialMapVisible = value);

		public DisplayPrecisionMode PrecisionMode => _PrecisionMode;
		public CalcPointsDisplayStyle WithPrecisionMode(DisplayPrecisionMode value) => ShallowCopyWith(copy => copy._PrecisionMode = value);

		public int Precision => _Precision;
		public CalcPointsDisplayStyle WithPrecision(int value) => ShallowCopyWith(copy => copy._Precision = value);

		public double TextSizeFactor => _TextSizeFactor;
		public CalcPointsDisplayStyle WithTextSizeFactor(double value) => ShallowCopyWith(copy => copy._TextSizeFactor = value);

		public double PointSizeFactor => _PointSizeFactor;
		public CalcPointsDisplayStyle WithPointSizeFactor(double value) => ShallowCopyWith(copy => copy._PointSizeFactor = value);

		public double IndicatorSizeFactor => _IndicatorSizeFactor;
		public CalcPointsDisplayStyle WithIndicatorSizeFactor(double value) => ShallowCopyWith(copy => copy._IndicatorSizeFactor = value);

		/// <summary>
		/// Scales the font size by TextSizeFactor; for example, size 0.3 with factor 2 gives 0.6. A
		/// factor of exactly 1 returns the stored style without building a new one.
		/// </summary>
		public TextStyle ModifiedTextStyle
		{
			get
			{
				if (TextSizeFactor != 1)
				{
					return TextStyle.WithFont(TextStyle.Font.WithSize(TextStyle.Font.Size * TextSizeFactor));
				}
				return TextStyle;
			}
		}

		/// <summary>
		/// Uses the unscaled font size, so TextSizeFactor does not affect the radius. With the
		/// default size 0.3 and factor 1 the radius is 0.3 × 0.125 = 0.0375.
		/// </summary>
		public double PointRadius
		{
			get
			{
				return TextStyle.Font.Size * TextSizeRadiusFactor * PointSizeFactor;
			}
		}

		/// <summary>
		/// Twice the radius times IndicatorSizeFactor, which gives 0.075 with the defaults.
		/// </summary>
		public double IndicatorSize
		{
			get
			{
				return PointRadius * 2 * IndicatorSizeFactor;
			}
		}

		// Default calc points display properties
		public static TextStyle DefaultTextStyle { get; } = new TextStyle(new FontSettings("Courier New", 1));
		/// <summary>
		/// Static initializers run in textual order, so DefaultTextStyle is already set when its
		/// color is read here.
		/// </summary>
		public static SurfaceStyle DefaultPointStyle { get; } = new SurfaceStyle(DefaultTextStyle.Color, -1);
		public static LineStyle DefaultIndicatorStyle { get; } = new LineStyle(new Color4(1, 0.5, 0, 1), 3);
		public static SurfaceStyle DefaultRegionStyle { get; } = new SurfaceStyle(new LineStyle(DefaultTextStyle.Color));
		public static SurfaceStyle DefaultRegionOffsetStyle { get; } = new SurfaceStyle(new LineStyle(new Color4(1, 0.5, 0, 1), 2));
		public static LineStyle DefaultLineStyle { get; } = new LineStyle(new Color4(.5, .5, .5, 1), 0.125);
		public static LineStyle DefaultLineOffsetStyle { get; } = new LineStyle(new Color4(.5, .5, .5, 1), 0.125, LinePattern.Dash);
		/// <summary>
		/// Unlike the other defaults, this getter builds a new ContourStyles with an empty metric
		/// map on every read, so styles never share one instance.
		/// </summary>
		public static ContourStyles DefaultContourStyle { get => new ContourStyles(new Dictionary<Metric, ContourStyle>()); }

		// Rotate text half a turn about its normal if it would be upside down and flipForReadability is true
		public static Transform3 CalculateTextOrientation(Vector3 textNormal, Vector3 textDirection, bool flipForReadability)
		{
			// textRight is the cross product of normal and direction; for example, UnitZ × UnitX =
			// UnitY.
			Vector3 textRight = Vector3.CrossProduct(textNormal, textDirection);
			Transform3 rotate = Transform3.Identity;
			// The three RotateAlign steps first turn local X onto textDirection. They then turn
			// the image of Z under the rotation so far onto textNormal, and finally the image of Y
			// onto textRight.
			rotate = rotate.RotateAlign(Vector3.UnitX, textDirection);
			var normalAligned = rotate.Transform(Vector3.UnitZ);
			rotate = rotate.RotateAlign(normalAligned, textNormal);
			var rightAligned = rotate.Transform(Vector3.UnitY);
			rotate = rotate.RotateAlign(rightAligned, textRight);
			if (flipForReadability)
			{
				//Flip text if it would otherwise be upside down
				var twoDimNormal = textNormal.WithX(0).WithY(0).Magnitude();
				// When the normal's XY part outweighs its Z part, the plane is closer to parallel
				// to the Z axis, and textRight.Z decides the flip. Otherwise, including ties,
				// textRight.Y decides.
				if (textNormal.WithZ(0).Magnitude() > twoDimNormal)
				{
					if (textRight.Z < 0)
					{
						// A half turn about textNormal through the origin reverses the reading
						// direction.
						rotate = rotate.Rotate(Vector3.Origin, textNormal, Math.PI);
					}
				}
				else
				{
					if (textRight.Y < 0)
					{
						// For example, direction −UnitX with normal UnitZ gives textRight −UnitY,
						// which reaches this line and is flipped.
						rotate = rotate.Rotate(Vector3.Origin, textNormal, Math.PI);
					}
				}
			}
			return rotate;
		}

		/// <summary>
		/// Scale factor to apply to the Text Size that controls smaller point spacing.
		/// </summary>
		private const double TextSizeSpacingFactor = 0.3;

		/// <summary>
		/// Scale factor to apply to the Text Size to determine how large points and indicators should be relative to the text size.
		/// </summary>
		private const double TextSizeRadiusFactor = 0.125;
	}
}
