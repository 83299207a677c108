/*
 * Lets the user pick an element, or type its numeric id if picking fails, and shows that element's
 * parameters in grid dialogs. Execute resolves the element, and the public ShowParameters then
 * calls the private overload once per parameter set. That is one call for the element and, for a
 * family instance, two more for its type and its family. Each call turns a ParameterSet into a
 * list of ElemParam rows and blocks on ShowDialog. The next set opens only after the previous grid
 * closes.
 */
using System;
using System.Runtime;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Autodesk.Revit.DB;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI.Selection;
using Autodesk.Revit.UI;


using Valrefen.Revit;
using Valrefen.Core;

namespace ElumTools
{
    [SupportedOSPlatform("windows")]
    [Transaction(TransactionMode.Manual)]
    public class ElementParametersCommand : ElumToolsTestCommand
    {
        public override Result Execute()
        {
            if (Doc == null || UIDoc == null)
            {
                // Both the document and the UI document are needed: Doc for lookup by id, UIDoc
                // for picking.
                RevitMessages.NullReferenceDetected(nameof(Document) + " or " + nameof(UIDocument));
                return Result.Failed;
            }

            // Returns null when picking throws, for example when the user cancels, which sends
            // control to the id prompt instead of ending the command.
            Element element = SelectElement(UIDoc);

            if (element == null)
            {
                // InputBox returns an empty string on cancel, so TryParse fails and the element
                // stays null; an id such as "350123" that names no element also leaves it null
                // because GetElement returns null.
                string input = Microsoft.VisualBasic.Interaction.InputBox("Element Id:");
                if (long.TryParse(input, out long idLong))
                    element = Doc.GetElement(new ElementId(idLong));
            }

            // A null element is passed on and simply shows nothing, so the command still reports
            // Succeeded.
            ShowParameters(element);

            return Result.Succeeded;
        }




        /// <summary>
        /// Titles follow "Element Parameters:  UniqueId -- Id -- Name -- Category"; a null category
        /// renders as an empty final field because of the null-conditional access.
        /// </summary>
        public static void ShowParameters(Element element)
        {
            if (element != null)
            {
                ShowParameters($"Element Parameters:  {element.UniqueId} -- {element.Id.Value} -- {element.Name} -- {element.Category?.Name}",
                               element.Parameters);

                // Family instances also get their type and family parameters, each in a separate
                // grid shown after the previous one is closed.
                if (element is FamilyInstance instance)
                {
                    ShowParameters($"Element Parameters:  {instance.Symbol.UniqueId} -- {instance.Symbol.Id.Value} -- {instance.Symbol.Name} -- {instance.Symbol.Category.Name}",
                                   instance.Symbol.Parameters);
                    ShowParameters($"Element Parameters:  {instance.Symbol.Family.UniqueId} -- {instance.Symbol.Family.Id.Value} -- {instance.Symbol.Family.Name} -- {instance.Symbol.Family.FamilyCategory.Name}",
                                   instance.Symbol.Family.Parameters);
                }

            }
        }

        /// <summary>
        /// Builds one ElemParam row per parameter, with every value flattened to a string, and
        /// shows them in a modal grid titled with the given title.
        /// </summary>
        private static void ShowParameters(string title, ParameterSet parameters)
        {
            string tab = "\t";
            var txt = new StringBuilder();
            txt.AppendLine(title);
            List<ElemParam> ep = new List<ElemParam>();
            foreach (Parameter parameter in parameters)
            {
                ElemParam pe = new ElemParam();
                ep.Add(pe);
                
                pe.Name = parameter.Definition.Name;
                // The id is cast to BuiltInParameter whatever its origin. For an id outside that
                // enum, ToString yields the number itself, such as "512345".
                pe.ParameterName = ((BuiltInParameter)parameter.Id.Value).ToString();
                pe.ParameterType = parameter.Definition.GetDataType().ToString();
                pe.ParameterGroup = parameter.Definition.GetGroupTypeId().TypeId;
                pe.StorageType = parameter.StorageType.ToString();

                txt.Append(parameter.Definition.Name);
                txt.Append(tab);
                txt.Append(parameter.Definition.GetDataType().ToString());
                txt.Append(tab);
                txt.Append(parameter.Definition.GetGroupTypeId().TypeId);
                txt.Append(tab);
                txt.Append(parameter.StorageType.ToString());
                txt.Append(tab);

                // The read method must match the storage type. Doubles are shown in Revit's
                // internal units, and element ids as their ToString text.
                switch (parameter.StorageType)
                {
                    case StorageType.ElementId:
                        txt.Append(parameter.AsElementId());
                        pe.Value = parameter.AsElementId().ToString();
                        break;
                    case StorageType.Double:
                        txt.Append(parameter.AsDouble());
                        pe.Value = parameter.AsDouble().ToString();
                        break;
                    case StorageType.Integer:
                        txt.Append(parameter.AsInteger());
                        pe.Value = parameter.AsInteger().ToString();
                        break;
                    case StorageType.String:
                        txt.Append(parameter.AsString());
                        pe.Value = parameter.AsString();
                        break;
                    // Other storage types, such as StorageType.None, fall back to AsString.
                    default:
                        txt.Append(parameter.AsString());
                        pe.Value = parameter.AsString();
                        break;
                }

                txt.Append(tab);

                txt.AppendLine();
            }

            using Valrefen.UI.GridForm form = new(title, ep);
            form.ShowDialog();
        }






        /// <summary>
        /// Any exception from PickObject, including user cancellation, becomes a null result.
        /// </summary>
        private static Element SelectElement(UIDocument doc)
        {
            try
            {
                Reference reference = doc.Selection.PickObject(ObjectType.Element);
                return doc.Document.GetElement(reference);
            }
            catch
            {
                return null;
            }
        }



        /// <summary>
        /// Row type for the grid, with every field held as a string so mixed storage types fit one
        /// column.
        /// </summary>
        class ElemParam
        {
            public string Name { get; set; }
            public string Value { get; set; }
            public string StorageType { get; set; }
            public string ParameterName { get; set; }
            public string ParameterGroup { get; set; }
            public string ParameterType { get; set; }

        }

    }
}
