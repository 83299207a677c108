/*
 * Holds radiosity settings for a property grid and data-contract serialization, and turns edits of
 * nested settings into two flags, RecalculationRequired and ReloadEnvironmentRequired. Scalar
 * settings go through SetProperty, which stores a changed value and raises PropertyChanged with
 * the property's name. Five nested settings objects go through SetNestedProperty, which also keeps
 * this instance's handler subscribed to whichever object each property currently holds. When a
 * nested object reports a change, the handler matches the sender by reference against the current
 * properties and sets one or both flags. ShallowCopyWith and the deserialization callbacks hook
 * the handler again, because neither path runs the constructor on the resulting instance.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;

using Valrefen.Core;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [DataContract(Namespace = "")]
    public class RadiosityParameters : INotifyPropertyChanged
    {
        #region Change Notification

        public event PropertyChangedEventHandler? PropertyChanged;

        protected virtual void OnPropertyChanged([CallerMemberName] string? propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        protected bool SetProperty<T>(ref T field, T value, [CallerMemberName] string? propertyName = null)
        {
            // EqualityComparer<T>.Default uses T's Equals, so a value that compares equal is
            // neither stored nor announced; the bool result lets callers act only on a real
            // change.
            if (EqualityComparer<T>.Default.Equals(field, value)) return false;
            field = value;
            OnPropertyChanged(propertyName);
            return true;
        }

        /// <summary>
        /// Sets a nested settings object as SetProperty does, and moves this instance's handler
        /// from the old object to the new one.
        /// </summary>
        private void SetNestedProperty<T>(ref T field, T value, [CallerMemberName] string? propertyName = null) where T : class, INotifyPropertyChanged
        {
            // The old value is captured before SetProperty overwrites the field so the handler can
            // be moved off it afterwards; when SetProperty reports no change, subscriptions are
            // left as they are.
            var old = field;
            if (!SetProperty(ref field, value, propertyName)) return;
            // The method group binds to the two-argument handler further down, not the string
            // overload, because only that one matches PropertyChangedEventHandler.
            if (old != null) old.PropertyChanged -= OnPropertyChanged;
            if (value != null) value.PropertyChanged += OnPropertyChanged;
        }

        #endregion

        #region Settings

        /// <summary>
        /// This class never clears this flag or ReloadEnvironmentRequired; the nested-object
        /// handler only ever sets them to true.
        /// </summary>
        private bool _recalculationRequired;
        [Browsable(false)]
        public bool RecalculationRequired
        {
            get => _recalculationRequired;
            set => SetProperty(ref _recalculationRequired, value);
        }

        private bool _reloadEnvironmentRequired;
        [Browsable(false)]
        public bool ReloadEnvironmentRequired
        {
            get => _reloadEnvironmentRequired;
            set => SetProperty(ref _reloadEnvironmentRequired, value);
        }

        private LightAbsorbed _lightAbsorbed;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Light_Absorbed")]
        [LocalizedDescription("")]
        [DataMember]
        public LightAbsorbed LightAbsorbed
        {
            get => _lightAbsorbed;
            // Assigning a new object raises PropertyChanged named LightAbsorbed but sets neither
            // flag; only changes reported by the nested object itself do.
            set => SetNestedProperty(ref _lightAbsorbed, value);
        }
        /// <summary>
        /// The copy shares every other nested object with this instance, and those objects notify
        /// both this instance's handler and the copy's.
        /// </summary>
        public RadiosityParameters WithLightAbsorbed(LightAbsorbed value)
        {
            return ShallowCopyWith(copy => { copy.LightAbsorbed = value; });
        }

        private AdaptiveSubdivision _adaptiveSubdivisionInterior;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Interior_Adaptive_Subdivision")]
        [LocalizedDescription("")]
        [DataMember]
        public AdaptiveSubdivision AdaptiveSubdivisionInterior
        {
            get => _adaptiveSubdivisionInterior;
            set => SetNestedProperty(ref _adaptiveSubdivisionInterior, value);
        }
        private AdaptiveSubdivision _adaptiveSubdivisionExterior;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Exterior_Adaptive_Subdivision")]
        [LocalizedDescription("")]
        [DataMember]
        public AdaptiveSubdivision AdaptiveSubdivisionExterior
        {
            get => _adaptiveSubdivisionExterior;
            set => SetNestedProperty(ref _adaptiveSubdivisionExterior, value);
        }

        private SecondarySources _secondarySources;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Secondary_Sources")]
        [LocalizedDescription("")]
        [DataMember]
        public SecondarySources SecondarySources
        {
            get => _secondarySources;
            set => SetNestedProperty(ref _secondarySources, value);
        }

        private Meshing _meshing;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Meshing")]
        [LocalizedDescription("")]
        [DataMember]
        public Meshing Meshing
        {
            get => _meshing;
            set => SetNestedProperty(ref _meshing, value);
        }

        private bool _ignoreDaylightFactorConventions;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Ignore_Daylight_Factor_Conventions")]
        [LocalizedDescription("Determines whether Daylight Factor calculations require an overcast sky and electric lighting disabled.")]
        [DefaultValue(false)]
        [DataMember]
        public bool IgnoreDaylightFactorConventions
        {
            get => _ignoreDaylightFactorConventions;
            set => SetProperty(ref _ignoreDaylightFactorConventions, value);
        }

        private double _maximumExitanceDistance;
        /// <summary>
        /// Maximum exitance distance in meters
        /// </summary>
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Exitance_Distance_Tolerance")]
        [LocalizedDescription("Luminance and Exitance calculations will only be performed for calculation points within the specified distance of a surface.  All other Luminance and Exitance points will report NaN (not a number).")]
        [DefaultValue(0.001)]
        [DataMember]
        public double MaximumExitanceDistance
        {
            get => _maximumExitanceDistance;
            set => SetProperty(ref _maximumExitanceDistance, value);
        }

        private bool _calculateExterior;
        [Browsable(false)]
        public bool CalculateExterior
        {
            get => _calculateExterior;
            set => SetProperty(ref _calculateExterior, value);
        }

        private double _minimumDirectIlluminance;
        /// <summary>
        /// Minimum direct illuminance in Lumens / Area (for instance Lumens / Meters ^ 2)
        /// </summary>
        [Browsable(false)]
        public double MinimumDirectIlluminance
        {
            get => _minimumDirectIlluminance;
            set => SetProperty(ref _minimumDirectIlluminance, value);
        }

        private bool _ambientExitance;
        [Browsable(false)]
        public bool AmbientExitance
        {
            get => _ambientExitance;
            set => SetProperty(ref _ambientExitance, value);
        }

        private double _ambientExitanceLevel = 0.25d;
        [Browsable(false)]
        public double AmbientExitanceLevel
        {
            get => _ambientExitanceLevel;
            set => SetProperty(ref _ambientExitanceLevel, value);
        }

        private double _ambientExitanceBleed = 0.5;
        [Browsable(false)]
        public double AmbientExitanceBleed
        {
            get => _ambientExitanceBleed;
            set => SetProperty(ref _ambientExitanceBleed, value);
        }

        private bool _positiveOvershoot = true;
        [Browsable(false)]
        public bool PositiveOvershoot
        {
            get => _positiveOvershoot;
            set => SetProperty(ref _positiveOvershoot, value);
        }

        private bool _transitionSurfaceColorBleedEnabled;
        [Browsable(false)]
        public bool TransitionSurfaceColorBleedEnabled
        {
            get => _transitionSurfaceColorBleedEnabled;
            set => SetProperty(ref _transitionSurfaceColorBleedEnabled, value);
        }

        #endregion

        #region Construction And Destruction

        public RadiosityParameters()
        {
            Initialize();
        }

        void Initialize()
        {
            // The nested objects are created before InitializeEventHandlers runs, because that
            // method dereferences each of them.
            LightAbsorbed = new LightAbsorbed();
            AdaptiveSubdivisionInterior = new AdaptiveSubdivision();
            AdaptiveSubdivisionExterior = new AdaptiveSubdivision();
            SecondarySources = new SecondarySources();
            Meshing = new Meshing();
            // DefaultValue attributes assign nothing, so the defaults are set here explicitly;
            // they match the attributes and the field initializers.
            MaximumExitanceDistance = 0.001;
            AmbientExitanceLevel = 0.25d;
            AmbientExitanceBleed = 0.5;
            PositiveOvershoot = true;

            InitializeEventHandlers();
        }

        #endregion

        /// <summary>
        /// Subscribes only to the nested objects held at this moment. An object assigned later
        /// through a setter is subscribed by that setter.
        /// </summary>
        private void InitializeEventHandlers()
        {
            // Each nested property must be non-null when this runs; a null one, for example read
            // from serialized data, makes this throw NullReferenceException.
            LightAbsorbed.PropertyChanged += OnPropertyChanged;
            AdaptiveSubdivisionInterior.PropertyChanged += OnPropertyChanged;
            AdaptiveSubdivisionExterior.PropertyChanged += OnPropertyChanged;
            SecondarySources.PropertyChanged += OnPropertyChanged;
            Meshing.PropertyChanged += OnPropertyChanged;
        }

        private RadiosityParameters ShallowCopyWith(Action<RadiosityParameters> action)
        {
            // MemberwiseClone copies every field, including the nested object references, both
            // flags and the PropertyChanged delegate, so the copy also starts with this instance's
            // listeners.
            var copy = (RadiosityParameters)this.MemberwiseClone();
            // The copy's handler is hooked to the shared nested objects before the action runs, so
            // a setter inside the action can unhook it from any object it replaces.
            copy.InitializeEventHandlers();
            action(copy);
            return copy;
        }

        /// <summary>
        /// Nothing is forwarded directly: listeners of this instance learn of a nested edit only
        /// through the flag properties, and only when a flag goes from false to true, because
        /// SetProperty ignores a repeated true.
        /// </summary>
        private void OnPropertyChanged(object? sender, PropertyChangedEventArgs e)
        {
            // sender is compared by reference with the objects held now, so an event from an
            // object that none of the five properties holds any longer falls through every branch
            // and changes nothing.
            if (sender == Meshing)
            {
                ReloadEnvironmentRequired = true;
                RecalculationRequired = true;
            }
            else if (sender == LightAbsorbed)
            {
                // Only RecalculationRequired is set for LightAbsorbed; ReloadEnvironmentRequired
                // keeps its value.
                RecalculationRequired = true;
            }
            else if (sender == AdaptiveSubdivisionInterior)
            {
                ReloadEnvironmentRequired = true;
                RecalculationRequired = true;
            }
            else if (sender == AdaptiveSubdivisionExterior)
            {
                ReloadEnvironmentRequired = true;
                RecalculationRequired = true;
            }
            else if (sender == SecondarySources)
            {
                RecalculationRequired = true;
            }
        }

        public override string ToString()
        {
            // Returns an empty string for every instance, whatever the settings.
            return "";
        }

        #region Deserialization Event Handlers

        /// <summary>
        /// DataContractSerializer creates the object without running the constructor or field
        /// initializers, so Initialize supplies defaults before members are read. Fields that are
        /// neither set in Initialize nor marked DataMember keep their type's default.
        /// </summary>
        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
            // The setters called here raise PropertyChanged, but the freshly created instance has
            // no listeners yet, so nobody is notified.
            Initialize();
        }

        /// <summary>
        /// DataMember values replace the nested objects created in OnDeserializing, so handlers are
        /// hooked again for the final instances. A nested object may get hooked more than once,
        /// and handling it again only sets flags to true again.
        /// </summary>
        [OnDeserialized]
        private void OnDeserializedMethod(StreamingContext context)
        {
            InitializeEventHandlers();
        }

        #endregion
    }
}
