/*
 * Adds the TM-32 shared parameters to families by running the uploader's AddAllTM32Parameters
 * inside a single transaction. It is restricted to family documents. The shared parameter manager
 * feeds the enhancer, and the enhancer feeds the uploader. All three are created per call, and the
 * manager is disposed when the method returns. Execute maps a successful transaction to Succeeded
 * and a failed one to Cancelled.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Revit;
using Valrefen.Revit.SelectionFilters;
using Microsoft.VisualBasic;
using System;
using System.Windows.Forms;
using ApplicationData = Valrefen.Revit.ApplicationData;
using RevitMessages = Valrefen.Revit.RevitMessages;

namespace ElumTools;

[System.Runtime.Versioning.SupportedOSPlatform("windows")]
[Autodesk.Revit.Attributes.Transaction(TransactionMode.Manual)]
public class TM32Command : ElumToolsTestCommand
{
    public override Result Execute()
    {
        

        if(Doc is null)
        {
            // A missing document returns Failed without showing a message.
            return Result.Failed;
        }

        if (AddParametersToFamilies())
        {
            return Result.Succeeded;
        }
        else 
        {
            return Result.Cancelled;
        }
        
    }

    

    /// <summary>
    /// Returns Succeeded if the manager and enhancer can be constructed for the given document. Any
    /// exception is caught and gives Failed.
    /// </summary>
    public Result CreateIesSharedParameterFile(Document doc)
    {
        try
        {
            using SharedParameterManager sharedParameterManager = new SharedParameterManager(doc);

            SharedParametersEnhancer enhancer = new SharedParametersEnhancer(doc, sharedParameterManager);

            return Result.Succeeded;
        }
        catch (Exception)
        {
            return Result.Failed;
        }

    }

    public bool AddParametersToFamilies()
    {
        using SharedParameterManager sharedParameterManager = new SharedParameterManager(Doc);

        SharedParametersEnhancer enhancer = new SharedParametersEnhancer(Doc, sharedParameterManager);
        FamilyExtraSharedParameterUploader familyManager = new FamilyExtraSharedParameterUploader(enhancer);

        // The manager stays alive until this method returns, so it outlives the transaction that
        // the lambda runs in.
        bool result = RevitTransactionWrapper.InvokeTransaction(Doc, () => familyManager.AddAllTM32Parameters(Doc),
                                                            "Associate TM-32 shared parameters.",
                                                            "Could not associate TM-32 shared parameters.");
        return result;

    }




    /// <summary>
    /// Limits the command to family documents.
    /// </summary>
    protected override ElumToolsCommandAvailability CommandAvailablity => ElumToolsCommandAvailability.FamilyDocument;
}
