/*
 * Declares the mode options; TypeConverter conversion goes through EnumLocalizationConverter.
 */
using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Revit
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum SpatialElementElementMode
    {
        /// <summary>
        /// First member, so it is zero and the default value.
        /// </summary>
        None,
        ClipAndReconstructMesh,
        IncludeEntireMesh,
        RemoveSlivers,
        IncludeEntireElement
    }
}
