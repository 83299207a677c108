/*
 * Holds four boolean debug switches for data contract serialization with an empty namespace, plus
 * a flag that is true when any switch is set.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
namespace Valrefen.Revit
{
	[DataContract(Namespace = "")]
	public class ApplicationDebugSettings
	{
		[DataMember]
		public bool Debug1 { get; set; }
		[DataMember]
		public bool Debug2 { get; set; }
		[DataMember]
		public bool Debug3 { get; set; }
		[DataMember]
		public bool Debug4 { get; set; }
		/// <summary>
		/// Has no DataMember attribute, so it is computed on each read and not serialized.
		/// </summary>
		public bool DebugAny { get { return Debug1 || Debug2 || Debug3 || Debug4; } }
	}
}
