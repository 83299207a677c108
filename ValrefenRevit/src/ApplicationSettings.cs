using Valrefen.Core;
using static Valrefen.Core.RegionBoolean;
using Valrefen.Graphics;
using Valrefen.UI;
using Valrefen.Revit.My.Resources;
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Versioning;
using System.Windows.Forms;

namespace Valrefen.Revit
{
    /// <summary> Application-wide settings. </summary>
    [DataContract(Namespace = "")]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [SupportedOSPlatform("windows")]
    public class ApplicationSettings
    {

        #region  Settings 


        #region File System 

        [DataMember]
        public FileSystemSettings FileSystem { get; set; }
        #endregion

        #region Calculation 

        [DataMember]
        public CalculationSettings Calculation { get; set; }
        #endregion

        #region Minor 

        [DataMember]
        public bool UseLocalHelp { get; set; }

        [DataMember]
        public bool ShowUpdateNotification { get; set; }

        [DataMember]
        public bool ShowTestCommands { get; set; }

        [DataMember]
        public bool AllowDowngrade { get; set; }

        [DataMember]
        public bool LegacyOpenGL { get; set; }

        [DataMember]
        public DebugModeOpenGL DebugModeOpenGL { get; set; }

        [DataMember]
        public UILanguage UILanguage { get; set; }

        [DataMember]
        public string FendavexFilePathOverride { get; set; }

        /// <summary>
        /// Not a DataMember, so only the override is saved, and the resolved path is worked out
        /// again on each read.
        /// </summary>
        public string FendavexFilePath
        {
            get
            {
                // An override that IsNullOrEmpty reports as unset falls back to the default
                // location.
                if (FendavexFilePathOverride.IsNullOrEmpty())
                {
                    return FendavexFilePathDefault;
                }
                else
                {
                    return FendavexFilePathOverride;
                }
            }
        }

        /// <summary>
        /// Built from the Program Files folder of the running process, giving
        /// ProgramFiles\CompanyNameId\Fendavex\Valrefen.Fendavex.exe.
        /// </summary>
        private string FendavexFilePathDefault => Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles), ApplicationData.CompanyNameId, "Fendavex", "Valrefen.Fendavex.exe");



        #endregion



        #endregion

        #region Initialization 

        /// <summary> Construct the object. </summary>
        public ApplicationSettings()
        {
            Initialize();
        }

        private void Initialize()
        {
            // Nested settings are created here so they are not left null when stored data omits
            // them. Stored values replace them when present.
            FileSystem = new FileSystemSettings();
            Calculation = new CalculationSettings();
            // This is the only flag that starts true. The other booleans start false and
            // FendavexFilePathOverride starts null.
            ShowUpdateNotification = true;
        }

        /// <summary>Represents this object as a string.</summary>
        /// <returns>A string that represents the current object.</returns>
        public override string ToString()
        {
            return "";
        }
        #endregion

        #region   Serialization 

        //Initializing before deserialization can fix broken serialized objects (after adding items and other changes).
        [OnDeserializing]
        void OnDeserializingMethod(StreamingContext context)
        {
            // DataContractSerializer skips constructors, so this supplies the nested objects and
            // the true notification default before stored members are read.
            Initialize();
        }

        [OnDeserialized]
        void OnDeserializedMethod(StreamingContext context)
        {
        }
        #endregion
    }
}
