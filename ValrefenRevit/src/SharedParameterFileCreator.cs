using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Autodesk.Revit.DB;
using Valrefen.Core;
using Valrefen.Revit;

namespace Valrefen.Revit;

[System.Runtime.Versioning.SupportedOSPlatform("windows")]
public abstract class SharedParameterFileCreator
{
    private static readonly string Header = "# This is a Revit shared parameter file." + "\r\n" + "# Do not edit manually." + "\r\n" + "*META\tVERSION\tMINVERSION\r\nMETA\t2\t1";
    private static readonly string GroupHeader = "*GROUP\tID\tNAME";
    private static readonly string ParameterHeader = "*PARAM\tGUID\tNAME\tDATATYPE\tDATACATEGORY\tGROUP\tVISIBLE\tDESCRIPTION\tUSERMODIFIABLE\tHIDEWHENNOVALUE";

    private Dictionary<int, string> Groups = new();
    private Dictionary<string, int> GroupNameToId = new();
    private int GroupCounter;
    public Dictionary<int, List<ElumToolsSharedParameter>> GroupParameters = new();
    private Dictionary<string, ElumToolsSharedParameter> ParameterByName = new(StringComparer.OrdinalIgnoreCase);
    private Dictionary<string, SharedParameter> ParameterMap = new();

    /// <summary>
    /// Creates a new empty shared parameter file.
    /// </summary>
    public SharedParameterFileCreator()
    {
        try
        {
            GroupNameToId = new Dictionary<string, int>();
            Groups = new Dictionary<int, string>();
            GroupParameters = new Dictionary<int, List<ElumToolsSharedParameter>>();
            ParameterByName = new Dictionary<string, ElumToolsSharedParameter>(StringComparer.OrdinalIgnoreCase);
            ParameterMap = new Dictionary<string, SharedParameter>();
            
            InitializeSharedParameterFile();
        }
        catch (Exception ex)
        {
            ex.Log("SharedParameterFileCreator constructor: Exception during initialization");
            throw;
        }
    }

    /// <summary>
    /// Creates the shared parameters file at the location defined by GetPath(). 
    /// If the file already exists, it will be overwritten.
    /// </summary>
    /// <returns>The full path to the created file, or null if creation failed.</returns>
    public string CreateFile()
    {
        try
        {
            var file = DefineFileInfo();
            if (file == null)
            {
                "SharedParameterFileCreator.CreateFile: DefineFileInfo returned null, cannot create file".Log();
                return null;
            }
            
            var filePath = file.FullName;
            if (string.IsNullOrEmpty(filePath))
            {
                "SharedParameterFileCreator.CreateFile: File path is null or empty, cannot create file".Log();
                return null;
            }
            
            if (Groups == null)
            {
                "SharedParameterFileCreator.CreateFile: Groups dictionary is null, initializing empty dictionary".Log();
                Groups = new Dictionary<int, string>();
            }
            
            if (GroupParameters == null)
            {
                "SharedParameterFileCreator.CreateFile: GroupParameters dictionary is null, initializing empty dictionary".Log();
                GroupParameters = new Dictionary<int, List<ElumToolsSharedParameter>>();
            }
            
            var sb = new StringBuilder();
            sb.AppendLine(Header);
            sb.AppendLine(GroupHeader);

            foreach (var groupId in Groups.Keys.OrderBy(id => id))
            {
                if (Groups.ContainsKey(groupId))
                {
                    sb.AppendLine("GROUP" + "\t" + groupId + "\t" + Groups[groupId]);
                }
            }

            sb.AppendLine(ParameterHeader);

            foreach (var groupId in Groups.Keys.OrderBy(id => id))
            {
                if (GroupParameters.ContainsKey(groupId))
                {
                    var parameters = GroupParameters[groupId];
                    if (parameters != null)
                    {
                        foreach (var param in parameters)
                        {
                            if (param != null)
                            {
                                try
                                {
                                    sb.AppendLine(param.ToString());
                                }
                                catch (Exception ex)
                                {
                                    ex.Log($"SharedParameterFileCreator.CreateFile: Exception converting parameter to string for group {groupId}");
                                    // Continue with other parameters
                                }
                            }
                        }
                    }
                }
            }

            File.WriteAllText(filePath, sb.ToString());
            return filePath;
        }
        catch (Exception ex)
        {
            ex.Log("SharedParameterFileCreator.CreateFile: Exception creating shared parameter file");
            return null;
        }
    }

