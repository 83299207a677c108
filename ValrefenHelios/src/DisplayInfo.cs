using System.Runtime.Serialization;
using Valrefen.Core;
using Valrefen.Core.Serialization;
using Valrefen.Graphics.OpenGL;

namespace Valrefen.Helios;

/// <summary>Records the display parameters, settings, viewpoint and navigation mode of the renderer.</summary>
[DataContract(Namespace="")]
public class DisplayInfo
{
    public DisplayInfo()
    {
        
    }
    
    /// <summary>
    /// Settings and viewpoint stay null here, while view type and navigation mode fall back to
    /// AboveSouthWest and Rotate through the chained constructors.
    /// </summary>
    public DisplayInfo(DisplayParameters displayParameters)
        : this(displayParameters, null, null)
    {
        
    }
    /// <summary>
    /// Callers that give no view type or navigation mode get AboveSouthWest and Rotate.
    /// </summary>
    public DisplayInfo(DisplayParameters displayParameters, DisplaySettings displaySettings, Viewpoint viewpoint)
        : this(displayParameters, displaySettings, viewpoint, DefaultView.AboveSouthWest, NavigationMode.Rotate)
    {
        
        
    }
    
    public DisplayInfo(DisplayParameters displayParameters, DisplaySettings displaySettings, Viewpoint viewpoint, DefaultView viewpointType,
        NavigationMode navigationType)
    {
        DisplayParameters = displayParameters;
        
        DisplaySettings = displaySettings;
        Viewpoint = viewpoint;
        ViewpointType = viewpointType;
        NavigationType = navigationType;
    }

    [DataMember]
    public DisplayParameters DisplayParameters { get; set; }
    [DataMember]
    public DisplaySettings DisplaySettings { get; set; }
    [DataMember]
    public Viewpoint Viewpoint { get; set; }
    [DataMember]
    public DefaultView ViewpointType { get; set; }
    [DataMember]
    public NavigationMode NavigationType { get; set; }

    /// <summary>
    /// Save these settings to a file
    /// </summary>
    /// <param name="filePath">Path of the file to write.</param>
    public void Save(string filePath)
    {
        var serializer = new ValrefenDataContractSerializer<DisplayInfo>();
        serializer.SerializationMode = Mode.Automatic;
        // The cast gives null a type so the call binds to the overload taking an
        // ValrefenEncryption. The assembly version is passed along with this object.
        serializer.SaveFile(AssemblyData.AssemblyVersion, this, filePath, null);
    }
}
