/*
 * Groups a luminaire's indoor CIE classification and efficacy rating as localized, described
 * properties, set either to empty defaults or copied from a photometric data object.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using Valrefen.Core;
using Valrefen.Core.Photometry;

namespace Valrefen.Revit
{
    [TypeConverter(typeof(SerializableExpandableObjectConverter))]
    public class PhotometricClassification
    {
        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Indoor_Classification")]
        [LocalizedDescription("Description of Indoor Classification.")]
        public IndoorCieType CieType { get; set; }

        [Display(ResourceType = typeof(My.Resources.Resources), Name = "Luminaire_Efficacy_Rating")]
        [LocalizedDescription("Description of Luminaire Efficacy Rating.")]
        [TypeConverter(typeof(NumericStringTypeConverter))]
        public double LuminaireEfficacyRating { get; set; }

        public PhotometricClassification()
        {
            // The parameterless constructor starts from None and a zero rating.
            this.CieType = IndoorCieType.None;
            this.LuminaireEfficacyRating = 0;
        }

        public PhotometricClassification(PhotometricData data)
        {
            // A null data argument throws a NullReferenceException here, before any property is
            // set.
            this.CieType = data.CieType;
            this.LuminaireEfficacyRating = data.LuminaireEfficacyRating;
        }
    }
}