    /// <summary>
    /// Gets the path to the shared parameters file as defined by DefineFileInfo().
    /// </summary>
    /// <returns>The full path to the shared parameters file, or empty string if not available.</returns>
    public string GetPath()
    {
        try
        {
            var fileInfo = DefineFileInfo();
            if (fileInfo == null)
            {
                "SharedParameterFileCreator.GetPath: DefineFileInfo returned null, returning empty string".Log();
                return string.Empty;
            }
            return fileInfo.FullName ?? string.Empty;
        }
        catch (Exception ex)
        {
            ex.Log("SharedParameterFileCreator.GetPath: Exception getting file path");
            return string.Empty;
        }
    }

    /// <summary>
    /// Creates a parameter in the specified group.
    /// </summary>
    /// <param name="options">The external definition creation options for the parameter.</param>
    /// <param name="gourpName">The name of the group where the parameter should be created.</param>
    /// <param name="categories">The Revit categories for which the parameter is applicable.</param>
    public void CreateParameter(ExternalDefinitionCreationOptions options, string gourpName, params BuiltInCategory[] categories)
    {
        if (options == null)
        {
            "SharedParameterFileCreator.CreateParameter: options is null, cannot create parameter".Log();
            return;
        }
        
        if (string.IsNullOrEmpty(gourpName))
        {
            $"SharedParameterFileCreator.CreateParameter: groupName is null or empty for parameter '{options.Name}', cannot create parameter".Log();
            return;
        }
        
        // Ensure dictionaries are initialized
        if (GroupNameToId == null)
        {
            "SharedParameterFileCreator.CreateParameter: GroupNameToId is null, initializing".Log();
            GroupNameToId = new Dictionary<string, int>();
        }
        
        if (GroupParameters == null)
        {
            "SharedParameterFileCreator.CreateParameter: GroupParameters is null, initializing".Log();
            GroupParameters = new Dictionary<int, List<ElumToolsSharedParameter>>();
        }
        
        if (ParameterByName == null)
        {
            "SharedParameterFileCreator.CreateParameter: ParameterByName is null, initializing".Log();
            ParameterByName = new Dictionary<string, ElumToolsSharedParameter>(StringComparer.OrdinalIgnoreCase);
        }
        
        try
        {
            if (!GroupNameToId.ContainsKey(gourpName))
            {
                CreateGroup(gourpName);
            }
            
            var groupId = GetGroupNumberByName(gourpName);
            
            if (options.GetDataType() == null)
            {
                $"SharedParameterFileCreator.CreateParameter: GetDataType returned null for parameter '{options.Name}', cannot create parameter".Log();
                return;
            }
            
            var dataType = SpecTypeConverter.Convert(options.GetDataType().TypeId);
            var visible = options.Visible == true ? 1 : 0;
            var userModifiable = options.UserModifiable == true ? 1 : 0;
            var hideWhenNoValue = options.HideWhenNoValue == true ? 1 : 0;
            
            var parameter = new ElumToolsSharedParameter(
                options.GUID,
                options.Name,
                dataType,
                categories,
                groupId,
                visible,
                options.Description,
                userModifiable,
                hideWhenNoValue);

            if (!GroupParameters.ContainsKey(groupId))
            {
                $"SharedParameterFileCreator.CreateParameter: Group {groupId} not found in GroupParameters, cannot add parameter '{options.Name}'".Log();
                return;
            }
            
            GroupParameters[groupId].Add(parameter);
            ParameterByName[parameter.Name] = parameter;
        }
        catch (Exception ex)
        {
            ex.Log($"SharedParameterFileCreator.CreateParameter: Exception creating parameter '{options.Name}' in group '{gourpName}'");
        }
    }

