/*
 * Builds the add-in's Revit ribbon. Tabs are found or created directly on the WPF ribbon control.
 * Panels are added to a tab and wrapped into Revit API RibbonPanel objects through reflection.
 * Push buttons take their label and tooltip from ribbon resources, their images from image
 * resources with default fallbacks, and their contextual help from a help id. Get a tab first and
 * pass it to CreateRibbonPanel_JRS. Each CreatePushButton overload builds its data through
 * CreatePushButtonData and attaches the button to a panel, split button or pulldown.
 */
using Autodesk.Revit.UI;
using Autodesk.Windows;
using ElumTools.Properties;
using Valrefen.Core;
using Valrefen.Graphics;
using Valrefen.Revit;
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Versioning;
using System.Windows.Media;
using RibbonResources = ElumTools.Properties.RibbonResources;
using RibbonTab = Autodesk.Windows.RibbonTab;
using RibbonPanel = Autodesk.Revit.UI.RibbonPanel;
using RibbonItem = Autodesk.Revit.UI.RibbonItem;

namespace ElumTools.Extensions.RibbonUI
{
    [SupportedOSPlatform("windows")]
    public static class RevitRibbonUI
    {
        public static RibbonTab CreateRibbonTab_JRS(this UIControlledApplication application, string tabName)
        {
            var wpfControl = UIFramework.RevitRibbonControl.RibbonControl;
            if (wpfControl == null) { throw new NullReferenceException("Unable to acquire ribbon control."); }
            // Tabs are matched by Name, with null treated as an empty string, so calling this
            // again with the same name returns the existing tab instead of adding a duplicate.
            foreach (Autodesk.Windows.RibbonTab t in wpfControl.Tabs)
            {
                if ((tabName ?? "") == (t.Name ?? "")) { return t; }
            }
            var retValue = new Autodesk.Windows.RibbonTab();
            // Spaces become underscores, so "My Tools" gets the Id "TAB_My_Tools". Panel ids are
            // built from this Id.
            retValue.Id = "TAB_" + tabName.Trim().Replace(" ", "_");
            retValue.Title = tabName;
            retValue.IsVisible = true;
            retValue.Name = tabName;
            wpfControl.Tabs.Add(retValue);
            return retValue;
        }

        public static RibbonPanel CreateRibbonPanel_JRS(this UIControlledApplication application, RibbonTab tab, string panelName)
        {

            if (tab == null) { throw new NullReferenceException("Cannot add panel " + panelName + " to tab that does not exist."); }
            if (string.IsNullOrEmpty(panelName)) { throw new Exception("Invalid panel name:  " + panelName); }
            // Duplicate panel names on one tab are rejected with an exception rather than reused,
            // unlike tabs.
            if (tab.Panels.Any(aPanel => (aPanel.Source.Name ?? "") == (panelName ?? "")))
            {
                throw new Exception("Panel already exists:  " + panelName);
            }
            var source = new Autodesk.Windows.RibbonPanelSource();
            var retValuePanel = new Autodesk.Windows.RibbonPanel { Source = source };
            var retValue = UIPanel(retValuePanel, tab.Id);
            // Returning here happens before the panel is added, so a failed wrapper leaves the tab
            // unchanged.
            if (retValue is null) { return null; }
            retValuePanel.Source.Name = panelName;
            retValuePanel.Source.Title = panelName;
            // For example, panel "Lighting" on tab "TAB_My_Tools" gets the Id
            // "TAB_My_Tools_Lighting".
            retValuePanel.Source.Id = tab.Id + "_" + panelName;
            tab.Panels.Add(retValuePanel);
            return retValue;
        }

        /// <summary>
        /// Creates the Revit API panel by invoking its non-public (Autodesk.Windows.RibbonPanel,
        /// string) instance constructor. Any failure, including a missing constructor, yields null.
        /// </summary>
        private static RibbonPanel UIPanel(Autodesk.Windows.RibbonPanel panel, string id)
        {
            try
            {
                var ribbonPanelType = typeof(RibbonPanel);
                var types = new Type[] { typeof(Autodesk.Windows.RibbonPanel), typeof(string) };
                var ctor = ribbonPanelType.GetConstructor(BindingFlags.NonPublic | BindingFlags.Instance, null, types, null);
                return (RibbonPanel)ctor.Invoke(new object[] { panel, id });
            }
            catch (Exception) { return null; }

        }

