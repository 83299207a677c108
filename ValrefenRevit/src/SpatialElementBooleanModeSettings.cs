/*
 * Holds the per-category rules that decide how a room or space calculation volume treats
 * intersecting elements, plus the buffer and sliver tolerances that go with them. Four category
 * sets are filled with defaults by Initialize, which both the constructor and the deserialization
 * hook call so that every set is non-null before lookups run. GetElementMode, GetSolidMode and
 * GetMeshMode each turn an element's category into a SpatialElementElementMode by checking those
 * sets in a fixed order, and return None for a null category or an unlisted one. The solid and
 * mesh lookups each read only part of the sets.
 */
using Autodesk.Revit.DB;

using Valrefen.Core;
using Valrefen.Revit.My.Resources;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace Valrefen.Revit
{
    /// <summary>
    /// The empty namespace keeps the serialized element names free of a data contract namespace.
    /// </summary>
    [DataContract(Namespace = "")]
    public class SpatialElementBooleanModeSettings
    {
        #region Members

        /// <summary>
        /// 0.25 in / 12 = 0.0208333 ft; lengths here are in feet, Revit's internal length unit.
        /// </summary>
        private const double OneQuarterInchInFeet = 0.020833;
        /// <summary>
        /// 0.5 in / 12 = 0.0416667 ft.
        /// </summary>
        private const double OneHalfInchInFeet = 0.041667;
        private const double DefaultSliverRemovalAngleTolerance = 30.0;

        #endregion

        #region Serializable Properties

        /// <summary>
        /// DefaultValue is only metadata for designers and does not set the property; the real
        /// starting value comes from Initialize, so the two must be changed together.
        /// </summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Boundary_Buffer))]
        [LocalizedDescriptionAttribute("The buffer of room/space boundary.  Larger values increase the calculation volume around the room/space.")]
        [DefaultValue(OneQuarterInchInFeet)]
        public double BoundaryBuffer { get; set; }

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Lower_Buffer))]
        [LocalizedDescriptionAttribute("The buffer below the room/space.  Larger values increase the calculation volume below the room/space.")]
        [DefaultValue(OneQuarterInchInFeet)]
        public double LowerBuffer { get; set; }

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Upper_Buffer))]
        [LocalizedDescriptionAttribute("The buffer above the room/space.  Larger values increase the calculation volume above the room/space.")]
        [DefaultValue(OneQuarterInchInFeet)]
        public double UpperBuffer { get; set; }

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Sliver_Removal_Distance_Tolerance))]
        [LocalizedDescriptionAttribute("Slivers are caused by calculation volume offsets.  Increase to remove more slivers; decrease to remove fewer slivers.")]
        [DefaultValue(OneHalfInchInFeet)]
        public double SliverRemovalDistanceTolerance { get; set; }

        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Sliver_Removal_Angle_Tolerance))]
        [LocalizedDescriptionAttribute("Slivers are caused by calculation volume offsets.  Decrease to remove more slivers; increase to remove fewer slivers.")]
        [DefaultValue(DefaultSliverRemovalAngleTolerance)]
        public double SliverRemovalAngleTolerance { get; set; }

        /// <summary>
        /// Read by all three lookups; GetMeshMode maps a hit here to IncludeEntireMesh rather than
        /// IncludeEntireElement.
        /// </summary>
        [DataMember]
        [Display(ResourceType = typeof(Resources), Name = nameof(Resources.Include_Entire_Element))]
        [LocalizedDescriptionAttribute("Determines which elements (by category) are entirely included even if they are partially outside the calculation volume (typically includes windows, doors, etc).")]
        [Browsable(false)]
        public HashSet<BuiltInCategory> IncludeEntireElement { get; set; }

        /// <summary>
        /// Checked first by GetElementMode and GetSolidMode, so a category also listed in another
        /// set resolves to RemoveSlivers.
        /// </summary>
        [DataMember]
        [DisplayName("Remove Slivers")]
        [LocalizedDescriptionAttribute("Determines which elements (by category) where slivers are removed from the calculation.  Slivers are created by the offsets to the calculation volume (typically includes walls, floors, ceilings, roofs, etc).")]
        [Browsable(false)]
        public HashSet<BuiltInCategory> RemoveSlivers { get; set; }

        /// <summary>
        /// Read only by GetElementMode and GetMeshMode, after ClipAndReconstructMesh.
        /// </summary>
        [DataMember]
        [DisplayName("Remove Slivers")]
        [LocalizedDescriptionAttribute("Determines which elements (by category) where slivers are removed from the calculation.  Slivers are created by the offsets to the calculation volume (typically includes walls, floors, ceilings, roofs, etc).")]
        [Browsable(false)]
        public HashSet<BuiltInCategory> IncludeEntireMesh { get; set; }

        /// <summary>
        /// Read only by GetElementMode and GetMeshMode, and checked there before IncludeEntireMesh.
        /// </summary>
        [DataMember]
        [DisplayName("Remove Slivers")]
        [LocalizedDescriptionAttribute("Determines which elements (by category) where slivers are removed from the calculation.  Slivers are created by the offsets to the calculation volume (typically includes walls, floors, ceilings, roofs, etc).")]
        [Browsable(false)]
        public HashSet<BuiltInCategory> ClipAndReconstructMesh { get; set; }

        #endregion

        /// <summary>
        /// Reads element.Category directly, so a null element throws; an element without a category
        /// yields None.
        /// </summary>
        public SpatialElementElementMode GetElementMode(Element element)
        {
            return GetElementMode(element.Category);
        }

        /// <summary>
        /// The first set containing the category wins, in the order RemoveSlivers,
        /// IncludeEntireElement, ClipAndReconstructMesh, IncludeEntireMesh; with the defaults,
        /// Walls gives RemoveSlivers, Doors gives IncludeEntireElement and Planting gives
        /// IncludeEntireMesh.
        /// </summary>
        public SpatialElementElementMode GetElementMode(Category category)
        {
            if (category != null)
            {
                // The category's id value is cast straight to the enum; an id matching no entry in
                // any set simply falls through to None.
                var cat = (BuiltInCategory)category.Id.Value;

                if (RemoveSlivers.Contains(cat))
                {
                    return SpatialElementElementMode.RemoveSlivers;
                }
                else if (IncludeEntireElement.Contains(cat))
                {
                    return SpatialElementElementMode.IncludeEntireElement;
                }
                else if (ClipAndReconstructMesh.Contains(cat))
                {
                    return SpatialElementElementMode.ClipAndReconstructMesh;
                }
                else if (IncludeEntireMesh.Contains(cat))
                {
                    return SpatialElementElementMode.IncludeEntireMesh;
                }
            }
            return SpatialElementElementMode.None;
        }

        public SpatialElementElementMode GetSolidMode(Element element)
        {
            return GetSolidMode(element.Category);
        }

        /// <summary>
        /// Only the two solid-related sets are consulted, so with the defaults Planting or
        /// Topography returns None here even though GetElementMode gives them a mode.
        /// </summary>
        public SpatialElementElementMode GetSolidMode(Category category)
        {
            if (category != null)
            {
                var cat = (BuiltInCategory)category.Id.Value;

                if (RemoveSlivers.Contains(cat))
                {
                    return SpatialElementElementMode.RemoveSlivers;
                }
                else if (IncludeEntireElement.Contains(cat))
                {
                    return SpatialElementElementMode.IncludeEntireElement;
                }
            }
            return SpatialElementElementMode.None;
        }

        public SpatialElementElementMode GetMeshMode(Element element)
        {
            return GetMeshMode(element.Category);
        }

        /// <summary>
        /// Mesh sets are checked first, then IncludeEntireElement; with the defaults Doors returns
        /// IncludeEntireMesh and Walls returns None.
        /// </summary>
        public SpatialElementElementMode GetMeshMode(Category category)
        {
            if (category != null)
            {
                var cat = (BuiltInCategory)category.Id.Value;

                if (ClipAndReconstructMesh.Contains(cat))
                {
                    return SpatialElementElementMode.ClipAndReconstructMesh;
                }
                else if (IncludeEntireMesh.Contains(cat))
                {
                    return SpatialElementElementMode.IncludeEntireMesh;
                }
                else if (IncludeEntireElement.Contains(cat))
                {
                    // A category whose whole element is kept also keeps its whole mesh instead of
                    // having it clipped.
                    return SpatialElementElementMode.IncludeEntireMesh;
                }
            }
            return SpatialElementElementMode.None;
        }

        #region Constructors

        public SpatialElementBooleanModeSettings()
        {
            Initialize();
        }

        /// <summary>
        /// Assigns every default and builds fresh sets, replacing any sets already held.
        /// </summary>
        void Initialize()
        {
            BoundaryBuffer = OneQuarterInchInFeet;
            LowerBuffer = OneQuarterInchInFeet;
            UpperBuffer = OneQuarterInchInFeet;
            SliverRemovalDistanceTolerance = OneHalfInchInFeet;
            SliverRemovalAngleTolerance = DefaultSliverRemovalAngleTolerance;

            // The collection expression creates a new empty HashSet for the property.
            RemoveSlivers = [];
            RemoveSlivers.Add(BuiltInCategory.OST_Walls);
            RemoveSlivers.Add(BuiltInCategory.OST_Floors);
            RemoveSlivers.Add(BuiltInCategory.OST_Ceilings);
            RemoveSlivers.Add(BuiltInCategory.OST_Roofs);
            RemoveSlivers.Add((BuiltInCategory)(-2000181));

            IncludeEntireElement = [];
            IncludeEntireElement.Add(BuiltInCategory.OST_LightingFixtures);
            IncludeEntireElement.Add(BuiltInCategory.OST_Windows);
            IncludeEntireElement.Add(BuiltInCategory.OST_Doors);
            IncludeEntireElement.Add(BuiltInCategory.OST_CurtainWallMullions);

            IncludeEntireMesh = [];
            IncludeEntireMesh.Add(BuiltInCategory.OST_Planting);
            IncludeEntireMesh.Add(BuiltInCategory.OST_Entourage);

            ClipAndReconstructMesh = [];
            ClipAndReconstructMesh.Add(BuiltInCategory.OST_Topography);
            ClipAndReconstructMesh.Add(BuiltInCategory.OST_Parking);
        }

        #endregion

        public override string ToString()
        {
            return "";
        }

        #region OnDeserializing

        /// <summary>
        /// DataContractSerializer does not run constructors, so this hook fills defaults before
        /// members are read; without it, data lacking a set member would leave that set null and
        /// every lookup would throw on Contains.
        /// </summary>
        [OnDeserializing]
        void OnDeserializingMethod(StreamingContext context)
        {
            Initialize();
        }

        #endregion

        #region OnDeserialized

        [OnDeserialized]
        void OnDeserializedMethod(StreamingContext context)
        {
        }

        #endregion
    }
}
