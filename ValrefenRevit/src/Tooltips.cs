/*
 * Static helpers that each show a short BasicHint message, mostly with an image and sometimes with
 * an explicit display time in milliseconds. CalculationMode is the one with logic: it builds a
 * title from the mode and the displayed light component, then picks an image by mode, consulting
 * the project's daylighting settings for the daylighting case. For default mode it shows nothing
 * unless only direct light is displayed.
 */
using System;
using System.Drawing;
using System.Runtime.Versioning;
using Valrefen.Core;
using Valrefen.UI;

namespace Valrefen.Revit;

//-------------------------------------------------------------------------------------------------

[SupportedOSPlatform("windows")]
public sealed class Tooltips
{
    /// <summary>
    /// The private constructor blocks instantiation, since every member is static.
    /// </summary>
    private Tooltips () { }

    //---------------------------------------------------------------------------------------------

    public static void CommandNotApplicableWithViewTemplateApplied () => BasicHint.Show("Command not applicable with current View Template applied.", My.Resources.Images.ET_Logo);

    //---------------------------------------------------------------------------------------------

    public static void ModeLockedbyViewTemplate () => BasicHint.Show("Calculation Mode locked by View Template", My.Resources.Images.ET_Logo, TimeSpan.FromMilliseconds(5000));

    //---------------------------------------------------------------------------------------------

    public static void MetricLockedbyViewTemplate () => BasicHint.Show("Calculation Metric locked by View Template", My.Resources.Images.ET_Logo, TimeSpan.FromMilliseconds(5000));

    //---------------------------------------------------------------------------------------------

    public static void LightComponentLockedByViewTemplate () => BasicHint.Show("Light Component locked by View Template", My.Resources.Images.ET_Logo, TimeSpan.FromMilliseconds(5000));

    //---------------------------------------------------------------------------------------------

    public static void CommandNotApplicableWithCategoryHidden (Autodesk.Revit.DB.Category category) => BasicHint.Show("Command not applicable with " + category.Name + " category hidden.", My.Resources.Images.ET_Logo);

    //---------------------------------------------------------------------------------------------

    public static void LayoutAssistantNotApplicableAnnualDaylightSimulation () => BasicHint.Show("Command not applicable with Annual Daylight Simulation enabled.", My.Resources.Images.DaylightingAnnualEnabled_Large, TimeSpan.FromMilliseconds(3500));

    //---------------------------------------------------------------------------------------------

    public static void CalculationMode (CalculationMode mode, Helios.HR_DisplayComponent component, ProjectSettings settings)
    {
        var title = mode.ToResourceString() + " Mode";

        // This line is added before the switch, so any later additions come after it. The
        // Daylighting annual case is the exception, because it replaces the whole title.
        if (component == Helios.HR_DisplayComponent.Direct)
            title += Environment.NewLine + "Direct Only";

        // The image stays null for any mode the switch does not list, and that null is passed to
        // Show.
        Image image = null;

        switch (mode)
        {
            case Valrefen.Revit.CalculationMode.Default:
                // With default mode, every component except Direct returns early with no hint. A
                // hint appears only when the "Direct Only" line was added.
                if (component != Helios.HR_DisplayComponent.Direct)
                    return;
                else
                    image = My.Resources.Images.GeneralUseModeCommand_Large;

                break;

            case Valrefen.Revit.CalculationMode.Emergency:
                image = My.Resources.Images.EmergencyModeCommand_Large;

                // Composite appends a separate line. Direct has already appended its own line, so
                // an emergency title carries one extra line for either component.
                if (component == Helios.HR_DisplayComponent.Composite)
                    title += Environment.NewLine + "Global Illumination";

                break;

            case Valrefen.Revit.CalculationMode.Daylighting:

                // Electric is tested first. If both electric and annual daylight are enabled, the
                // electric image is shown and the mode-based title is kept.
                if (settings.Daylighting.ElectricEnabled)
                {
                    image = My.Resources.Images.DaylightingElectricEnabled_Large;
                }
                else if (settings.Daylighting.AnnualDaylightEnabled)
                {
                    image = My.Resources.Images.DaylightingAnnualEnabled_Large;
                    // Assigning rather than appending discards the mode text and any "Direct Only"
                    // line built above.
                    title = "Annual Daylight Simulation";
                }
                else
                {
                    image = My.Resources.Images.DaylightingEnabled_Large;
                }

                break;

            case Valrefen.Revit.CalculationMode.Horticulture:
                image = My.Resources.Images.HorticultureModeCommand_Large;
                break;
        }

        // No duration is passed here, unlike the locked-by-template hints, which pass 5000 ms.
        BasicHint.Show(title, image);
    }

    //---------------------------------------------------------------------------------------------

    public static void AppliesToAreaBasedPointsOnly () => BasicHint.Show("Applies to area-based points only.");

    //---------------------------------------------------------------------------------------------

    public static void FamilyInstancesDeletedWarning (int count) => BasicHint.Show($"{count} luminaire family instances deleted from project.", My.Resources.Images.ET_Logo);


}


//-------------------------------------------------------------------------------------------------
