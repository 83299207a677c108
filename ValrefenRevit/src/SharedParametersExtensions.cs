/*
 * Looks up Revit element parameters for SharedParameter values: each value is mapped to a Guid
 * through SharedParameterGuids, and that Guid is used to find the parameter on an element. Lookup
 * failures are logged with element and parameter details and give null.
 */
using System;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Plumbing;
using Valrefen.Core;



namespace Valrefen.Revit
{
    public static class SharedParametersExtensions
    {
        /// <summary>
        /// Adds a Guid property to each SharedParameter value, using the same mapping as the
        /// element lookup below.
        /// </summary>
        extension(SharedParameter parameter)
        {
            public Guid Guid => SharedParameterGuids.Guid(parameter);
        }

        /// <summary>
        /// Returns null for Undefined, for a missing parameter, and after any exception.
        /// </summary>
        public static Parameter SharedParameter(this Element element, SharedParameter parameter, bool ignoreMissingParameter = false)
        {
            Parameter param = null;
            try
            {
                // Checked first so Undefined never reaches the Guid mapping.
                if (parameter == Revit.SharedParameter.Undefined)
                {
                    return null;
                }

                Guid guid = SharedParameterGuids.Guid(parameter);

                // A parameter the element lacks comes back null from get_Parameter without
                // throwing.
                param = element.get_Parameter(guid);
            }
            catch (Exception ex)
            {
                // The flag only silences logging; the result is null either way.
                if (!ignoreMissingParameter)
                {
                    string text = "Could not read shared parameter:" + Environment.NewLine;
                    text +=
                        $"    Element:  {element.Name}" + Environment.NewLine;
                    text +=
                        $"    Parameter:  {parameter.ResourceDescription()} ({parameter.ToString()})";

                    ex.Log(text);
                }
            }
            // Stays null when an exception was raised before the assignment.
            return param;
        }
    }
}
