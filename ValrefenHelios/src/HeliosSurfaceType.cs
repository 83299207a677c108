/*
 * Classifies surfaces by sidedness, interior or exterior placement and special roles. Values are
 * not in declaration order, and several exterior variants sit 10 above their interior ones, e.g.
 * SingleSided 1 and SingleSidedExterior 11, or SingleSidedDfo 5 and SingleSidedExteriorDfo 15.
 */
namespace Valrefen.Helios
{
    public enum HeliosSurfaceType
    {
        SingleSided = 1,
        DoubleSided = 2,
        SingleSidedExterior = 11,
        DoubleSidedExterior = 12,
        SingleSidedDfo = 5,
        DougbleSidedDfo = 6,
        SingleSidedExteriorDfo = 15,
        DoubleSidedExteriorDfo = 16,
        InteriorDielectric = 13,
        ExteriorDielectric = 14,
        DaylightTransitionWindowClear = 3,
        DaylightTransitionWindowDiffuse = 19,
        DaylightTransitionOpening = 4,
        SingleSidedInteriorPlaceHolder = 7,
        DoubleSidedInteriorPlaceHolder = 8,
        SingleSidedExteriorPlaceHolder = 17,
        DoubleSidedExteriorPlaceHolder = 18,
        InteriorBillboard = 20,
        ExteriorBillboard = 9,
        BillboardShadow = 10
    }
}