        public static PushButtonData CreatePushButtonData(string className, string text, string toolTip, ElumToolsHelpId helpTopicId)
        {
            // Text that contains the product name id is used as given. Other text is treated as a
            // resource key and replaced by its localized string.
            if (!text.Contains(ApplicationData.ProductNameId) 
                && GetResource(text) is not null) 
            {
                text = GetResource(text);
            }

            if (toolTip is not null && !toolTip.Contains(ApplicationData.ProductNameId)) 
                toolTip = ElumTools.Properties.RibbonResources.ResourceManager.GetString(toolTip);

            PushButtonData data = AddPushButtonData(className, text, toolTip, helpTopicId);
            data = AddPushButtonImages(className, data);
            return data;
        }

        private static PushButtonData AddPushButtonData(string className, string text, string toolTip, ElumToolsHelpId helpTopicId)
        {
            // The class name, prefixed with the assembly name and a dot, serves as both the
            // command class and the availability class. A "|" in the label becomes a line break.
            PushButtonData data = new(className, WrapButtonText(text), AssemblyData.Location, AssemblyData.Name + "." + className)
            {
                AvailabilityClassName = AssemblyData.Name + "." + className,
                ToolTip = toolTip.EmptyIfNull()
            };
            data.SetContextualHelp(helpTopicId);
            return data;
        }

        private static PushButtonData AddPushButtonImages(string className, PushButtonData data)
        {
            try
            {
                // The images are looked up as className + "_Small" and className + "_Large". Each
                // image that is missing, and both images after an exception, fall back to the
                // DefaultCommand images.
                data.Image = GetRibbonButtonImage(className + "_Small");
                data.LargeImage = GetRibbonButtonImage(className + "_Large");
                if (data.Image is null) data.Image = GetRibbonButtonImage("DefaultCommand_Small");
                if (data.LargeImage is null) data.LargeImage = GetRibbonButtonImage("DefaultCommand_Large");
            }
            catch (Exception)
            {
                data.Image = GetRibbonButtonImage("DefaultCommand_Small");
                data.LargeImage = GetRibbonButtonImage("DefaultCommand_Large");
            }
            return data;
        }

        public static PushButton CreatePushButton(this RibbonPanel panel, string className, string text, string toolTip, ElumToolsHelpId helpTopicId)
        {
            var data = CreatePushButtonData(className, text, toolTip, helpTopicId);
            var button = (PushButton)panel.AddItem(data);
            return button;
        }

        public static PushButton CreatePushButton(this SplitButton splitButton, string className, string text, string tooltip, ElumToolsHelpId helpTopicId)
        {
            var data = CreatePushButtonData(className, text, tooltip, helpTopicId);
            return splitButton.AddPushButton(data);
        }

        public static PushButton CreatePushButton(this PulldownButton pullDownButton, string className, string text, string tooltip, ElumToolsHelpId helpTopicId)
        {
            var data = CreatePushButtonData(className, text, tooltip, helpTopicId);
            return pullDownButton.AddPushButton(data);
        }

        public static object GetRibbonButtonImage(string resourceKey)
        {
            // Without WPF (Mono) the ribbon takes the resource image itself.
            var image = ElumTools.Resources.Images.ResourceManager.GetObject(resourceKey) as System.Drawing.Image;
            // The raw System.Drawing.Image is returned when the key is not found or when
            // PresentationCore's ImageSource type cannot be resolved. Otherwise it is converted,
            // which is why the return type is object.
            if (image is null || Type.GetType("System.Windows.Media.ImageSource, PresentationCore") is null) { return image; }
            return ToImageSource(image);
        }

        private static object ToImageSource(System.Drawing.Image image)
        {
            // The drawing image is disposed once it has been converted, so callers must not reuse
            // it.
            using (image) { return image.ToImageSource(); }
        }

        public static string WrapButtonText(string text)
        {
            // For example, "Batch|Calculate" becomes two lines, "Batch" and "Calculate".
            var retValue = text.Replace("|", Environment.NewLine);
            return retValue;
        }

        public static void SetContextualHelp(this RibbonItem item, ElumToolsHelpId helpTopicId)
        {

            // ElumToolsHelpId.None leaves the item without contextual help.
            if (helpTopicId != ElumToolsHelpId.None)
            {
                item.SetContextualHelp(ApplicationData.GetRevitContextualHelp(helpTopicId));
            }
        }

        public static void SetContextualHelp(this RibbonItemData data, ElumToolsHelpId helpTopicId)
        {
            if (helpTopicId != ElumToolsHelpId.None)
            {
                data.SetContextualHelp(ApplicationData.GetRevitContextualHelp(helpTopicId));
            }
        }

        public static string GetResource(this string text)
        {
            // The lookup uses the culture from EnumResourceConverterModule. An unknown key returns
            // the key itself.
            return RibbonResources.ResourceManager.GetString(text, EnumResourceConverterModule.Culture) ?? text;
        }

    }
}
