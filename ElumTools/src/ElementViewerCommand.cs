/*
 * Renders the currently selected elements in an OpenGL viewer. The user first chooses solids,
 * meshes or both, and then whether surfaces with invalid materials are kept. Each element is
 * parsed into surface data with those choices, added to a single renderer, and the renderer is
 * attached to a modal viewer form. An empty selection ends the command as cancelled without
 * showing any dialog.
 */
using System;
using System.Linq;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

using Valrefen.Core;
using Valrefen.Graphics.OpenGL;
using Valrefen.Revit;
using Valrefen.UI;

using Element = Autodesk.Revit.DB.Element;
using Revit = Autodesk.Revit;

namespace ElumTools
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
   
    [Transaction(TransactionMode.Manual)]
    public class ElementViewerCommand : ElumToolsTestCommand
    {
        

        public override Result Execute()
        {
            if (UIDoc == null || UIDoc.Document == null)
            {
                RevitMessages.NullReferenceDetected(nameof(UIDocument) + " or " + nameof(Document));
                return Result.Failed;
            }
            // Uses the existing selection rather than prompting, so the user must select elements
            // before running the command.
            var elements = UIDoc.Document.GetElementsFromIds(UIDoc.Selection.GetElementIds());
            if (elements != null && elements.Count() > 0)
            {
                Renderer renderer = new("Element Viewer");

                // Defaults give solids only; they stay in force if the dialog returns a result
                // that matches no case below.
                bool solids = true;
                bool meshes = false;

                bool includeSurfacesWithInvalidMaterials = false;
                Valrefen.UI.TaskDialog td = new("Solid & Meshes", new Valrefen.UI.TaskDialogItemBase[]
                {
                    new Valrefen.UI.TaskDialogButton("Solids Only", "Default"),
                    new Valrefen.UI.TaskDialogButton("Meshes Only"),
                    new Valrefen.UI.TaskDialogButton("Solids && Meshes")
                });
                // CommandLink1 to CommandLink3 map to the three buttons in the order they are
                // listed.
                switch (td.Show())
                {
                    case Valrefen.UI.TaskDialogResult.CommandLink1:
                        solids = true;
                        meshes = false;
                        break;

                    case Valrefen.UI.TaskDialogResult.CommandLink2:
                        solids = false;
                        meshes = true;
                        break;

                    case Valrefen.UI.TaskDialogResult.CommandLink3:
                        solids = true;
                        meshes = true;
                        break;
                }


                td = new("Materials", new Valrefen.UI.TaskDialogItemBase[]
                {
                    new Valrefen.UI.TaskDialogButton("Ignore surfaces with invalid materials.", "Default"),
                    new Valrefen.UI.TaskDialogButton("Include surfaces with invalid materials.", "Meshes do not have valid materials.")
                });
                // The second button's note records that meshes carry no valid materials. Choosing
                // meshes only while ignoring invalid materials may therefore leave little
                // geometry.
                switch (td.Show())
                {
                    case Valrefen.UI.TaskDialogResult.CommandLink1:
                        includeSurfacesWithInvalidMaterials = false;
                        break;

                    case Valrefen.UI.TaskDialogResult.CommandLink2:
                        includeSurfacesWithInvalidMaterials = true;
                        break;
                }

                Valrefen.Core.SurfaceGeometry3 surfaceData;

                foreach (Element e in elements)
                {
                    // The same flags apply to every element in the selection.
                    surfaceData = GeometryParser.CreateSurfacesFromElement(e,
                                                                            null,
                                                                            solids,
                                                                            meshes,
                                                                            includeSurfacesWithInvalidMaterials);



                    // All elements accumulate in one renderer, so they appear together in a single
                    // viewer.
                    renderer.AddSurfaces(surfaceData);

                }
                using Valrefen.UI.OpenGL.ViewerForm form = new();
                
                // The renderer is attached before ShowDialog so the viewer has the surfaces when
                // it opens.
                form.Viewer1.ViewRenderer.Renderer = renderer;

                form.ShowDialog();






                return Result.Succeeded;
            }
            else
            {
                return Result.Cancelled;
            }
        }

    }
}
