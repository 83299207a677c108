/*
 * Holds the serializable record of one calculation, with its id, mode, UTC time, name, settings,
 * display data and result-file info as DataContract members. The constructor and the deserializing
 * hook both call Initialize, so DependencyInfo starts non-null whether the object is built in code
 * or read back. NameDescription and CalculatedLocal are computed on read and are not serialized.
 */
using System;
using System.Runtime.Serialization;
using Valrefen.Helios;
using System.Runtime.Versioning;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    [DataContract(Namespace = "")]
    public class CalculationInfo 
    {
        [DataMember]
        public string Id { get; set; }
        [DataMember]
        public CalculationMode Mode { get; set; }
        [DataMember]
        public DateTime CalculatedUtc { get; set; }   
        [DataMember]
        public string Name { get; set; }
        public string NameDescription
        {
            get
            {
                var env = CalculationSettings?.Environment?.Description;
                // Returns Name alone when there is no environment description or it equals Name;
                // for example, Name "A" with environment "B" gives "A (B)".
                if (string.IsNullOrEmpty(env) || (Name ?? "") == (env ?? ""))
                    return Name;

                return $"{Name} ({env})";
            }
        }
        [DataMember]
        public CalculationDependencyInfo DependencyInfo { get; set; }
        [DataMember]
        public HeliosCalculationSettings CalculationSettings { get; set; }
        [DataMember]
        public DisplayInfo DisplayInfo { get; set; }
        public DateTime CalculatedLocal => TimeZoneInfo.ConvertTimeFromUtc(CalculatedUtc, TimeZoneInfo.Local);
        [DataMember]
        public RadiositySolutionFileInfo RadiositySolutionFileInfo { get; set; }
        [DataMember]
        public CalculationPointsFileInfo CalculationPointsFileInfo { get; set; }

        public CalculationInfo()
        {
            Initialize();
        }
        private void Initialize()
        {
            DependencyInfo = new CalculationDependencyInfo();
        }
        public override string ToString()
        {
            return "";
        }

        /// <summary>
        /// DataContract deserialization skips constructors, so this hook gives DependencyInfo a
        /// default before any stored value is applied.
        /// </summary>
        [OnDeserializing]
        void OnDeserializingMethod(StreamingContext context)
        {
            Initialize();
        }

        [OnDeserialized]
        void OnDeserializedMethod(StreamingContext context)
        {
        }
    }
}
