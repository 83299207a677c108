/*
 * Data-contract tree describing up to six emitting faces: top, bottom, C0, C90, C180 and C270.
 * EmissionAreas holds one optional reference for each face. Each face class pairs a required count
 * with a required area class. Every area class carries the same four required dimensions plus an
 * optional Circular flag. Separate classes are used for each face, so each count and area
 * serializes under its own element name, such as NumberTop or C90Area.
 */
using System.Runtime.Serialization;

	[DataContract]
	public class EmissionAreas {
		/// <summary>
		/// No face member sets IsRequired, so any face element may be missing on read, and that
		/// property is then left null.
		/// </summary>
		[DataMember]
		public TopFace TopFace { get; set; }

		[DataMember]
		public BottomFace BottomFace { get; set; }

		[DataMember]
		public C0Face C0Face { get; set; }

		[DataMember]
		public C90Face C90Face { get; set; }

		[DataMember]
		public C180Face C180Face { get; set; }

		[DataMember]
		public C270Face C270Face { get; set; }
	}

	[DataContract]
	public class TopFace {
		/// <summary>
		/// IsRequired makes reading fail if the element is absent. The int? type still lets the
		/// element be written as nil, so a count that is present but null is accepted, and a null
		/// value is written as nil.
		/// </summary>
		[DataMember(IsRequired = true)]
		public int? NumberTop {  get; set; }

		[DataMember(IsRequired = true)]
		public TopArea TopArea { get; set; }
	}

	[DataContract]
	public class TopArea {
		/// <summary>
		/// IsRequired makes reading fail if the element is missing. The nullable decimal still
		/// accepts an explicit nil, so callers must handle null even though the element is
		/// required.
		/// </summary>
		[DataMember(IsRequired = true)]
		public decimal? Length { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? Width {  get; set; }

		[DataMember(IsRequired = true)]
		public decimal? LengthOffset { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? WidthOffset { get; set; }

		/// <summary>
		/// Circular is not required, so a missing element leaves it false.
		/// </summary>
		[DataMember]
		public bool Circular { get; set; }
	}
	/// <summary>
	/// BottomFace has the same shape as TopFace. Only the member names differ, which gives the XML
	/// elements different names.
	/// </summary>
	[DataContract]
	public class BottomFace {
		
		[DataMember(IsRequired = true)]
		public int? NumberBottom { get; set; }

		[DataMember(IsRequired = true)]
		public BottomArea BottomArea { get; set; }
	}

	[DataContract]
	public class BottomArea {
		[DataMember(IsRequired = true)]
		public decimal? Length { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? Width { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? LengthOffset { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? WidthOffset { get; set; }

		[DataMember]
		public bool Circular { get; set; }
	}
	/// <summary>
	/// C0Face follows the same pattern as TopFace. The count is required and may be nil, and the
	/// area holds the same four required offsets and sizes.
	/// </summary>
	[DataContract]
	public class C0Face {
		[DataMember(IsRequired = true)]
		public int? NumberC0 {  get; set; }

		[DataMember(IsRequired = true)]
		public C0Area C0Area { get; set; }
	}

	[DataContract]
	public class C0Area {
		[DataMember(IsRequired = true)]
		public decimal? Length { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? Width { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? LengthOffset { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? WidthOffset { get; set; }

		/// <summary>
		/// As in every area class, Circular is the only optional member here.
		/// </summary>
		[DataMember]
		public bool Circular { get; set; }
	}

	[DataContract]
	public class C90Face {

		[DataMember(IsRequired = true)]
		public int? NumberC90 { get; set; }

		[DataMember(IsRequired = true)]
		public C90Area C90Area { get; set; }
	}

	[DataContract]
	public class C90Area {
		[DataMember(IsRequired = true)]
		public decimal? Length { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? Width { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? LengthOffset { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? WidthOffset { get; set; }

		[DataMember]
		public bool Circular { get; set; }
	}

	[DataContract]
	public class C180Face {
		
		[DataMember(IsRequired = true)]
		public int? NumberC180 { get; set; }

		[DataMember(IsRequired = true)]
		public C180Area C180Area { get; set; }
	}

	[DataContract]
	public class C180Area {
		[DataMember(IsRequired = true)]
		public decimal? Length { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? Width { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? LengthOffset { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? WidthOffset { get; set; }

		[DataMember]
		public bool Circular { get; set; }
	}

	[DataContract]
	public class C270Face {

		[DataMember(IsRequired = true)]
		public int? NumberC270 { get; set; }

		[DataMember(IsRequired = true)]
		public C270Area C270Area { get; set; }
	}

	[DataContract]
	public class C270Area {
		[DataMember(IsRequired = true)]
		public decimal? Length { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? Width { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? LengthOffset { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? WidthOffset { get; set; }

		[DataMember]
		public bool Circular { get; set; }
	}