    /// <summary>
    /// Gets a parameter by group name and parameter name.
    /// </summary>
    /// <param name="groupName">The name of the group containing the parameter.</param>
    /// <param name="parameterName">The name of the parameter to retrieve.</param>
    /// <returns>The parameter if found, otherwise null.</returns>
    public ElumToolsSharedParameter GetParameterByGroupAndName(string groupName, string parameterName)
    {
        if (string.IsNullOrEmpty(groupName))
        {
            $"SharedParameterFileCreator.GetParameterByGroupAndName: groupName is null or empty for parameter '{parameterName}', returning null".Log();
            return null;
        }
        
        if (string.IsNullOrEmpty(parameterName))
        {
            $"SharedParameterFileCreator.GetParameterByGroupAndName: parameterName is null or empty for group '{groupName}', returning null".Log();
            return null;
        }
        
        if (GroupNameToId == null)
        {
            $"SharedParameterFileCreator.GetParameterByGroupAndName: GroupNameToId is null for group '{groupName}', parameter '{parameterName}', returning null".Log();
            return null;
        }
        
        if (GroupParameters == null)
        {
            $"SharedParameterFileCreator.GetParameterByGroupAndName: GroupParameters is null for group '{groupName}', parameter '{parameterName}', returning null".Log();
            return null;
        }
        
        try
        {
            if (GroupNameToId.ContainsKey(groupName))
            {
                var id = GroupNameToId[groupName];
                if (GroupParameters.ContainsKey(id))
                {
                    var parameters = GroupParameters[id];
                    if (parameters != null)
                    {
                        return parameters.FirstOrDefault(p => p != null && p.Name != null && p.Name.Equals(parameterName, StringComparison.OrdinalIgnoreCase));
                    }
                }
            }
            return null;
        }
        catch (Exception ex)
        {
            ex.Log($"SharedParameterFileCreator.GetParameterByGroupAndName: Exception for group '{groupName}', parameter '{parameterName}'");
            return null;
        }
    }

    /// <summary>
    /// Gets a parameter by its GUID.
    /// </summary>
    /// <param name="guid">The GUID of the parameter to retrieve.</param>
    /// <returns>The parameter if found, otherwise null.</returns>
    public ElumToolsSharedParameter GetParameterByGuid(Guid guid)
    {
        if (guid == Guid.Empty)
        {
            "SharedParameterFileCreator.GetParameterByGuid: guid is empty, returning null".Log();
            return null;
        }
        
        if (GroupParameters == null)
        {
            $"SharedParameterFileCreator.GetParameterByGuid: GroupParameters is null for guid '{guid}', returning null".Log();
            return null;
        }
        
        try
        {
            foreach (var key in GroupParameters.Values)
            {
                if (key != null)
                {
                    var param = key.FirstOrDefault(p => p != null && p.Guid == guid);
                    if (param != null)
                    {
                        return param;
                    }
                }
            }
            return null;
        }
        catch (Exception ex)
        {
            ex.Log($"SharedParameterFileCreator.GetParameterByGuid: Exception for guid '{guid}'");
            return null;
        }
    }

    protected bool InitializeSharedParameterFile()
    {
        try
        {
            CreateSharedParametersFile();
            AddNewParametersToFile();
            SetProperNameAndGuid();
            return true;
        }
        catch (Exception e)
        {
            RevitMessages.FileAccessException(DefineFileInfo(), e);
            return false;
        }
    }

    protected abstract void AddNewParametersToFile();
    protected abstract FileInfo DefineFileInfo();

