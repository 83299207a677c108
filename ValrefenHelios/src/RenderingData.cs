/*
 * Carries a calculation's identifier, a parent identifier and two path strings as a data contract
 * serialized with an empty XML namespace; each member stays null until set.
 */
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Runtime.Versioning;
namespace Valrefen.Helios
{
	[DataContractAttribute(Namespace="")]
	public class RenderingData
	{
		[DataMember]
		public string CalculationId { get; set; }
				

		[DataMember]
		public string ParentId { get; set; }
		[DataMember]
		public string EnvironmentFilePath { get; set; }
		[DataMember]
		public string TaskUpdateFolderPath { get; set; }

	}
}
