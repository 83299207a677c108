using System;

namespace ElumTools
{
    /// <summary>Defines the context in which an ElumTools commands is available.</summary>
    [Flags]
    public enum ElumToolsCommandAvailability : int
    {
        /// <summary>The command is not available.</summary>
        None = 0,

        /// <summary>The command is available when no Revit project is loaded.</summary>
        NoDocument = 1,
        
        /// <summary>The command is available when a project document is loaded.</summary>
        ProjectDocument = 2,
        
        /// <summary>The command is available when a family document is loaded.</summary>
        FamilyDocument = 4
    }
}
