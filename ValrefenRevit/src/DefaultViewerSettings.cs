/*
 * Stores the values the Calculation Viewer starts from (point size factor, point font and point
 * color) and records in EditTime the UTC time of the latest change. Each of the three property
 * setters stamps EditTime, so editing any one of them updates it. Initialize sets the defaults
 * through those setters and then stamps EditTime once more. It runs from the constructor and from
 * the OnDeserializing hook, after which the stored values, EditTime among them, are applied.
 */
using Valrefen.Core;
using Valrefen.Revit.My.Resources;
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Drawing;
using System.Runtime.Serialization;
using Color = System.Drawing.Color;

namespace Valrefen.Revit {

    /// <summary>
    /// Defines default configuration values that should be used when viewing Calcs in the Calc Viewer window.
    /// </summary>
    [DataContract(Namespace = "")]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class DefaultViewerSettings {

        /// <summary>
        /// Assigning this field directly would skip both the clamping and the EditTime stamp.
        /// </summary>
        private double _CalcPointsSizeFactor;
        [DataMember(Name = nameof(CalcPointsSizeFactor))]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Calc_Point_Size_Factor))]
        [DefaultValue(1d)]
        [LocalizedDescription("Default size used for calculation points in the Calculation Viewer.")]
        public double CalcPointsSizeFactor {
            get => _CalcPointsSizeFactor;
            // Values above 10 become 10, values from 0 to 10 are kept as given, and any negative
            // value becomes 0.05; for example 12 gives 10, 0 stays 0 and -3 gives 0.05.
            set {
                if (value > 10) { _CalcPointsSizeFactor = 10; }
                else if (value < 0) {
                    _CalcPointsSizeFactor = 0.05;
                }
                else { _CalcPointsSizeFactor = value; }
                // The stamp happens even when the stored value ends up unchanged, such as when 15
                // is clamped to an existing 10.
                EditTime = DateTime.UtcNow;
            }
        }

        private FontSettings _CalcPointsTextStyle;
        [DataMember(Name = nameof(CalcPointsTextStyle))]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Calc_Point_Font))]
        [LocalizedDescription("Default font used for calculation points in the Calculation Viewer.")]
        public FontSettings CalcPointsTextStyle {
            get => _CalcPointsTextStyle;
            set {
                _CalcPointsTextStyle = value;
                EditTime = DateTime.UtcNow;
            }
        }

        private Color _CalcPointsColor;
        [DataMember(Name = nameof(CalcPointsColor))]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Calc_Point_Color))]
        [LocalizedDescription("Default color used for calculation points in the Calculation Viewer.")]
        public Color CalcPointsColor {
            get => _CalcPointsColor;
            set {
                _CalcPointsColor = value;
                EditTime = DateTime.UtcNow;
            }
        }

        /// <summary>
        /// By default the data contract orders members alphabetically, so EditTime is read after
        /// the three CalcPoints members. Their setters stamp the load time, and the stored EditTime
        /// then replaces it. If the data lacks EditTime, the object reports the time it was loaded.
        /// </summary>
        [DataMember]
        public DateTime EditTime { get; set; }

        public DefaultViewerSettings() => Initialize();

        void Initialize() {
            CalcPointsSizeFactor = 1;
            CalcPointsTextStyle = new FontSettings("Courier New", 1d);
            // The three-argument FromArgb sets alpha to 255, so this is opaque black.
            CalcPointsColor = Color.FromArgb(0, 0, 0);
            EditTime = DateTime.UtcNow;
        }

        /// <summary>
        /// Initialize runs before the members are read because the serializer does not call the
        /// constructor; members missing from the data keep these defaults.
        /// </summary>
        [System.Runtime.Serialization.OnDeserializing]
        void OnDeserializingMethod(System.Runtime.Serialization.StreamingContext context) {
            Initialize();
        }

        [System.Runtime.Serialization.OnDeserialized]
        void OnDeserializedMethod(System.Runtime.Serialization.StreamingContext context) { }

        /// <summary>
        /// Empty text keeps the object's own row label blank.
        /// </summary>
        public override string ToString() => "";

    }
}
