/*
 * Data contract made up only of optional string fields. The values are stored as plain text with
 * no parsing, unit or range checks, so numeric-looking entries such as wattage or power factor
 * stay exactly as supplied.
 */
using System.Runtime.Serialization;

    [DataContract]  
    public class Regulatory {
        /// <summary>
        /// No member sets IsRequired, so any element may be missing on read, and the property is
        /// then left null.
        /// </summary>
        [DataMember] 
        public string InputWattage { get; set; }

        [DataMember] 
        public string PowerFactor { get; set; }

        [DataMember] 
        public string BallastFactor { get; set; }

        [DataMember] 
        public string ColorTemperature { get; set; }

        /// <summary>
        /// DataMember has no Name here, so the member name is used as it stands, and the XML
        /// element is named CIE_CRI, underscore included.
        /// </summary>
        [DataMember] 
        public string CIE_CRI { get; set; }

        /// <summary>
        /// The element name IES_TM30 also comes straight from the member name, underscore included.
        /// </summary>
        [DataMember ]
        public string IES_TM30 { get; set; }

        [DataMember] 
        public string Duv { get; set; }

        [DataMember] 
        public string SPRatio { get; set; }

        [DataMember] 
        public string LuminousIntensity { get; set; }

        [DataMember] 
        public string LuminousFlux { get; set; }

        [DataMember] 
        public string RadiantIntensity { get; set; }

        [DataMember] 
        public string RadiantFlux { get; set; }

        [DataMember] 
        public string PhotonIntensity { get; set; }
        
        [DataMember]
        public string PhotonFlux { get; set; }
        
        [DataMember]
        public string SpectralPower { get; set; }
        
        [DataMember]
        public string SpectralIntensity { get; set; }
        
        [DataMember]
        public string AngularColor { get; set; }
        
        [DataMember]
        public string Illuminance { get; set; }
        
        [DataMember]
        public string Irradiance { get; set; }
        
        [DataMember]
        public string PhotonFluxDensity { get; set; }
        
        /// <summary>
        /// As with every member here, a missing element simply leaves this property null.
        /// </summary>
        [DataMember]
        public string SpectralIrradiance { get; set; }
    }
