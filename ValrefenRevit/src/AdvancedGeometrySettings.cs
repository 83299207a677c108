using Valrefen.Core;
using static Valrefen.Core.RegionBoolean;
using Valrefen.Graphics;
using Valrefen.UI;
using Valrefen.Revit.My.Resources;
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Revit
{
    /// <summary> Advanced settings for geometry detail and meshing. </summary>
    [DataContract(Namespace = "")]
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class AdvancedGeometrySettings
    {

        #region  Settings 

        #region Geometry 

        /// <summary>Determines how geometry is included in the calculations.</summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Geometry_Level_of_Detail")]
        [LocalizedDescription("Determines how geometry is included in the calculations.  Geometry that was not created with different levels of detail will not be affected by this setting.")]
        [DefaultValue(typeof(GeometryDetailLevel), "Fine")]
        public GeometryDetailLevel GeometryDetailLevel { get; set; }

        private double _TriangulationLevelOfDetail;
        /// <summary>Determines how detailed the meshed objects (pipes, families) are.</summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Trianglulation_Level")]
        [LocalizedDescription("Triangulation_Level_Description")]
        [DefaultValue(0.5)]
        public double TriangulationLevelOfDetail
        {
            get { return _TriangulationLevelOfDetail; }
            // Values above 1 become 1.0 and negatives become 0.0, except exactly -1, which is
            // stored as is. For example 1.7 is stored as 1.0, -0.3 as 0.0, and -1 stays -1, so
            // anything reading this property must accept -1 as well as the range 0 to 1.
            set { if (value > 1) { _TriangulationLevelOfDetail = 1.0; } else if (value < 0 && value != -1) { _TriangulationLevelOfDetail = 0.0; } else { _TriangulationLevelOfDetail = value; } }
        }

        /// <summary>Surfaces that have a boundary less than this value will be skipped over.</summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Minimum_Area")]
        [LocalizedDescription("Surfaces with a boundary area less than the specified area will be excluded from the calculation.")]
        [DefaultValue(0.000001)]
        public double MinimumArea { get; set; }

        /// <summary>Surfaces must have an area greater than this value to be subdivided during meshing.</summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Minimum_Meshing_Area")]
        [LocalizedDescription("Only surfaces with a boundary area greater than or equal to the specified area will be assigned a valid patch/element level.  All other surfaces will be assigned a patch/element level of 0/0 (one patch, one element).")]
        [DefaultValue(1d)]
        public double MinimumMeshingArea { get; set; }

        /// <summary>Surfaces must have a ratio less than this value to be subdivided during meshing.</summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Maximum_Meshing_Ratio")]
        [LocalizedDescription("Only surfaces with a ratio less than or equal to the specified ratio will be assigned a valid patch/element level.  All other surfaces will be assigned a patch/element level of 0/0 (one patch, one element).")]
        [DefaultValue(400d)]
        public double MaximumMeshingRatio { get; set; }

        /// <summary>This value affects the number of patches per surface.</summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Patch_Level_Factor")]
        [LocalizedDescription("Affects inital patch level.  Larger values increase the number of patches per surface.  Smaller values decrease the number of patches per surface.")]
        [DefaultValue(0.25)]
        public double PatchLevelFactor { get; set; }

        /// <summary>This value affects the number of patches per surface.</summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Patch_Level_Offset")]
        [LocalizedDescription("Affects inital patch level.  Positive values increase the number of patches per surface.  Negative values decrease the number of patches per surface.")]
        [DefaultValue(0d)]
        public double PatchLevelOffset { get; set; }

        /// <summary>This value affects the number of surfaces meshed with no elements.</summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Element_Level_Tolerance")]
        [LocalizedDescription("Affects initial element level.  Larger values increase the number of surfaces with a zero element level.  Smaller values decrease the number of surfaces with a zero element level.")]
        [DefaultValue(4d)]
        public double ElementLevelTolerance { get; set; }

        #endregion

        #region Originals 

        /// <summary>Determines how complex polygon merging is handled.</summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = "Polygon_Merging_Mode")]
        [LocalizedDescription("Determines how polygons are merged.  Do not change this setting unless told to do so by Contoso Support.")]
        [DefaultValue(typeof(RegionBooleanMode), "PolyBoolean")]
        public RegionBooleanMode PolygonMergingMode { get; set; }
        #endregion

        #endregion

        #region Initialization 

        /// <summary> Construct the object. </summary>
        public AdvancedGeometrySettings()
        {
            Initialize();
        }

        /// <summary>
        /// Sets every member to the value named in its DefaultValue attribute. Keep the two in step
        /// when a default changes, because the attribute assigns nothing itself.
        /// </summary>
        private void Initialize()
        {
            GeometryDetailLevel = GeometryDetailLevel.Fine;
            // Goes through the clamping setter; 0.5 lies inside 0 to 1 and is stored unchanged.
            TriangulationLevelOfDetail = 0.5;
            // Math.Pow(10, -6) is 0.000001, the same value as the DefaultValue attribute on
            // MinimumArea.
            MinimumArea = Math.Pow(10, -6);
            MinimumMeshingArea = 1;
            MaximumMeshingRatio = 400;
            PatchLevelFactor = 0.25;
            PatchLevelOffset = 0;
            ElementLevelTolerance = 4;
            PolygonMergingMode = RegionBooleanMode.PolyBoolean;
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
            // DataContractSerializer creates the object without running the constructor, so
            // defaults are set here first. Any member missing from the stored data then keeps its
            // default instead of zero, and members that are present overwrite it.
            Initialize();
        }

        [OnDeserialized]
        void OnDeserializedMethod(StreamingContext context)
        {
        }
        #endregion


    }
}
