using Valrefen.Core;
using System;
using System.Collections.Generic;
using System.ComponentModel;

using System.Runtime.Serialization;

namespace Valrefen.Revit
{
    /// <summary>
    /// DataContract used to persist results state information to a view's ExtensibleStorage
    /// </summary>
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    [DataContract(Namespace = "")]
    public class ViewResultsInfo
    {
        /// <summary>
        /// The unique identity of the targeted RevitElement
        /// </summary>
        [DataMember]
        public string ViewId { get; set; }

        /// <summary>
        /// The flag to if results are visible or not
        /// </summary>
        [DataMember]
        public bool ResultsVisible { get; set; }

        /// <summary>
        /// The UniqueIds of Family Instances of CalcPoint that are enabled
        /// </summary>
        [DataMember]
        public HashSet<string> EnabledCalcPointInstanceIds { get; set; }

        /// <summary>
        /// The UTC DateTime when was created/updated
        /// </summary>
        [DataMember]
        public DateTime CreatedUtc { get; set; }

        /// <summary>
        /// The location of the Radiance Legend Family Instance placed in the view
        /// </summary>
        [DataMember]
        public Vector3 LegendPlacementLocation { get; set; }

        /// <summary>
        /// This constructor leaves every member at its default: null collection, null location and
        /// DateTime.MinValue for CreatedUtc.
        /// </summary>
        public ViewResultsInfo()
        {
        }
        /// <summary>
        /// Constructor that takes the essential information for this metadata with all CalcPoint visible
        /// </summary>
        /// <param name="viewId"></param>
        /// <param name="resultsVisible"></param>
        public ViewResultsInfo(string viewId, bool resultsVisible) : this(viewId, resultsVisible, new HashSet<string>())
        {
        }

        /// <summary>
        /// Constructor that takes the essential information for this metadata with <paramref name="enabledCalcPointInstanceIds"/> Enabled CalcPoint
        /// </summary>
        /// <param name="viewId"></param>
        /// <param name="resultsVisible"></param>
        /// <param name="enabledCalcPointInstanceIds"></param>
        public ViewResultsInfo(string viewId, bool resultsVisible, HashSet<string> enabledCalcPointInstanceIds) : this(viewId, resultsVisible, enabledCalcPointInstanceIds, null)
        {
        }

        /// <summary>
        /// Constructor that takes the essential information for this metadata with <paramref name="enabledCalcPointInstanceIds"/> Enabled CalcPoint
        /// </summary>
        /// <param name="viewId"></param>
        /// <param name="resultsVisible"></param>
        /// <param name="enabledCalcPointInstanceIds"></param>
        /// <param name="legendPlacementLocation">The location of the Radiance Legend Family Instance placed in the view</param>
        public ViewResultsInfo(string viewId, bool resultsVisible, HashSet<string> enabledCalcPointInstanceIds, Vector3 legendPlacementLocation)
        {
            // ViewId is not checked, so null or empty values are kept as given.
            ViewId = viewId;
            ResultsVisible = resultsVisible;
            // The set is stored as given, not copied, so later changes by the caller show up in
            // this instance.
            EnabledCalcPointInstanceIds = enabledCalcPointInstanceIds;
            // The timestamp is taken when the instance is built, so each new instance for a view
            // gets a fresh time; a deserialized instance keeps the stored value.
            CreatedUtc = DateTime.UtcNow;
            LegendPlacementLocation = legendPlacementLocation;
        }

        public override string ToString()
        {
            return "";
        }

        #region Serialization

        /// <summary>
        /// DataContractSerializer does not run constructors, so members missing from the stored
        /// data stay at their defaults, such as a null EnabledCalcPointInstanceIds and a null
        /// LegendPlacementLocation.
        /// </summary>
        [OnDeserializing]
        private void OnDeserializingMethod(StreamingContext context)
        {
        }

        [OnDeserialized]
        private void OnDeserializedMethod(StreamingContext context)
        {
        }
        #endregion
    }
}