    /// <summary>
    /// Gets the group ID by group name.
    /// </summary>
    /// <param name="groupName">The name of the group.</param>
    /// <returns>The group ID.</returns>
    /// <exception cref="ArgumentException">Thrown when the group name is null, empty, or doesn't exist.</exception>
    /// <exception cref="InvalidOperationException">Thrown when GroupNameToId dictionary is not initialized.</exception>
    private int GetGroupNumberByName(string groupName)
    {
        if (string.IsNullOrEmpty(groupName))
        {
            "SharedParameterFileCreator.GetGroupNumberByName: groupName is null or empty".Log();
            throw new ArgumentException("Group name cannot be null or empty", nameof(groupName));
        }
        
        if (GroupNameToId == null)
        {
            $"SharedParameterFileCreator.GetGroupNumberByName: GroupNameToId is null for group '{groupName}'".Log();
            throw new InvalidOperationException("GroupNameToId dictionary is not initialized");
        }
        
        try
        {
            if (GroupNameToId.ContainsKey(groupName))
            {
                return GroupNameToId[groupName];
            }
            $"SharedParameterFileCreator.GetGroupNumberByName: Group name '{groupName}' does not exist".Log();
            throw new ArgumentException($"Group name '{groupName}' does not exist.");
        }
        catch (ArgumentException)
        {
            // Re-throw ArgumentException as-is
            throw;
        }
        catch (Exception ex)
        {
            ex.Log($"SharedParameterFileCreator.GetGroupNumberByName: Unexpected exception for group '{groupName}'");
            throw;
        }
    }

    private void SetProperNameAndGuid()
    {
        if (GroupParameters == null)
        {
            "SharedParameterFileCreator.SetProperNameAndGuid: GroupParameters is null, skipping".Log();
            return;
        }
        
        if (ParameterMap == null)
        {
            "SharedParameterFileCreator.SetProperNameAndGuid: ParameterMap is null, skipping".Log();
            return;
        }
        
        try
        {
            foreach (var key in GroupParameters.Values)
            {
                if (key != null)
                {
                    foreach (var parameter in key)
                    {
                        if (parameter != null)
                        {
                            try
                            {
                                if (parameter.Name != null && ParameterMap.ContainsKey(parameter.Name))
                                {
                                    var map = ParameterMap[parameter.Name];
                                    if (map != SharedParameter.None)
                                    {
                                        parameter.Guid = map.Guid;
                                        parameter.Name = map.ResourceDescription().ToAscii();
                                    }
                                }
                            }
                            catch (Exception revitException)
                            {
                                revitException.Log($"SharedParameterFileCreator.SetProperNameAndGuid: Could not replace data in shared parameters for parameter: {parameter.Name}");
                                // Continue with other parameters
                            }
                        }
                    }
                }
            }
        }
        catch (Exception ex)
        {
            ex.Log("SharedParameterFileCreator.SetProperNameAndGuid: Exception setting proper name and GUID");
        }
    }

    /// <summary>
    /// Gets the name of a shared parameter by its enum value.
    /// </summary>
    /// <param name="param">The shared parameter enum value.</param>
    /// <returns>The name of the parameter, or empty string if not found.</returns>
    public string GetName(SharedParameter param)
    {
        try
        {
            if (param == SharedParameter.None)
            {
                return string.Empty;
            }
            
            if (ParameterMap == null)
            {
                $"SharedParameterFileCreator.GetName: ParameterMap is null for parameter '{param}', returning resource description".Log();
                return param.ResourceDescription().ToAscii();
            }
            
            var resourceKey = param.ResourceKey();
            if (string.IsNullOrEmpty(resourceKey))
            {
                $"SharedParameterFileCreator.GetName: ResourceKey is null or empty for parameter '{param}', returning resource description".Log();
                return param.ResourceDescription().ToAscii();
            }
            
            if (ParameterMap.ContainsKey(resourceKey))
            {
                return ParameterMap[resourceKey].ResourceDescription().ToAscii();
            }
            
            return param.ResourceDescription().ToAscii();
        }
        catch (Exception ex)
        {
            ex.Log($"SharedParameterFileCreator.GetName: Exception for parameter '{param}'");
            return string.Empty;
        }
    }

