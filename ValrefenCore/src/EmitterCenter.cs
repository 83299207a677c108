/*
 * Data contract holding three required, nullable decimal offsets along length, width and height.
 */
using System.Runtime.Serialization;

	[DataContract]
	public class EmitterCenter {
		[DataMember(IsRequired = true)]
		public decimal? LengthOffset { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? WidthOffset { get; set; }

		[DataMember(IsRequired = true)]
		public decimal? HeightOffset { get; set; }
	}
