using Valrefen.Core;

namespace Valrefen.Helios;

/// <summary>
/// Describes specific parameters relevant to the graphics engine raytracing functions.
/// </summary>
public class RaytraceParametersOLD
{
    /// <summary>
    /// Gets or sets the required raytracing bitmap width for normal camera ray calculation and image rendering through dewarping.
    /// </summary>
    public int Bitmap_Width { get; set; }
    /// <summary>
    /// Gets or sets the required raytracing bitmap height for normal camera ray calculation and image rendering through dewarping.
    /// </summary>
    public int Bitmap_Height { get; set; }
    /// <summary>
    /// Gets or sets the boolean flag for whether to only calculate rays and render image for the region of interest sized WindowMatrixPanelDivisionBounds width and height of bounding rectangle in Camera XY image plane. See code for implementation.
    /// </summary>
    public bool RegionOfInterestOnly { get; set; }
    /// <summary>
    /// Gets or sets the lower left hand corner width coordinate for rendering region of interest bounding rectangle in Camera XY plane on projected image plane.
    /// </summary>
    public int LLHC_X { get; set; }
    /// <summary>
    /// Gets or sets the lower left hand corner height coordinate for rendering region of interest bounding rectangle in Camera XY plane on projected image plane.
    /// </summary>
    public int LLHC_Y { get; set; }
    /// <summary>
    /// Gets or sets the upper right hand corner width coordinate for rendering region of interest bounding rectangle in Camera XY plane on projected image plane.
    /// </summary>
    public int URHC_X { get; set; }
    /// <summary>
    /// Gets or sets the upper right hand corner height coordinate for rendering region of interest bounding rectangle in Camera XY plane on projected image plane.
    /// </summary>
    public int URHC_Y { get; set; }
    /// <summary>
    /// Gets or sets the position parameter of the camera in 3D cartesian coordinate system.
    /// </summary>
    public Vector3 Camera_Position { get; set; } = new Vector3();
    /// <summary>
    /// Gets or sets the view direction vector for the camera in 3D cartesian coordinate system.
    /// </summary>
    public Vector3 Camera_VDV { get; set; } = new Vector3();
    /// <summary>
    /// Gets or sets the view up vector for the camera in 3D cartesian coordinate system.
    /// </summary>
    public Vector3 Camera_VUV { get; set; } = new Vector3();
    /// <summary>
    /// Gets or sets the FieldOfViewAngle of the camera in degrees, ranging from 5.0 to 175.0 degrees.
    /// </summary>
    public double Camera_FieldOfViewAngle { get; set; }
    /// <summary>
    /// Gets or sets the ClipNear distance of the camera is the minimum distance from the camera position that rays will be cast in finite 3D space. Feet.
    /// </summary>
    public double Camera_ClipNear { get; set; }
    /// <summary>
    /// Gets or sets the FarClip of the camera is the maximum distance from the camera position that rays will be cast in finite 3D space. Feet.
    /// </summary>
    public double Camera_ClipFar { get; set; }
    /// <summary>
    /// Gets or sets the fog type to be used to render fog effects on the dewarped Cartesian-projected image plane, see notes in Raytracer.cs in  source code subroutines
    /// </summary>
    public HR_FogType Fog_Type { get; set; }
    /// <summary>
    /// Gets or sets the fog density to be used to render fog effects on the dewarped Cartesian-projected image plane, see notes in Raytracer.cs in  source code subroutines
    /// </summary>
    public double Fog_Density { get; set; }
    /// <summary>
    /// Gets or sets the fog red value to be used to render fog effects on the dewarped Cartesian-projected image plane, see notes in Raytracer.cs in  source code subroutines
    /// </summary>
    public double Fog_Red { get; set; }
    /// <summary>
    /// Gets or sets the value of the fog green to be used to render fog effects on the dewarped Cartesian-projected image plane, see notes in Raytracer.cs in  source code subroutines
    /// </summary>
    public double Fog_Green { get; set; }
    /// <summary>
    /// Gets or sets the fog blue value to be used to render fog effects on the dewarped Cartesian-projected image plane, see notes in Raytracer.cs in  source code subroutines
    /// </summary>
    public double Fog_Blue { get; set; }
    /// <summary>
    /// Gets or sets boolean flag for whether to calculate direct illumination of Window image shape and corona in the case the window surface was defined with a glazing surface type
    /// </summary>
    public bool DirectIllumination { get; set; }
    /// <summary>
    /// Gets or sets boolean flag for whether to execute code for soft shadowing, which uses 5 additional ray path casts from each intersection point to the area of the sun
    /// </summary>
    public bool SoftShadows { get; set; }
    /// <summary>
    /// Gets or sets boolean flag for whether to compile final surface shading using MaterialTexture values into surface color attributes of rendered objects
    /// </summary>
    public bool Textures { get; set; }
    /// <summary>
    /// Gets or sets boolean flag for whether to use parallel processing on a per-row basis for the main ray tracing subroutines. Disabling is useful when debugging algorithms.
    /// </summary>
    public bool MultiProcessing { get; set; }
    /// <summary>
    /// Gets or sets boolean flag for whether to utilize Skydome subroutines in the rendering algorithms, or to use rendered geometry for the remote sky
    /// </summary>
    public bool SkyDome { get; set; }
    /// <summary>
    /// Gets or sets boolean flag for whether to apply allow window glare shine from glossiness algorithm
    /// </summary>
    public bool Glossiness { get; set; }
    /// <summary>
    /// Gets or sets the anti-aliasing level of dewarped image rendering in percentage units. Adds additional rays for antialiasing purposes
    /// </summary>
    public int AntiAliasing { get; set; }
    /// <summary>
    /// Gets or sets the maximum number of bounces a ray path may take before it is dropped from calculation and drawing
    /// </summary>
    public int Bounces_Maximum { get; set; }
    /// <summary>
    /// Gets or sets the boolean value indicating whether to use a discrete asymptotic function based on radiance values to correct brightness of the dewarped image
    /// </summary>
    public bool ToneMapping { get; set; }
    /// <summary>
    /// Gets or sets the tone mapping asymtotic compression value for soft tone mapping filter
    /// </summary>
    public double ToneMappingCompression { get; set; }
    /// <summary>
    /// Gets or sets the boolean value indicating whether to allow rendering of clouds with the Clouds_RLE_Bitmask parameter
    /// </summary>
    public bool Clouds { get; set; }
    /// <summary>
    /// Gets or sets the ratio of sky dome power to clouds power as a standardized percentage
    /// </summary>
    public double Clouds_Coverage { get; set; }
    /// <summary>
    /// Gets or sets the definition for the number of ray hemisphere centerpoint casts to calculate as an edge of a square that is squared to define definition, ie 6 == 36 points.
    /// </summary>
    public double Clouds_Definition { get; set; }
    /// <summary>
    /// Gets or sets the cloud slice depth which affects the bounding region volume of the clouds
    /// </summary>
    public double Clouds_SliceDepth { get; set; }
    /// <summary>
    /// Gets or sets the cloud color modification parameter to allow for a whiter appearing hue of the clouds
    /// </summary>
    public double Clouds_Whiteness { get; set; }
}
