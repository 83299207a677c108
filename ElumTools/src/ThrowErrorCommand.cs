/*
 * Exercises the error reporting paths. It throws and catches a test exception, reports it as a
 * file-access failure on the shared parameters file, and then returns whatever
 * RevitMessages.TestGenericException returns. The command opts out of license and document
 * validation.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Valrefen.Core;
using Valrefen.Revit;
using System;
using System.Windows.Forms;

namespace ElumTools;

[System.Runtime.Versioning.SupportedOSPlatform("windows")]
[Autodesk.Revit.Attributes.Transaction(TransactionMode.ReadOnly)]
public class ThrowErrorCommand : ElumToolsTestCommand
{
    public override Result Execute()
    {
        
        TestFileAccessExceptionException();
        
        // This calls RevitMessages.TestGenericException, not the private method of the same name
        // below.
        return RevitMessages.TestGenericException();
       
    }

    protected override bool RequiresLicense => false;

    protected override bool RequiresValidatedDocument => false;

    /// <summary>
    /// Throws and catches a test exception, then shows and logs it with a two-part message. The
    /// supplementary text ends with a new GUID, so each run produces different text. The returned
    /// dialog tuple is ignored.
    /// </summary>
    Result TestGenericException()
    {
        try
        {
            throw new Exception("This is a test exception.");
        }
        catch (Exception ex)
        {
            string msg = "This is a multiline test message for the test exception (line 1).";
            string supp = "This is line 2.";
            supp += Environment.NewLine + "This is line 3 and is unique:  " + Guid.NewGuid().ToString();
            Tuple<TaskDialogResult, bool> tuple = RevitMessages.ShowAndLogException(msg, supp, ex);
        }
        return Result.Cancelled;
    }

    void TestFileAccessExceptionException()
    {
        try
        {
            throw new Exception("Test file access exception");
        }
        catch (Exception ex)
        {
            // No file is actually accessed. The shared parameters file info only supplies the
            // details for the message.
            var fileInfo = ApplicationData.SharedParametersFileInfo;
            RevitMessages.FileAccessException(fileInfo, ex);
        }
    }
}