    private void CreateSharedParametersFile()
    {
        try
        {
            var file = DefineFileInfo();
            if (file == null)
            {
                "SharedParameterFileCreator.CreateSharedParametersFile: DefineFileInfo returned null, cannot create file".Log();
                return;
            }
            
            if (file.Directory == null)
            {
                $"SharedParameterFileCreator.CreateSharedParametersFile: Directory is null for file '{file.FullName}', cannot create file".Log();
                return;
            }
            
            // force a try in case this fails
            try
            {
                file.Directory.Create();
            }
            catch (Exception dirEx)
            {
                dirEx.Log($"SharedParameterFileCreator.CreateSharedParametersFile: Exception creating directory '{file.Directory.FullName}'");
                // Continue - directory might already exist
            }
            
            try
            {
                file.Create().Close();
            }
            catch (Exception fileEx)
            {
                fileEx.Log($"SharedParameterFileCreator.CreateSharedParametersFile: Exception creating file '{file.FullName}'");
                // Continue - file might already exist
            }
        }
        catch (Exception e)
        {
            e.Log("SharedParameterFileCreator.CreateSharedParametersFile: Could not create shared parameters file");
        }
    }

    protected Definition AddParameter(string group, SharedParameter parameter, ForgeTypeId dataType, bool visible, bool user)
    {
        return AddParameter(group, parameter, dataType, visible, user, null!);
    }

    protected Definition AddParameter(string groupName, SharedParameter parameter, ForgeTypeId dataType, bool visible, bool user, string description)
    {
        if (string.IsNullOrEmpty(groupName))
        {
            $"SharedParameterFileCreator.AddParameter: groupName is null or empty for parameter '{parameter}', returning null".Log();
            return null;
        }
        if (parameter == SharedParameter.None)
        {
            $"SharedParameterFileCreator.AddParameter: parameter is None for group '{groupName}', returning null".Log();
            return null;
        }
        if (dataType == null)
        {
            $"SharedParameterFileCreator.AddParameter: dataType is null for parameter '{parameter}', group '{groupName}', returning null".Log();
            return null;
        }
        
        // Ensure ParameterMap is initialized
        if (ParameterMap == null)
        {
            $"SharedParameterFileCreator.AddParameter: ParameterMap is null for parameter '{parameter}', initializing".Log();
            ParameterMap = new Dictionary<string, SharedParameter>();
        }
        
        try
        {
            var resourceKey = parameter.ResourceKey();
            if (string.IsNullOrEmpty(resourceKey))
            {
                $"SharedParameterFileCreator.AddParameter: ResourceKey is null or empty for parameter '{parameter}', group '{groupName}', returning null".Log();
                return null;
            }
            
            if (!ParameterMap.ContainsKey(resourceKey))
            {
                ParameterMap.Add(resourceKey, parameter);
            }
            else
            {
                $"SharedParameterFileCreator.AddParameter: Parameter '{parameter}' already exists in ParameterMap, updating".Log();
                ParameterMap[resourceKey] = parameter;
            }
            
            var opt = new ExternalDefinitionCreationOptions(resourceKey, dataType)
            {
                Visible = visible,
                UserModifiable = user
            };
            if (!description.IsNullOrEmpty())
            {
                opt.Description = description;
            }
            Definition newParameter = null;
            
            try
            {
                CreateParameter(opt, groupName);
            }
            catch (Exception e)
            {
                RevitMessages.ShowAndLogException(" could not be created in shared parameters file: " + groupName + Environment.NewLine, e.Message, e);
                // Continue - parameter might already exist
            }
            
            return newParameter;
        }
        catch (Exception ex)
        {
            ex.Log($"SharedParameterFileCreator.AddParameter: Exception for parameter '{parameter}', group '{groupName}'");
            return null;
        }
    }

