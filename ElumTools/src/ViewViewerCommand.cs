/*
 * Collects the elements visible in the active 3D view by exporting it through a CustomExporter
 * with ElementsVisibleInViewExportContext. It shows how many elements were found, converts each to
 * surface geometry, and displays them in an OpenGL viewer dialog. A missing document or view
 * returns Failed, and a non-3D view returns Cancelled. Otherwise the command returns Cancelled
 * after the viewer closes.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;
using Valrefen.Core;
using Valrefen.Graphics;
using Valrefen.Graphics.OpenGL;
using Valrefen.Revit;
using Valrefen.Revit.SelectionFilters;
using Valrefen.UI.OpenGL;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using MessageBox = System.Windows.Forms.MessageBox;
using ViewType = Autodesk.Revit.DB.ViewType;

namespace ElumTools;

[System.Runtime.Versioning.SupportedOSPlatform("windows")]
[Autodesk.Revit.Attributes.Transaction(TransactionMode.ReadOnly)]
public class ViewViewerCommand : ElumToolsTestCommand
{

    public override Result Execute()
    {
        if (Doc is null || 
            ActiveCommandView is null)
        {
            RevitMessages.NullReferenceDetected("Document or ActiveCommandView");
            return Result.Failed;
        }


        // The export below is run only on a View3D. Any other view type stops the command here.
        if (ActiveCommandView is not View3D)
        {
            MessageBox.Show("Active view must be a 3D view.");
            return Result.Cancelled;
        }

        var exportContext = new ElementsVisibleInViewExportContext(
            ActiveCommandView);

        // The exporter is disposed after Export. The collected elements remain available from the
        // export context.
        using (var exporter = new CustomExporter(Doc, exportContext))
        {
            exporter.Export(ActiveCommandView);
        }


        // GetElements is enumerated twice, once for this count and once by the loop below.
        MessageBox.Show("Elements Count:  " + exportContext.GetElements().Count().ToString());

        var surfaceGeos = new List<ISurfaceGeometry>();

        foreach (var element in exportContext.GetElements())
        {

            // Each visible element adds one surface geometry entry.
            surfaceGeos.Add(GeometryParser.CreateSurfacesFromElement(element));
        }


        using (ViewerForm viewerForm = new ViewerForm())
        {
            // The renderer is filled with surfaces before being attached to the viewer. No surface
            // materials are registered.
            var renderer = new Renderer("ViewViewerCommand");
            renderer.AddSurfaces(surfaceGeos);
            viewerForm.Viewer1.ViewRenderer.Renderer = renderer;

            viewerForm.ShowDialog();

        }

        return Result.Cancelled;
    }
}
