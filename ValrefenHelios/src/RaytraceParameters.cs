/*
 * Holds raytrace settings for a property grid and data-contract serialization, raising
 * PropertyChanged through SetProperty whenever a stored value changes. Several setters clamp their
 * input before storing it, so the comparison and the notification both use the clamped value. Some
 * setters write another property after a real change, keeping soft shadows dependent on direct
 * illumination and the tone-mapping switch in step with the compression level. Initialize supplies
 * the defaults both from the constructor and before deserialization, since the serializer skips
 * the constructor.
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
    public class RaytraceParameters : INotifyPropertyChanged
    {
        #region Change Notification

        public event PropertyChangedEventHandler? PropertyChanged;

        protected virtual void OnPropertyChanged([CallerMemberName] string? propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        protected bool SetProperty<T>(ref T field, T value, [CallerMemberName] string? propertyName = null)
        {
            // Setters clamp before calling this, so assigning 12 to MaximumBouncesCount while it
            // already holds 10 stores nothing and raises nothing.
            if (EqualityComparer<T>.Default.Equals(field, value)) return false;
            field = value;
            OnPropertyChanged(propertyName);
            return true;
        }

        #endregion

        #region Settings

        private int _MaximumBounceCount;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Maximum_Bounces")]
        [LocalizedDescription("The maximum number of bounces for each ray. Higher values result in longer raytrace time.")]
        [DefaultValue(3)]
        [DataMember]
        public int MaximumBouncesCount
        {
            get => _MaximumBounceCount;
            // Clamped to 1 through 10: 0 becomes 1, 15 becomes 10, 4 stays 4.
            set => SetProperty(ref _MaximumBounceCount, value < 1 ? 1 : value > 10 ? 10 : value);
        }

        private int _AntiAliasLevel;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Anti_Aliasing")]
        [LocalizedDescription("Higher values increase image quality and raytrace time.  Use a value of 0 to disable anti-aliasing.")]
        [DefaultValue(5)]
        [DataMember]
        public int AntiAliasingLevel
        {
            get => _AntiAliasLevel;
            // Clamped to 0 through 5, where 0 turns anti-aliasing off per its description; -2
            // becomes 0 and 8 becomes 5.
            set => SetProperty(ref _AntiAliasLevel, value < 0 ? 0 : value > 5 ? 5 : value);
        }

        private bool _DirectIlluminationEnabled;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Enable_Direct_Illumination")]
        [LocalizedDescription("The direct illumination from all specified light sources is ray traced when enabled.")]
        [DefaultValue(true)]
        [DataMember]
        public bool DirectIlluminationEnabled
        {
            get => _DirectIlluminationEnabled;
            set
            {
                // The dependent write happens only on a real change. Turning direct illumination
                // off turns soft shadows off; that setter then sees false and does not call back
                // here, so the mutual updates stop after one step.
                if (SetProperty(ref _DirectIlluminationEnabled, value))
                {
                    if (!_DirectIlluminationEnabled)
                        SoftShadowsEnabled = false;
                }
            }
        }

        private bool _glossinessEnabled;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Enable_Glossy_Surfaces")]
        [LocalizedDescription("Controls the glossy surface feature.")]
        [DefaultValue(true)]
        [DataMember]
        public bool GlossinessEnabled
        {
            get => _glossinessEnabled;
            set => SetProperty(ref _glossinessEnabled, value);
        }

        private bool _SoftShadowsEnabled;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Enable_Soft_Shadows")]
        [LocalizedDescription("Controls the soft shadows feature.")]
        [DefaultValue(false)]
        [DataMember]
        public bool SoftShadowsEnabled
        {
            get => _SoftShadowsEnabled;
            set
            {
                // Turning soft shadows on forces direct illumination on; that setter sees true and
                // leaves soft shadows alone. With the direct-illumination setter, this keeps soft
                // shadows on only while direct illumination is on, for changes made through these
                // setters.
                if (SetProperty(ref _SoftShadowsEnabled, value))
                {
                    if (_SoftShadowsEnabled)
                        DirectIlluminationEnabled = true;
                }
            }
        }

        private int _width;
        ////Pixels.  Use a value of zero to use rendering window width.
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Custom_Image_Width")]
        [LocalizedDescription("Pixels.  Use a value of zero to use rendering window width.")]
        [DefaultValue(0)]
        [DataMember]
        public int Width
        {
            get => _width;
            // Unlike the counts above, no range is enforced on Width or Height.
            set => SetProperty(ref _width, value);
        }

        private int _height;
        //Pixels.  Use a value of zero to use rendering window height.
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Custom_Image_Height")]
        [LocalizedDescription("Pixels.  Use a value of zero to use rendering window height.")]
        [DefaultValue(0)]
        [DataMember]
        public int Height
        {
            get => _height;
            set => SetProperty(ref _height, value);
        }

        private bool _fisheyeEnabled;
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Enable_Fisheye")]
        [LocalizedDescription("Controls fisheye behavior.")]
        [DefaultValue(false)]
        [DataMember]
        public bool FisheyeEnabled
        {
            get => _fisheyeEnabled;
            set => SetProperty(ref _fisheyeEnabled, value);
        }

        private double _FisheyeAngle;
        ////Field of view
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Fisheye_Angle")]
        [LocalizedDescription("Specifies the angle used in the fisheye view, if it is enabled.")]
        [DefaultValue(180d)]
        [DataMember]
        public double FisheyeAngle
        {
            get => _FisheyeAngle;
            // Clamped to 45 through 360: 30 becomes 45, 400 becomes 360.
            set => SetProperty(ref _FisheyeAngle, value < 45d ? 45d : value > 360d ? 360d : value);
        }

        private bool _toneMappingEnabled;

        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Enable_Tone_Mapping")]
        [LocalizedDescription("Determines whether tone mapping is applied to raytraced image.")]
        [DefaultValue(false)]
        [DataMember]
        public bool ToneMappingEnabled
        {
            get => _toneMappingEnabled;
            set => SetProperty(ref _toneMappingEnabled, value);
        }

        private double _ToneMappingCompression;

        ////Compression applied to brightest pixels
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Tone_Mapping_Compression_Level")]
        [LocalizedDescription("Values greater than 1 compress highlights.  Values between 0 and 1 enhance contrast.")]
        [DefaultValue(1d)]
        [DataMember]
        public double ToneMappingCompression
        {
            get => _ToneMappingCompression;
            set
            {
                // The incoming value passes through Bound(0.001, 10d) before the comparison, so
                // the stored value, not the raw input, decides whether anything changed.
                var boundedValue = value.Bound(0.001, 10d);
                if (SetProperty(ref _ToneMappingCompression, boundedValue))
                {
                    // ToneMappingEnabled follows the compression on every real change: exactly 1
                    // turns it off, any other value turns it on. A later direct write to
                    // ToneMappingEnabled stands until the compression changes again.
                    if (_ToneMappingCompression == 1d)
                        ToneMappingEnabled = false;
                    else
                        ToneMappingEnabled = true;
                }
            }
        }

        private bool _texturesEnabled;
        [Browsable(false)]
        public bool TexturesEnabled
        {
            get => _texturesEnabled;
            set => SetProperty(ref _texturesEnabled, value);
        }

        private bool _multiprocessingEnabled;
        [Browsable(false)]
        public bool MultiprocessingEnabled
        {
            get => _multiprocessingEnabled;
            set => SetProperty(ref _multiprocessingEnabled, value);
        }

        private bool _skyDomeEnabled;
        [Browsable(false)]
        public bool SkyDomeEnabled
        {
            get => _skyDomeEnabled;
            set => SetProperty(ref _skyDomeEnabled, value);
        }

        #endregion

        #region Construction And Destruction

        public RaytraceParameters()
        {
            Initialize();
        }

        void Initialize()
        {
            // Defaults go through the setters, so clamping and the coupled writes apply here too;
            // DirectIlluminationEnabled is set true before SoftShadowsEnabled is set false, which
            // leaves both in their default states.
            MaximumBouncesCount = 3;
            AntiAliasingLevel = 5;

            DirectIlluminationEnabled = true;
            GlossinessEnabled = true;
            SoftShadowsEnabled = false;

            Width = 0;
            Height = 0;

            FisheyeAngle = 180d;
            ToneMappingCompression = 1d;
            // TexturesEnabled, MultiprocessingEnabled and SkyDomeEnabled carry no DataMember
            // attribute, so after deserialization they keep the values set here.
            TexturesEnabled = false;
            MultiprocessingEnabled = true;
            SkyDomeEnabled = true;
        }

        #endregion

        void InitializeEventHandlers()
        {
        }

        public override string ToString()
        {
            // Returns an empty string for every instance.
            return "";
        }

        #region Deserialization Event Handlers

        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
            // DataContractSerializer does not run the constructor, so this fills every field with
            // its default first; DataMember values read afterwards go through the same property
            // setters and can override coupled properties set here.
            Initialize();
        }

        [OnDeserialized]
        private void OnDeserializedMethod(StreamingContext context)
        {
            InitializeEventHandlers();
        }
        #endregion
    }
}
