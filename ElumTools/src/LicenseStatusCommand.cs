/*
 * Serializes the license held by ApplicationData, together with a version number, and shows the
 * text in a modal dialog. Both base-class requirement flags are overridden to false.
 */
using System;
using System.Reflection;

using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;

using Valrefen.Core.Serialization;
using Valrefen.Licensing;
using Valrefen.Revit;
using Valrefen.UI;

namespace ElumTools
{
    /// <summary>
    /// Command to quickly run a test of an operation.
    /// </summary>
    [global::Autodesk.Revit.Attributes.Transaction(global::Autodesk.Revit.Attributes.TransactionMode.Manual)]
    [global::System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class LicenseStatusCommand
        : ElumToolsTestCommand
    {
        public override Result Execute()
        {
            // Readable JSON is set before serializing so the dialog shows the license in that form.
            ValrefenDataContractSerializer<License> serializor = new ValrefenDataContractSerializer<License>();
            serializor.SerializationMode = Mode.JsonDotNetJson;
            // The version comes from the assembly that defines License, which need not be the
            // assembly running this command.
            Assembly me = typeof(License).Assembly;
            Version ver = me.GetName().Version;
            string val = serializor.Serialize(ver, ApplicationData.License, true);
            string title = $"{ApplicationData.ProductNameFullVersion} License Status";
            // The title fills both of the form's first two arguments, and the form is disposed as
            // soon as ShowDialog returns.
            using (ExceptionForm form = new ExceptionForm(title, title, val))
                form.ShowDialog();

            // Cancelled is returned whatever way the dialog was closed.
            return Result.Cancelled;
        }

        protected override bool RequiresLicense => false;

        protected override bool RequiresValidatedDocument => false;
    }
}
