namespace Valrefen.Helios
{
    public enum HR_CalculationState
    {
        //
        // Summary:
        //     Rad IrradCalcDaylight Calc
        RadCalcDaylight = 0,
        //
        // Summary:
        //     Rad IrradCalcDirect Calc
        RadCalcDirect = 1,
        //
        // Summary:
        //     Rad IrradCalcSkylight Calc
        RadCalcSkylight = 2,
        //
        // Summary:
        //     Rad IrradCalcExtIndirect Calc
        RadCalcExtIndirect = 3,
        //
        // Summary:
        //     Rad TransferIndirect Calc
        RadTransferIndirect = 4,
        //
        // Summary:
        //     Rad IrradCalcIntIndirect Calc
        RadCalcIntIndirect = 5,
        //
        // Summary:
        //     Rad IrradCalcIndirect Calc
        RadCalcIndirect = 6
    }
}
