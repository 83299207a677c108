/*
 * Lets the user pick a face and shows its area, edge loop count, region flag, material id,
 * element-geometry flag, two-sidedness and visibility in a Revit task dialog with localized
 * labels. Picking gives a reference. The owning element resolves that reference to the face's
 * geometry object, and FaceInfo formats the face's properties.
 */
using System;

using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;

using Valrefen.Revit;
using Valrefen.UI;

using Element = Autodesk.Revit.DB.Element;

namespace ElumTools
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    
    [Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    public class FaceInfoCommand : ElumToolsTestCommand
    {

        public override Result Execute()
        {
            if (UIDoc == null)
            {
                RevitMessages.NullReferenceDetected(nameof(UIDocument));
                return Result.Failed;
            }

            var face = SelectElement();
            // A null geometry object from the reference becomes a cancelled result here.
            if (face is null)
            {
                RevitMessages.UserCancelledOperation();
                return Result.Cancelled;
            }

            FaceInfo(face);

            return Result.Succeeded;

        }

        private Face SelectElement()
        {
            // Restricting the pick to ObjectType.Face makes the reference resolve to face geometry
            // on the owning element.
            Reference reference = UIDoc.Selection.PickObject(ObjectType.Face, "Select a face...".LocalizeOrDefault());
            Element element = UIDoc.Document.GetElement(reference);
            return (Face)element.GetGeometryObjectFromReference(reference);
        }

        private void FaceInfo(Face face)
        {
            using Autodesk.Revit.UI.TaskDialog td = new(ApplicationData.ProductNameId);


            td.MainInstruction = "Face Info:".LocalizeOrDefault();

            var txt = "";
            // The area is shown as Revit returns it, without unit conversion.
            txt += $"{"Area".LocalizeOrDefault()}:  {face.Area}" + Environment.NewLine;
            // Counts edge loops; a rectangular face with one hole, for example, reports 2.
            txt += $"{"Polygons".LocalizeOrDefault()}:  {face.EdgeLoops.Size}" + Environment.NewLine;
            txt += $"{"HasRegions".LocalizeOrDefault()}:  {face.HasRegions}" + Environment.NewLine;
            txt += $"{"MaterialElementId".LocalizeOrDefault()}:  {face.MaterialElementId}" + Environment.NewLine;



            txt += $"{"IsElementGeometry".LocalizeOrDefault()}:  {face.IsElementGeometry}" + Environment.NewLine;
            txt += $"{"IsTwoSided".LocalizeOrDefault()}:  {face.IsTwoSided}" + Environment.NewLine;
            txt += $"{"Visibility".LocalizeOrDefault()}:  {face.Visibility}" + Environment.NewLine;

            td.MainContent = txt;
            td.Show();
        }
    }

}
