/*
 * The constructor builds the name, index, description and report-inclusion controls.
 */
namespace Valrefen.HeliosViewer
{
    partial class AnnualDaylightViewOptionsSettingsEditor
    {
        public AnnualDaylightViewOptionsSettingsEditor()
        {
            InitializeComponent();
        }
    }
}
