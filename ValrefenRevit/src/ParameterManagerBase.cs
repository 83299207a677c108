/*
 * Looks up shared parameter definitions for a Revit document. A group is found by name in a
 * DefinitionFile, then a definition in that group is found by the parameter's ASCII resource text,
 * falling back to its GUID. The static lookups throw when anything is missing, while the protected
 * overload asks a SharedParameterFileCreator the same way and returns null on every failure. Each
 * failure path writes a log entry before throwing or returning, and a helper deletes a shared
 * parameters file without letting a failure escape.
 */
namespace Valrefen.Revit
{
    using Autodesk.Revit.DB;
    using Valrefen.Core;
    using System;
    using System.IO;
    using System.Linq;
    using System.Runtime.Versioning;

    [SupportedOSPlatform("windows")]
    public class ParameterManagerBase
    {
        /// <summary>
        /// Set once by the constructor and never null afterwards.
        /// </summary>
        public Document Document { get; }

        public ParameterManagerBase(Document document)
        {
            if (document == null) {
                StringExtensions.Log("ParameterManagerBase constructor: document is null");
                throw new ArgumentNullException("document", "Document cannot be null");
            }

            Document = document;
        }

        /// <summary>
        /// Never returns null: a null file, an empty name, a null Groups collection or an unknown
        /// group all end in an exception, so callers can use the result directly.
        /// </summary>
        public static DefinitionGroup GetParameterGroup(DefinitionFile file, string groupName)
        {
            if (file == null) {
                StringExtensions.Log("ParameterManagerBase.GetParameterGroup: file is null for group '" + groupName + "'");
                throw new ArgumentNullException("file", "DefinitionFile cannot be null");
            }

            if (string.IsNullOrEmpty(groupName)) {
                StringExtensions.Log("ParameterManagerBase.GetParameterGroup: groupName is null or empty");
                throw new ArgumentException("Group name cannot be null or empty", "groupName");
            }

            if (file.Groups == null) {
                StringExtensions.Log("ParameterManagerBase.GetParameterGroup: file.Groups is null for group '" + groupName + "'");
                throw new Exception("DefinitionFile.Groups is null");
            }

            try {
                DefinitionGroup parameterGroup = file.Groups.get_Item(groupName);
                if (parameterGroup == null) {
                    StringExtensions.Log("ParameterManagerBase.GetParameterGroup: Group '" + groupName + "' not found in file, returning null");
                    throw new Exception(string.Format("The shared parameters group could not be found:  {0}", groupName));
                }

                return parameterGroup;
            }
            catch (Exception ex) when (!(ex is ArgumentNullException) && !(ex is ArgumentException)) {
                ex.Log("ParameterManagerBase.GetParameterGroup: Exception getting group '" + groupName + "'");
                throw;
            }
        }

        /// <summary>
        /// Either returns a definition or throws, so a caller can chain it directly after
        /// GetParameterGroup.
        /// </summary>
        public static Definition GetParameterDefinition(DefinitionGroup group, SharedParameter parameter)
        {
            if (group == null) {
                $"ParameterManagerBase.GetParameterDefinition: group is null for parameter '{parameter}'".Log();
                throw new ArgumentNullException("group", "DefinitionGroup cannot be null");
            }

            if (group.Definitions == null) {
                $"ParameterManagerBase.GetParameterDefinition: group.Definitions is null for parameter '{parameter}' in group '{group.Name}'".Log();
                throw new Exception("DefinitionGroup.Definitions is null for group '" + group.Name + "'");
            }

            try {
                // An empty name is only logged; the lookup still runs and can still succeed
                // through the GUID fallback below.
                string resourceDescription = parameter.ResourceDescription().ToAscii();
                if (string.IsNullOrEmpty(resourceDescription))
                    $"ParameterManagerBase.GetParameterDefinition: ResourceDescription returned null or empty for parameter '{parameter}'".Log();

                Definition definition = group.Definitions.get_Item(resourceDescription);

                if (definition == null) {
                    var guid = parameter.Guid;
                    // The GUID fallback only sees ExternalDefinition entries; SingleOrDefault
                    // throws if two of them share the GUID, and the catch below logs and rethrows
                    // that exception.
                    definition = group.Definitions
                        .OfType<ExternalDefinition>().Where(d => d.GUID == guid)
                        .SingleOrDefault();
                }

                if (definition == null) {
                    $"ParameterManagerBase.GetParameterDefinition: Definition not found for parameter '{parameter}' (name: '{resourceDescription}') in group '{group.Name}', returning null".Log();
                    throw new Exception(string.Format("The shared parameter could not be found:  {0} (group: {1})", resourceDescription, group.Name));
                }

                return definition;
            }
            catch (Exception ex) when (!(ex is ArgumentNullException)) {
                ex.Log($"ParameterManagerBase.GetParameterDefinition: Exception getting definition for parameter '{parameter}' in group '{group?.Name}'");
                throw;
            }
        }

        /// <summary>
        /// Same name-then-GUID search, but against the parameters held by a
        /// SharedParameterFileCreator, and every failure, including a thrown exception, yields
        /// null, so callers must check the result.
        /// </summary>
        protected ElumToolsSharedParameter GetParameterDefinition(SharedParameterFileCreator parameterHandler, string group, SharedParameter parameter)
        {
            if (parameterHandler == null) {
                $"ParameterManagerBase.GetParameterDefinition: parameterHandler is null for parameter '{parameter}', group '{group}', returning null".Log();
                return null;
            }

            if (string.IsNullOrEmpty(group)) {
                $"ParameterManagerBase.GetParameterDefinition: group is null or empty for parameter '{parameter}', returning null".Log();
                return null;
            }

            try {
                string resourceDescription = parameter.ResourceDescription().ToAscii();
                if (string.IsNullOrEmpty(resourceDescription))
                    $"ParameterManagerBase.GetParameterDefinition: ResourceDescription returned null or empty for parameter '{parameter}', returning null".Log();

                // Name lookup comes first; the GUID lookup below runs only when this one finds
                // nothing.
                var parameter2 = parameterHandler.GetParameterByGroupAndName(group, resourceDescription);
                if (parameter == SharedParameter.CalcPointsDefaultIlluminanceUpdated) {
                    parameterHandler.GetParameterByGroupAndName(group, resourceDescription);
                }
                if (parameter2 == null) {
                    var guid = parameter.Guid;
                    // The group is not passed to this lookup.
                    parameter2 = parameterHandler.GetParameterByGuid(guid);
                }

                if (parameter2 == null) {
                    $"ParameterManagerBase.GetParameterDefinition: Definition not found for parameter '{parameter}' (name: '{resourceDescription}') in group '{group}', returning null".Log();
                    return null;
                }
                return parameter2;
            }
            catch (Exception ex) {
                ex.Log($"ParameterManagerBase.GetParameterDefinition: Exception getting definition for parameter '{parameter}' in group '{group}'");
                return null;
            }
        }

        /// <summary>
        /// Deletion is best effort: a null file is logged and ignored, and any exception from
        /// Delete is logged with the full path instead of being thrown.
        /// </summary>
        protected void DeleteSharedParametersFile(FileInfo file)
        {
            if (file is null) {
                "ParameterManagerBase.DeleteSharedParametersFile: file is null".Log();
                return;
            }

            try {
                // FileInfo.Delete does nothing when the file is absent, so a missing file is not
                // an error.
                file.Delete();
            }
            catch (Exception ex) {
                ex.Log(ExceptionMode.Log, "Could not delete shared parameters file:  " + file.FullName);
            }
        }
    }
}
