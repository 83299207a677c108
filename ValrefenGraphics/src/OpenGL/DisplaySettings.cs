/*
 * Holds the viewer's display options: axes icon and bounding box visibility, background color and
 * gradient, anti-aliasing switch and level, length units, and polygon offset factor and units. It
 * can be serialized as a data contract and raises PropertyChanged whenever one of these values
 * actually changes. Every property setter goes through SetProperty, which stores the value and
 * notifies with the property's name only when the value differs. Update copies all nine values
 * from another instance through those same setters, so listeners get one notification for each
 * value that differed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.ComponentModel;

namespace Valrefen.Graphics.OpenGL
{
    /// <summary>
    /// DataContractSerializer does not run constructors or field initializers on deserialization,
    /// so the defaults below apply only to instances created with new; a member missing from the
    /// data is left at its type's default.
    /// </summary>
    [DataContract(Namespace = "")]
    public class DisplaySettings : INotifyPropertyChanged
    {
        private bool _axesIconVisible = true;
        /// <summary>
        /// Represents the axes icon. False means it won't be visible, true means it will.
        /// </summary>
        [DataMember()]
        public bool AxesIconVisible
        {
            get { return _axesIconVisible; }
            set { SetProperty(ref _axesIconVisible, value); }
        }

        private bool _boundingBoxVisible = false;
        /// <summary>
        /// Represents the bounding box around the scene. False means it won't be visible, true means it will.
        /// </summary>
        [DataMember()]
        public bool BoundingBoxVisible
        {
            get { return _boundingBoxVisible; }
            set { SetProperty(ref _boundingBoxVisible, value); }
        }

        /// <summary>
        /// Opaque white: all four components are 1.0.
        /// </summary>
        private Core.Color4 _backgroundColor = new Core.Color4(1.0, 1.0, 1.0, 1.0);
        /// <summary>
        /// The background color to use, white is default.
        /// </summary>
        [DataMember()]
        public Core.Color4 BackgroundColor
        {
            get { return _backgroundColor; }
            set { SetProperty(ref _backgroundColor, value); }
        }

        private bool _gradientBackgroundEnabled = true;
        /// <summary>
        /// Determines if we show the gradient background.
        /// </summary>
        [DataMember()]
        public bool GradientBackgroundEnabled
        {
            get { return _gradientBackgroundEnabled; }
            set { SetProperty(ref _gradientBackgroundEnabled, value); }
        }

        [DataMember]
        public bool AntiAliasingEnabled
        {
            get { return _antiAliasingEnabled; }
            set { SetProperty(ref _antiAliasingEnabled, value); }
        }

        /// <summary>
        /// The backing field sits below its property, but field initializers run before any
        /// constructor, so the default of true still applies.
        /// </summary>
        private bool _antiAliasingEnabled = true;

        [DataMember]
        public AntiAliasLevel AntiAliasingLevel
        {
            get { return _antiAliasingLevel; }
            set { SetProperty(ref _antiAliasingLevel, value); }
        }
        private AntiAliasLevel _antiAliasingLevel = AntiAliasLevel.Jitter08;

        [DataMember]
        public Core.Units LengthUnits
        {
            get { return _lengthUnits; }
            set { SetProperty(ref _lengthUnits, value); }
        }
        private Core.Units _lengthUnits = Core.Units.Kilometers;

        [DataMember]
        public double PolygonOffsetFactor
        {
            get { return _polygonOffsetFactor; }
            // No range check is made here; any double is stored and reported.
            set { SetProperty(ref _polygonOffsetFactor, value); }
        }
        private double _polygonOffsetFactor = 1.0;

        [DataMember]
        public double PolygonOffsetUnits
        {
            get { return _polygonOffsetUnits; }
            set { SetProperty(ref _polygonOffsetUnits, value); }
        }
        private double _polygonOffsetUnits = 1.0;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName fills in the calling property's name, so setters need not pass it. The
        /// null-conditional invoke skips the event when there are no subscribers.
        /// </summary>
        protected virtual void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        protected bool SetProperty<T>(ref T field, T value, [System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            // An equal value is neither stored nor announced. For example, setting AxesIconVisible
            // to true while it is already true returns false and raises nothing.
            if (EqualityComparer<T>.Default.Equals(field, value)) return false;
            field = value;
            OnPropertyChanged(propertyName);
            return true;
        }

        /// <summary>
        /// copies settings from one DisplaySettings instance to another
        /// </summary>
        /// <param name="settings"></param>
        public void Update(DisplaySettings settings)
        {
            // A null argument throws here, before any value is copied. Each assignment raises its
            // own event, so a listener reacting to one change can see the remaining values still
            // uncopied.
            this.AxesIconVisible = settings.AxesIconVisible;
            this.BoundingBoxVisible = settings.BoundingBoxVisible;
            this.BackgroundColor = settings.BackgroundColor;
            this.GradientBackgroundEnabled = settings.GradientBackgroundEnabled;
            this.AntiAliasingEnabled = settings.AntiAliasingEnabled;
            this.AntiAliasingLevel = settings.AntiAliasingLevel;
            this.LengthUnits = settings.LengthUnits;
            this.PolygonOffsetFactor = settings.PolygonOffsetFactor;
            this.PolygonOffsetUnits = settings.PolygonOffsetUnits;
        }
    }
}
