/*
 * Holds a version history in the form read and written by DataContractSerializer with an empty XML
 * namespace: a list of versions, each with a UTC timestamp.
 */
using Autodesk.Revit.DB;
using System;
using Valrefen.Core;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Valrefen.Revit
{
    [DataContract(Namespace = "")]
    public class ElumToolsVersionInfo
    {
        [DataContract(Namespace = "")]
        public class VersionInfo
        {
            [DataMember]
            public Version Version { get; set; }
            [DataMember]
            public DateTime TimeStampUtc { get; set; }
        }
        /// <summary>
        /// The 0 index should always be the newest Version.
        /// </summary>
        [DataMember]
        public List<VersionInfo> Versions { get; set; } = new List<VersionInfo>();
    }
}
