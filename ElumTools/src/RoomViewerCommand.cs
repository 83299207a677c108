/*
 * Lets the user pick a room or MEP space, computes its solid with finish boundaries, parses every
 * furniture instance whose geometry meets that solid, and shows the collected surfaces in an
 * OpenGL viewer dialog. Furniture geometry reaches the command only through the parser's
 * ParseSolid event. The handler intersects each solid with the room solid and colours the pieces
 * blue or red by material id. The room's own surfaces are reversed and coloured green. Order
 * matters here: SpatialElementSolid must be set before the Parser property hooks the event and
 * parsing begins, because the handler reads it.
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
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ViewType = Autodesk.Revit.DB.ViewType;

namespace ElumTools;

[System.Runtime.Versioning.SupportedOSPlatform("windows")]
[Autodesk.Revit.Attributes.Transaction(TransactionMode.ReadOnly)]
public class RoomViewerCommand : ElumToolsTestCommand
{
    /// <summary>
    /// Both the event handler and Execute append to this list. Furniture surfaces arrive during
    /// parsing and room surfaces afterwards, so furniture comes first in the list.
    /// </summary>
    List<Surface3> ResultSurfaces = new List<Surface3>();

    /// <summary>
    /// These ids are the material keys that ShowSurfaces registers colour styles under.
    /// </summary>
    string RedId = "Red";
    string GreenId = "Green";
    string BlueId = "Blue";


    private Valrefen.Revit.GeometryParser _Parser;

    private Autodesk.Revit.DB.Solid SpatialElementSolid;


    /// <summary>
    /// The setter detaches Parser_ParseSolid from the old parser before attaching it to the new
    /// one, so replacing the parser never leaves the handler subscribed twice or on a stale parser.
    /// Both accessors lock on the instance.
    /// </summary>
    private GeometryParser Parser
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        get
        {
            return _Parser;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            GeometryParser parser = _Parser;
            if (parser != null)
            {
                parser.ParseSolid -= Parser_ParseSolid;
            }

            _Parser = value;
            parser = _Parser;
            if (parser != null)
            {
                parser.ParseSolid += Parser_ParseSolid;
            }
        }
    }

    private SpatialElement SelectSpatialElement()
    {
        // The filter limits picking to rooms and MEP spaces.
        var filter1 = new CategoryFilter(new BuiltInCategory[] { BuiltInCategory.OST_Rooms, BuiltInCategory.OST_MEPSpaces });
        Reference reference = UIDoc.Selection.PickObject(ObjectType.Element, filter1, "Select a room/space...");

        SpatialElement spatialElement = (SpatialElement)(object)UIDoc.Document.GetElement(reference);
        return spatialElement;
    }
      
    public override Result Execute()
    {
        
        if (Doc == null || UIDoc == null)
        {
            RevitMessages.NullReferenceDetected("Document or UIDocument");
            return Result.Failed;
        }

        SpatialElement spatialElement = SelectSpatialElement();

        
        if (spatialElement == null)
        {
            RevitMessages.UserCancelledOperation();
            return Result.Cancelled;
        }
        
        
        SpatialElementBoundaryOptions spatialElementBoundaryOptions = new SpatialElementBoundaryOptions();
        // Finish measures the boundaries at wall finish faces. The same options drive the geometry
        // calculator below.
        spatialElementBoundaryOptions.SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Finish;

        Surface3 spat1 = GeometryParser.CreateSurfaceFromBoundarySegments(spatialElement.GetBoundarySegments(spatialElementBoundaryOptions));

        SpatialElementGeometryCalculator calculator = new SpatialElementGeometryCalculator(
            Doc,
            spatialElementBoundaryOptions);

        SpatialElementGeometryResults results =
          calculator.CalculateSpatialElementGeometry(
            spatialElement);

        // This solid serves twice: as the collector's intersection filter and as the first operand
        // of every boolean intersection in Parser_ParseSolid.
        SpatialElementSolid = results.GetGeometry();
        
        // The detail level comes from application settings and is cast to ViewDetailLevel.
        Options options = new Options()
        {
            DetailLevel = (ViewDetailLevel)Valrefen.Revit.ApplicationData
                                                 .Settings.Calculation.AdvancedGeometry
                                                 .GeometryDetailLevel,
            ComputeReferences = true
        };
       

        // Assigning through the property subscribes Parser_ParseSolid, so this must happen before
        // ParseElement is called.
        Parser = new GeometryParser(options);

        using (FilteredElementCollector instances = new FilteredElementCollector(spatialElement.Document))
        {
            // Together these filters keep only family instances in the furniture category whose
            // geometry intersects the room solid.
            instances.OfClass(typeof(FamilyInstance));
            instances.WherePasses(new ElementIntersectsSolidFilter(SpatialElementSolid));
            instances.OfCategory(BuiltInCategory.OST_Furniture);
            

            foreach (Element item in instances)
            {
                // Nothing is returned here. Surfaces reach ResultSurfaces only through the
                // ParseSolid handler.
                Parser.ParseElement(item);
            }

        }

        var surfaces1 = GetSolidSurfaces(SpatialElementSolid, spatialElement.Document).Surfaces;


        // Select is lazy, so the reverse and material steps run only when AddRange enumerates the
        // sequence.
        surfaces1 = surfaces1.Select(x => x.Reverse());

        surfaces1 = surfaces1.Select(surface => surface.WithMaterialId(GreenId));

        ResultSurfaces.AddRange(surfaces1);

        ShowSurfaces(ResultSurfaces);

        return Result.Succeeded;

    }


    private Surface3 gm(Surface3 surface) => surface.WithMaterialId(GreenId);

    /// <summary>
    /// Intersects each parsed furniture solid with the room solid, so only the part inside the room
    /// is kept. Any exception is logged and the solid is skipped, so the error does not propagate
    /// to the parser.
    /// </summary>
    void Parser_ParseSolid(Solid solid)
    {
        try
        {
            Solid intersectedSolid = BooleanOperationsUtils.ExecuteBooleanOperation(
                this.SpatialElementSolid, 
                solid, 
                BooleanOperationsType.Intersect);

            var surfaces = GetSolidSurfaces(intersectedSolid, this.Doc).Surfaces;
            // A parsed material id whose Value is greater than 0 gives blue. Zero or a negative
            // value gives red.
            surfaces = surfaces.Select(surface => surface.WithMaterialId(
                                                  GeometryParser.GetMaterialId(surface.MaterialId).Value > 0
                                                      ? BlueId
                                                      : RedId));
            ResultSurfaces.AddRange(surfaces);
        }
        catch (Exception ex)
        {

            ex.Log("Could not intersect solids.");
        }
        
    }


    /// <summary>
    /// Builds surface geometry from the solid, passing the document title as the second argument
    /// and true as the third.
    /// </summary>
    private static ISurfaceGeometry GetSolidSurfaces(Solid solid, 
                                                     Document doc)
    {
        SurfaceGeometry3 surfaceGeometry = GeometryParser.CreateSurfacesFromSolid(
                solid,
                doc.Title,
                true);

        return surfaceGeometry;
    }


    /// <summary>
    /// Each argument is a separate surface group. Execute passes a single list.
    /// </summary>
    private void ShowSurfaces(params IEnumerable<Surface3>[] groups)
    {
       
        using (ViewerForm viewerForm = new ViewerForm())
        {
            viewerForm.Viewer1.ViewRenderer.Renderer = new Renderer("RoomViewerCommand");
            var renderer = viewerForm.Viewer1.ViewRenderer.Renderer;

            foreach (var surfaceGroup in groups)
            {
                renderer.AddSurfaces(surfaceGroup);
            }
            
            // Each style pairs two colours and is keyed by the same ids the surfaces carry.
            renderer.AddSurfaceMaterial(RedId,   
                                        new SurfaceStyle(System.Drawing.Color.Red.ToColor4(),                       System.Drawing.Color.DarkRed.ToColor4()));
            renderer.AddSurfaceMaterial(GreenId, 
                                        new SurfaceStyle(System.Drawing.Color.LightGreen.ToColor4(),                System.Drawing.Color.Green.ToColor4()));
            renderer.AddSurfaceMaterial(BlueId,  
                                        new SurfaceStyle(System.Drawing.Color.LightBlue.ToColor4(),                 System.Drawing.Color.Blue.ToColor4()));

            // ShowDialog blocks until the viewer is closed, and the using block then disposes the
            // form.
            viewerForm.ShowDialog();
        }
    }
}