    /// <summary>
    /// Deletes a parameter by group name and parameter name.
    /// </summary>
    /// <param name="groupName">The name of the group containing the parameter.</param>
    /// <param name="parameterName">The name of the parameter to delete.</param>
    /// <returns>True if the parameter was successfully deleted, otherwise false.</returns>
    public bool DeleteParameterByGroupAndName(string groupName, string parameterName)
    {
        if (string.IsNullOrEmpty(groupName) || string.IsNullOrEmpty(parameterName))
        {
            $"SharedParameterFileCreator.DeleteParameterByGroupAndName: Invalid inputs (group: '{groupName}', parameter: '{parameterName}'), returning false".Log();
            return false;
        }
        
        if (GroupNameToId == null || GroupParameters == null || ParameterByName == null)
        {
            $"SharedParameterFileCreator.DeleteParameterByGroupAndName: Dictionaries not initialized for group '{groupName}', parameter '{parameterName}', returning false".Log();
            return false;
        }
        
        try
        {
            if (GroupNameToId.ContainsKey(groupName))
            {
                var id = GroupNameToId[groupName];
                if (GroupParameters.ContainsKey(id))
                {
                    var parameters = GroupParameters[id];
                    if (parameters != null)
                    {
                        var param = parameters.FirstOrDefault(p => p != null && p.Name != null && p.Name.Equals(parameterName, StringComparison.OrdinalIgnoreCase));
                        if (param != null)
                        {
                            GroupParameters[id].Remove(param);
                            if (ParameterByName.ContainsKey(parameterName))
                            {
                                ParameterByName.Remove(parameterName);
                            }
                            return true;
                        }
                    }
                }
            }
            return false;
        }
        catch (Exception ex)
        {
            ex.Log($"SharedParameterFileCreator.DeleteParameterByGroupAndName: Exception for group '{groupName}', parameter '{parameterName}'");
            return false;
        }
    }

    /// <summary>
    /// Deletes a parameter by its GUID.
    /// </summary>
    /// <param name="guid">The GUID of the parameter to delete.</param>
    /// <returns>True if the parameter was successfully deleted, otherwise false.</returns>
    public bool DeleteParameterByGuid(Guid guid)
    {
        if (guid == Guid.Empty)
        {
            "SharedParameterFileCreator.DeleteParameterByGuid: guid is empty, returning false".Log();
            return false;
        }
        
        if (GroupParameters == null || ParameterByName == null)
        {
            $"SharedParameterFileCreator.DeleteParameterByGuid: Dictionaries not initialized for guid '{guid}', returning false".Log();
            return false;
        }
        
        try
        {
            foreach (var key in GroupParameters.Keys)
            {
                var parameters = GroupParameters[key];
                if (parameters != null)
                {
                    var param = parameters.FirstOrDefault(p => p != null && p.Guid == guid);
                    if (param != null)
                    {
                        GroupParameters[key].Remove(param);
                        if (param.Name != null && ParameterByName.ContainsKey(param.Name))
                        {
                            ParameterByName.Remove(param.Name);
                        }
                        return true;
                    }
                }
            }
            return false;
        }
        catch (Exception ex)
        {
            ex.Log($"SharedParameterFileCreator.DeleteParameterByGuid: Exception for guid '{guid}'");
            return false;
        }
    }

    private void CreateGroup(string groupName)
    {
        if (string.IsNullOrEmpty(groupName))
        {
            "SharedParameterFileCreator.CreateGroup: groupName is null or empty, cannot create group".Log();
            return;
        }
        
        try
        {
            // Ensure dictionaries are initialized
            if (Groups == null)
            {
                $"SharedParameterFileCreator.CreateGroup: Groups is null for group '{groupName}', initializing".Log();
                Groups = new Dictionary<int, string>();
            }
            
            if (GroupNameToId == null)
            {
                $"SharedParameterFileCreator.CreateGroup: GroupNameToId is null for group '{groupName}', initializing".Log();
                GroupNameToId = new Dictionary<string, int>();
            }
            
            if (GroupParameters == null)
            {
                $"SharedParameterFileCreator.CreateGroup: GroupParameters is null for group '{groupName}', initializing".Log();
                GroupParameters = new Dictionary<int, List<ElumToolsSharedParameter>>();
            }
            
            GroupCounter++;
            Groups.Add(GroupCounter, groupName);
            GroupNameToId[groupName] = GroupCounter;
            GroupParameters[GroupCounter] = new List<ElumToolsSharedParameter>();
        }
        catch (Exception ex)
        {
            ex.Log($"SharedParameterFileCreator.CreateGroup: Exception creating group '{groupName}'");
        }
    }
}
