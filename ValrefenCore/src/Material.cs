/*
 * Immutable, serializable bundle of four style objects (line, surface, text and surface material)
 * for one element. The constructor stores each argument as given and the properties return them,
 * with no validation or defaulting.
 */
using System.ComponentModel;
using System.Runtime.Serialization;
using Valrefen.Core.Serialization;

namespace Valrefen.Core
{
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class Material
    {
        #region Fields

        /// <summary>
        /// The four fields are serialized under their DataMember names, and the constructor
        /// performs no checks on any of them.
        /// </summary>
        [DataMember(Name = "LineStyle")]
        private LineStyle _LineStyle;

        [DataMember(Name = "SurfaceStyle")]
        private SurfaceStyle _SurfaceStyle;

        [DataMember(Name = "TextStyle")]
        private TextStyle _TextStyle;

        [DataMember(Name = "SurfaceMaterial")]
        private SurfaceMaterial _SurfaceMaterial;

        #endregion // Fields

        #region Constructors

        public Material(LineStyle lineStyle, SurfaceStyle surfaceStyle, TextStyle textStyle, SurfaceMaterial surfaceMaterial)
        {
            this._LineStyle = lineStyle;
            this._SurfaceStyle = surfaceStyle;
            this._TextStyle = textStyle;
            this._SurfaceMaterial = surfaceMaterial;
        }

        #endregion // Constructors

        #region Properties

        public LineStyle LineStyle => _LineStyle;

        public SurfaceStyle SurfaceStyle => _SurfaceStyle;

        public TextStyle TextStyle => _TextStyle;

        public SurfaceMaterial SurfaceMaterial => _SurfaceMaterial;

        #endregion // Properties
    }
}
