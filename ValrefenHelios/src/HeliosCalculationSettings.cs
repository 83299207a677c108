/*
 * Holds the serializable settings of a calculation: environment, radiosity, daylight and raytrace
 * parameter objects, plus ids and two flags. It listens to PropertyChanged on the radiosity and
 * daylight objects and turns their changes into its own RecalculationRequired and
 * ReloadEnvironmentRequired flags. Setting either flag to true raises RecalculationIsRequired.
 * Both construction and deserialization run Initialize to create default parameter objects, and
 * after deserialization the handlers are wired again to whatever objects the data supplied.
 */
using Valrefen.Core;
using System;
using System.ComponentModel;
using System.Runtime.Serialization;
namespace Valrefen.Helios
{
    [DataContract(Namespace = "")]
    public class HeliosCalculationSettings
    {
        public HeliosCalculationSettings()
        {
            Initialize();
        }

        private RadiosityParameters _Radiosity;
        private DaylightParameters _Daylighting;

        /// <summary>
        /// Raised each time either flag is set to true, even if it was already true; setting a flag
        /// to false raises nothing, and there is no separate event for reloads.
        /// </summary>
        public event EventHandler RecalculationIsRequired;

        [Browsable(false)]
        public bool RecalculationRequired
        {
            get
            {
                return _RecalculationRequired;
            }
            set
            {
                _RecalculationRequired = value;
                if (_RecalculationRequired)
                {
                    RecalculationIsRequired?.Invoke(this, EventArgs.Empty);
                }
            }
        }

        [Browsable(false)]
        public bool ReloadEnvironmentRequired
        {
            get
            {
                return _ReloadEnvironmentRequired;
            }
            set
            {
                _ReloadEnvironmentRequired = value;
                if (_ReloadEnvironmentRequired)
                {
                    RecalculationIsRequired?.Invoke(this, EventArgs.Empty);
                }
            }
        }

        [DataMember]
        public EnvironmentParameters Environment { get; set; }


        [DataMember]
        public RadiosityParameters Radiosity
        {
            get
            {
                return _Radiosity;
            }
            set
            {
                // Unsubscribing the old object stops a replaced instance from still flipping this
                // object's flags.
                if (_Radiosity != null)
                {
                    _Radiosity.PropertyChanged -= OnPropertyChanged;
                }
                _Radiosity = value;
                if (_Radiosity != null)
                {
                    _Radiosity.PropertyChanged += OnPropertyChanged;
                }
                // The new object is passed as sender, so OnPropertyChanged matches it as Radiosity
                // and copies up its own RecalculationRequired and ReloadEnvironmentRequired.
                OnPropertyChanged(_Radiosity, new PropertyChangedEventArgs(MiscellaneousExtensions.GetMemberInfoValrefen<HeliosCalculationSettings, RadiosityParameters>(x => x.Radiosity).Name));
            }
        }


        [DataMember]
        public DaylightParameters Daylighting
        {
            get
            {
                return _Daylighting;
            }
            set
            {
                if (_Daylighting != null)
                {
                    _Daylighting.PropertyChanged -= OnPropertyChanged;
                }
                _Daylighting = value;
                if (_Daylighting != null)
                {
                    _Daylighting.PropertyChanged += OnPropertyChanged;
                }
                // Here the sender matches Daylighting and the name "Daylighting" is not in the
                // ignored list, so assigning a daylight object sets both flags to true.
                OnPropertyChanged(_Daylighting, new PropertyChangedEventArgs(MiscellaneousExtensions.GetMemberInfoValrefen<HeliosCalculationSettings, DaylightParameters>(x => x.Daylighting).Name));
            }
        }

        [DataMember]
        public bool HorticultureEnviornment { get; set; }


        [DataMember]
        public bool DirectOnlyEnviornment { get; set; }

        [DataMember]
        public RaytraceParameters Raytrace { get; set; }

        [DataMember]
        public string CalculationId { get; set; }

        [DataMember]
        public string CalcPointsLayerId { get; set; }

        /// <summary>
        /// The getter returns null and EmitDefaultValue is false, so this member is never written.
        /// When incoming data holds a CalcPointsMode element, its value lands in CalcPointsLayerId.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        private string CalcPointsMode
        {
            get { return null; }
            set { CalcPointsLayerId = value; }
        }

        /// <summary>
        /// Both start true, so a newly constructed object asks for a full calculation.
        /// </summary>
        private bool _RecalculationRequired = true;
        private bool _ReloadEnvironmentRequired = true;

        private void Initialize()
        {
            Environment = new EnvironmentParameters();
            Radiosity = new RadiosityParameters();
            Daylighting = new DaylightParameters();
            Raytrace = new RaytraceParameters();

            InitializeEventHandlers();
        }

        private void InitializeEventHandlers()
        {
            // Removing before adding keeps exactly one subscription per object, however often this
            // runs.
            Radiosity.PropertyChanged -= OnPropertyChanged;
            Radiosity.PropertyChanged += OnPropertyChanged;
            Daylighting.PropertyChanged -= OnPropertyChanged;
            Daylighting.PropertyChanged += OnPropertyChanged;
        }

        private void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // For radiosity changes the property name is ignored: the child's own flags decide,
            // and they can only set flags here, never clear them.
            if(sender == Radiosity)
            {
                if(Radiosity.RecalculationRequired)
                {
                    RecalculationRequired = true;
                }
                if(Radiosity.ReloadEnvironmentRequired)
                {
                    ReloadEnvironmentRequired = true;
                }
            }
            else if(sender == Daylighting)
            {
                // Changes to Initializing, SkyDomeCenter, SkyDomeRadius and SolarDiscAboveHorizon
                // are ignored. Any other name sets both flags. A null name becomes "" and so falls
                // to the default case.
                switch(e.PropertyName ?? "")
                {
                    case var @case when @case == (MiscellaneousExtensions.GetMemberInfoValrefen<DaylightParameters, bool>(x => x.Initializing).Name ?? ""):
                    case var case1 when case1 == (MiscellaneousExtensions.GetMemberInfoValrefen<DaylightParameters, Vector3>(x => x.SkyDomeCenter).Name ?? ""):
                    case var case2 when case2 == (MiscellaneousExtensions.GetMemberInfoValrefen<DaylightParameters, double>(x => x.SkyDomeRadius).Name ?? ""):
                    case var case3 when case3 == (MiscellaneousExtensions.GetMemberInfoValrefen<DaylightParameters, bool>(x => x.SolarDiscAboveHorizon).Name ?? ""):
                        {
                            break;
                        }
                    default:
                        {
                            RecalculationRequired = true;
                            ReloadEnvironmentRequired = true;
                            break;
                        }
                }
            }
        }

        public override string ToString()
        {
            // Returns no text, so anything showing this object through ToString displays an empty
            // string.
            return "";
        }

        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
            // The Daylighting assignment inside Initialize sets both flags true, so a deserialized
            // object also starts out needing a recalculation and an environment reload.
            Initialize();

            // Data members are not yet read when this runs, so a GUID is generated here. A
            // CalculationId in the data overwrites it afterwards. Constructed objects get no id
            // from the constructor.
            if(CalculationId.IsNullOrEmpty())
            {
                CalculationId = Guid.NewGuid().ToString();
            }
        }

        [OnDeserialized]
        private void OnDeserializedMethod(StreamingContext context)
        {
            // The serializer may have replaced the parameter objects through their setters.
            // Re-running the remove-then-add leaves one handler on each current object.
            InitializeEventHandlers();
        }
    }
}
