/*
 * Loads a versioned copy of the native Helios engine and its HDR writer, then exposes the engine's
 * P/Invoke calls as internal static members. Those members convert bool to HR_Boolean, split and
 * join Vector3 values, and shift record indices between zero-based and one-based. LoadLibraries
 * must run before any other call: it resolves the Helios.dll path, records the requested version,
 * and loads both libraries by full path. The recorded HeliosVersion is shared state. An ordinal
 * comparison with "800" uses it to pick between two native signatures wherever the engine's
 * argument list changed. Most other members pass straight through to engine state, and two helpers
 * update or convert scene files around a native call.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using Valrefen.Core;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Valrefen.Helios.Helios
{
    /// <summary>
    /// No member takes a scene or session handle. Each call acts on whatever state the engine
    /// already holds, so a call only makes sense after the engine has been set up by the members
    /// that open or restore an environment.
    /// </summary>
    public static class HeliosWrapper
    {

        #region Dll Imports

        /// <summary>
        /// This is Kernel32 LoadLibrary under a private name. SetLastError = true makes the runtime
        /// keep the Win32 error code so that LoadLibraries can read it with
        /// Marshal.GetLastWin32Error. A return of IntPtr.Zero means the load failed.
        /// </summary>
        [DllImport("Kernel32.dll", EntryPoint = "LoadLibrary", SetLastError = true)]
        private static extern IntPtr LoadLibraryInternal(string filepath);

        /// <summary>
        /// The Version property formats the int result of this call in hexadecimal.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern int HR_GetDLL_Version(string version);
        /// <summary>
        /// The StringBuilder capacity set by the caller, which is 2048 in GetErrorInfo, is the
        /// buffer size the engine gets for its message text.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_ErrorCode HR_GetErrorInfo(StringBuilder message);

        /// <summary>
        /// These Helios.dll imports set no CharSet, so strings are marshaled with the default ANSI
        /// conversion. The updater and converter imports further down pass UTF-16 through LPWStr
        /// instead.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_OpenRenderer(string environmentFilePath);
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_OpenRendererDebug(string environmentFilePath, string debugLogFilePath);
        /// <summary>
        /// This takes no arguments and returns nothing. The wrapper keeps no flag saying whether a
        /// renderer is open.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_CloseRenderer();

        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_SaveEnvironment(string filepath);

        /// <summary>
        /// The second argument is a flag that RestoreEnvironment reads back after the call. It is
        /// passed by ref, so the caller must initialize it first.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_RestoreEnvironment(string filepath, ref HR_Boolean annualDaylightEnvironment);

        /// <summary>
        /// This updater takes a single path and returns a plain int. The HU_UpdateFile imports
        /// further down take an input and an output path and return HR_ErrorCodeUpdate.
        /// </summary>
        [DllImport("HeliosUpdate.dll")]
        static extern int HU_UpdateFile(string RsfFilePath);


        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_WriteDisplayData(string filepath);


        /// <summary>
        /// The merge setting is a single engine-wide flag that the CoplanarMergingEnabled property
        /// reads and writes.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_GetMerge();
        [DllImport("Helios.dll")]
        static extern void HR_SetMerge(HR_Boolean enabled);


        /// <summary>
        /// Both modifiers are returned through ref arguments. The daylight-transition modifier has
        /// its own pair of calls just below.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetMeshLevelMod(ref MeshLevelModifier patchLevelModifier, ref MeshLevelModifier elementLevelModifier);
        [DllImport("Helios.dll")]
        static extern void HR_SetMeshLevelMod(MeshLevelModifier patchLevelModifier, MeshLevelModifier elementLevelModifier);

        /// <summary>
        /// This read and its setter cover the third modifier that GetMeshLevelModifiers and
        /// SetMeshLevelModifiers handle.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetTransLevelMod(ref MeshLevelModifier patchLevelModifier);
        [DllImport("Helios.dll")]
        static extern void HR_SetTransLevelMod(MeshLevelModifier patchLevelModifier);

        /// <summary>
        /// The order is aspect ratio, planar tolerance, minimum area, then minimum dimension, and
        /// the setter takes the same order. The wrapper methods keep this order, so swapping two
        /// arguments of the same type would not be caught by the compiler.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetMeshParameters(ref double maximumFaceAspectRatio, ref double maximumFacePlanarTolerance, ref double minimumFaceArea, ref double minimumFaceDimension);
        [DllImport("Helios.dll")]
        static extern void HR_SetMeshParameters(double maximumFaceAspectRatio, double maximumFacePlanarTolerance, double minimumFaceArea, double minimumFaceDimension);


        /// <summary>
        /// The getter returns the level and the enabled flag through refs. The setter takes them by
        /// value.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetLumSubMod(ref LuminaireSubdivisionLevel modifier, ref HR_Boolean enabled);
        [DllImport("Helios.dll")]
        static extern void HR_SetLumSubMod(LuminaireSubdivisionLevel modifier, HR_Boolean enabled);


        /// <summary>
        /// This returns HR_Boolean, which StartRadiosityCalculation compares with True. The two
        /// stopping criteria are passed as doubles with no range check on the managed side.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_StartRadCalc(HR_Boolean Daylighting, int MaximumRadiositySteps, double ExteriorStoppingCriterion, double InteriorStoppingCriterion);
        /// <summary>
        /// None of these control calls returns a result. Progress has to be read with
        /// HR_IsRadCalcDone, HR_GetRadCalcState or the statistics calls.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_SuspendRadCalc();
        [DllImport("Helios.dll")]
        static extern void HR_ResumeRadCalc();
        [DllImport("Helios.dll")]
        static extern void HR_StopRadCalc();
        [DllImport("Helios.dll")]
        static extern void HR_Restart();
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_IsRadCalcDone();
        [DllImport("Helios.dll")]
        static extern HR_CalculationState HR_GetRadCalcState();
        /// <summary>
        /// This returns the step count and the two convergence values through refs.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetRadStatistics(ref int stepCount, ref double exteriorConvergence, ref double interiorConvergence);
        /// <summary>
        /// The argument order here is sunlight, electric, skylight, transition. HR_GetRadProgress
        /// below uses a different order, with the electric count fourth, so the two cannot share a
        /// parameter list.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetNumRadSteps(ref int directSunlightStepCount, ref int directElectricStepCount, ref int diffuseSkylightStepCount, ref int daylightTransitionStepCount);
        /// <summary>
        /// The order is sunlight, sunlight BSDF, skylight, electric, exterior radiosity,
        /// transition, interior radiosity. GetRadiosityStepCounts passes them through in the same
        /// positions.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetRadProgress(ref int directSunlightStepCount, ref int directSunlightBsdfStepCount, ref int diffuseSkylightStepCount, ref int directElectricStepCount, ref int exteriorRadiosityStepCount, ref int daylightTransitionStepCount, ref int interiorRadiosityStepCount);


        /// <summary>
        /// The last flag is a "disabled" flag. The wrapper's get and set methods invert it so that
        /// callers see an "enabled" value.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetRadParameters(ref HR_Boolean AmbientExitanceEnabled, ref double AmbientExitanceLevel, ref double AmbientExitanceColorBleed, ref HR_Boolean PositiveOvershootEnabled, ref HR_Boolean SecondarySourcesEnabled, ref double SecondarySourceThreshold, ref HR_Boolean TransitionSurfaceColorBleedDisabled);
        [DllImport("Helios.dll")]
        static extern void HR_SetRadParameters(HR_Boolean AmbientExitanceEnabled, double AmbientExitanceLevel, double AmbientExitanceColorBleed, HR_Boolean PositiveOvershootEnabled, HR_Boolean SecondarySourcesEnabled, double SecondarySourceThreshold, HR_Boolean TransitionSurfaceColorBleedDisabled);
        /// <summary>
        /// Each pair is ordered exterior then interior: subdivision levels, element areas,
        /// luminance thresholds, then the enabled flags.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetAdaptParameters(ref AdaptiveSubdivisionLevel ExteriorSubdivisionLevel, ref AdaptiveSubdivisionLevel InteriorSubdivisionLevel, ref double ExteriorElementArea, ref double InteriorElementArea, ref double ExteriorLuminanceThresold, ref double InteriorLuminanceThresold, ref HR_Boolean ExteriorEnabled, ref HR_Boolean InteriorEnabled);
        [DllImport("Helios.dll")]
        static extern void HR_SetAdaptParameters(AdaptiveSubdivisionLevel ExteriorSubdivisionLevel, AdaptiveSubdivisionLevel InteriorSubdivisionLevel, double ExteriorElementArea, double InteriorElementArea, double ExteriorLuminanceThresold, double InteriorLuminanceThresold, HR_Boolean ExteriorEnabled, HR_Boolean InteriorEnabled);


        /// <summary>
        /// This is a plain double getter and setter that the MinimumDirectIlluminance property
        /// wraps.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern double HR_GetMinDirectIllum();
        [DllImport("Helios.dll")]
        static extern void HR_SetMinDirectIllum(double MinValue);


        /// <summary>
        /// Both pointers are raw image buffers owned by the caller. The engine receives them by
        /// value and renders into them.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_StartRayTrace(IntPtr image, IntPtr hdr);
        [DllImport("Helios.dll")]
        static extern void HR_StopRayTrace();
        [DllImport("Helios.dll")]
        static extern void HR_GetRayProgress(ref int ScanLinesProcessed, ref int RaysProcessed);
        /// <summary>
        /// The order is width, height, then two corner points (x1, y1) and (x2, y2).
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetRayBitmapParam(ref int w, ref int h, ref int x1, ref int y1, ref int x2, ref int y2);
        [DllImport("Helios.dll")]
        static extern void HR_SetRayBitmapParam(int w, int h, int x1, int y1, int x2, int y2);
        /// <summary>
        /// There are twelve doubles: position XYZ, view direction XYZ, view-up XYZ, field of view,
        /// near clip and far clip. RaytraceViewpoint fills and reads them in this order.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetRayCameraParam(ref double posX, ref double posY, ref double posZ, ref double vdvX, ref double vdvY, ref double vdvZ, ref double viewUpX, ref double viewUpY, ref double viewUpZ, ref double fov, ref double nc, ref double fc);
        [DllImport("Helios.dll")]
        static extern void HR_SetRayCameraParam(double posX, double posY, double posZ, double vdvX, double vdvY, double vdvZ, double viewUpX, double viewUpY, double viewUpZ, double fov, double nc, double fc);
        /// <summary>
        /// The order is density, fog type, then red, green and blue. The setter takes the same
        /// order by value.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetRayFogParam(ref double density, ref HR_FogType Fog, ref double red, ref double green, ref double blue);
        [DllImport("Helios.dll")]
        static extern void HR_SetRayFogParam(double density, HR_FogType Fog, double red, double green, double blue);
        /// <summary>
        /// The flag is a plain C# bool, not HR_Boolean, so it is marshaled as a four-byte Win32
        /// BOOL by default.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_SetRayFisheyeParam(double fov, int type, bool enable);
        /// <summary>
        /// There are six HR_Boolean flags followed by the antialiasing level and the bounce count.
        /// The setter takes the same order.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetRayMiscParam(ref HR_Boolean DirectIlluminaitionEnabled, ref HR_Boolean SoftShadowsEnabled, ref HR_Boolean TexturesEnabled, ref HR_Boolean MultiProcessingEnabled, ref HR_Boolean SkyDomeEnabled, ref HR_Boolean GlossinessEnabled, ref int AntiAliasingLevel, ref int BounceCount);
        [DllImport("Helios.dll")]
        static extern void HR_SetRayMiscParam(HR_Boolean DirectIlluminaitionEnabled, HR_Boolean SoftShadowsEnabled, HR_Boolean TexturesEnabled, HR_Boolean MultiProcessingEnabled, HR_Boolean SkyDomeEnabled, HR_Boolean GlossinessEabled, int AntiAliasingLevel, int BounceCount);
        /// <summary>
        /// This returns the enabled flag and the compression value. The setter takes both by value.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetRayToneMap(ref HR_Boolean Enabled, ref double Compression);
        [DllImport("Helios.dll")]
        static extern void HR_SetRayToneMap(HR_Boolean Enabled, double Compression);


        /// <summary>
        /// The only argument is the flat-shaded flag.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_CaptureEnvironment(HR_Boolean FlatShaded);

        [DllImport("Helios.dll")]
        static extern void HR_EnableDisplayList(HR_Boolean enabled);

        /// <summary>
        /// This is bound to the same HR_BuildDisplayList export as HR_BuildDisplayList_800 below.
        /// This form has thirteen arguments and no annual-daylight-meters flag.
        /// BuildDisplayListOpenGL picks between the two by HeliosVersion.
        /// </summary>
        [DllImport("Helios.dll", EntryPoint = "HR_BuildDisplayList")]
        static extern void HR_BuildDisplayList_700(
            int displayListIndex,
            HR_DisplayMode displayMode,
            HR_DisplayComponent displayComponent,
            HR_Boolean texturesEnabled,
            HR_Boolean maximumEnabled,
            HR_Boolean illuminanceMode,
            HR_Boolean displayPolygonOutlines,
            HR_Boolean coloredPolygonOutlines,
            HR_Boolean displaySkyDome,
            HR_Boolean displayTransitionSurfaceOrientationVectors,
            HR_Boolean displayLuminousBox,
            HR_Boolean excludeBlackPolygons,
            HR_LuminousBoxDisplayMode luminousBoxType
        );

        /// <summary>
        /// This fourteen-argument form adds displayAnnualDaylightMeters just before
        /// excludeBlackPolygons. Every later argument sits one position further along than in the
        /// older form.
        /// </summary>
        [DllImport("Helios.dll", EntryPoint = "HR_BuildDisplayList")]
        static extern void HR_BuildDisplayList_800(
            int displayListIndex,
            HR_DisplayMode displayMode,
            HR_DisplayComponent displayComponent,
            HR_Boolean texturesEnabled,
            HR_Boolean maximumEnabled,
            HR_Boolean illuminanceMode,
            HR_Boolean displayPolygonOutlines,
            HR_Boolean coloredPolygonOutlines,
            HR_Boolean displaySkyDome,
            HR_Boolean displayTransitionSurfaceOrientationVectors,
            HR_Boolean displayLuminousBox,
            HR_Boolean displayAnnualDaylightMeters,
            HR_Boolean excludeBlackPolygons,
            HR_LuminousBoxDisplayMode luminousBoxType
        );


        /// <summary>
        /// These display getters and setters are read and written directly by the matching
        /// properties, with nothing cached on the managed side.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_DisplayEnvironment HR_GetEnvDisplay();
        [DllImport("Helios.dll")]
        static extern void HR_SetEnvDisplay(HR_DisplayEnvironment EnvDispType);


        [DllImport("Helios.dll")]
        static extern HR_DisplayColor HR_GetColor();
        [DllImport("Helios.dll")]
        static extern void HR_SetColor(HR_DisplayColor ColorType);

        [DllImport("Helios.dll")]
        static extern double HR_GetExposure();
        [DllImport("Helios.dll")]
        static extern void HR_SetExposure(double Exposure);

        [DllImport("Helios.dll")]
        static extern double HR_GetGamma();
        [DllImport("Helios.dll")]
        static extern void HR_SetGamma(double Gamma);


        /// <summary>
        /// The display maximum comes back through a ref argument instead of a return value, and the
        /// same is true for the illuminance version below.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetDisplayLumin(ref double maxDisplay);
        [DllImport("Helios.dll")]
        static extern void HR_SetDisplayLumin(double maxDisplay);

        [DllImport("Helios.dll")]
        static extern void HR_GetDisplayIllum(ref double maxDisplay);
        [DllImport("Helios.dll")]
        static extern void HR_SetDisplayIllum(double maxDisplay);

        /// <summary>
        /// This is a plain double pair that the DisplayCorelatedColorTemperature property wraps.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern double HR_GetCCT();
        [DllImport("Helios.dll")]
        static extern void HR_SetCCT(double CCT);


        /// <summary>
        /// The maximum X, Y and Z come first, then the minimum X, Y and Z. GetEnvironmentLimits
        /// relies on this order to build its two vectors.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetEnvLimits(ref double maxX, ref double maxY, ref double maxZ, ref double minX, ref double minY, ref double minZ);

        /// <summary>
        /// This ten-argument form uses longs for the geometry counts and ints for the rest. It has
        /// no BSDF file count.
        /// </summary>
        [DllImport("Helios.dll", EntryPoint = "HR_GetEnvStatistics")]
        static extern void HR_GetEnvStatistics_700(ref long instanceCount, ref long surfaceCount, ref long patchCount, ref long elementCount, ref long vertexCount, ref int luminaireCount, ref int attributesCount, ref int photometricFilesCount, ref int textureCount, ref int lightingChannelCount);

        /// <summary>
        /// This eleven-argument form inserts the BSDF file count between photometricFilesCount and
        /// textureCount, so every later count moves one position along.
        /// </summary>
        [DllImport("Helios.dll", EntryPoint = "HR_GetEnvStatistics")]
        static extern void HR_GetEnvStatistics_800(ref long instanceCount, ref long surfaceCount, ref long patchCount, ref long elementCount, ref long vertexCount, ref int luminaireCount, ref int attributesCount, ref int photometricFilesCount, ref int bidirectionalScatteringDistributionFunctionFilesCount, ref int textureCount, ref int lightingChannelCount);


        /// <summary>
        /// There are ten doubles, grouped as luminance max and min, illuminance max and min, and
        /// reflected luminance max. Within each group the exterior value comes before the interior
        /// one.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetPhotoStatistics(ref double maxExteriorLuminance, ref double maxInteriorLuminance, ref double minExteriorLuminance, ref double minInteriorLuminance, ref double maxExteriorIlluminance, ref double maxInteriorIlluminance, ref double minExteriorIlluminance, ref double minInteriorIlluminance, ref double maxExteriorReflectedLuminance, ref double maxInteriorReflectedLuminance);

        /// <summary>
        /// The dynamic flag is passed through from OpenMeter. The call returns whether the meter
        /// could be opened.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_OpenMeter(HR_Boolean dynamic);
        [DllImport("Helios.dll")]
        static extern void HR_CloseMeter();
        /// <summary>
        /// The completed count is written through a ref while the done flag is returned.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_IsPhotoCalcDone(ref int completedCount);
        [DllImport("Helios.dll")]
        static extern void HR_StopPhotoCalc();
        [DllImport("Helios.dll")]
        static extern void HR_GetPhotoParameters(ref double visibilityRayLengthMultiplier, ref HR_Boolean classicRayDirection);
        [DllImport("Helios.dll")]
        static extern void HR_SetPhotoParameters(double visibilityRayLengthMultiplier, HR_Boolean classicRayDirection);

        /// <summary>
        /// This returns the total illuminance and writes the direct part through a ref. The
        /// interior flag chooses which side is measured.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern double HR_CalcIlluminance(double positionX, double positionY, double positionZ, double directionX, double directionY, double directionZ, ref double directIlluminance, HR_Boolean interior);
        /// <summary>
        /// Each buffer pointer is passed by ref, so the engine receives the address of an IntPtr
        /// variable, not the pointer value itself.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_CalcIllumArray(ref IntPtr meterPositions, ref IntPtr meterDirections, ref IntPtr totalIlluminance, ref IntPtr directIlluminance, HR_Boolean interior);
        /// <summary>
        /// This returns a value for a ray from the position along the direction, and writes the
        /// intersection point through three refs. HR_CalcPointExitance below has the same shape.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern double HR_CalcPointIllum(double positionX, double positionY, double positionZ, double directionX, double directionY, double directionZ, ref double intersectionX, ref double intersectionY, ref double intersectionZ);
        [DllImport("Helios.dll")]
        static extern double HR_CalcPointExitance(double positionX, double positionY, double positionZ, double directionX, double directionY, double directionZ, ref double intersectionX, ref double intersectionY, ref double intersectionZ);
        /// <summary>
        /// Only two direction components are passed. CalculateUnifiedGlareRating drops the Z
        /// component.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern double HR_CalcUGR(double positionX, double positionY, double positionZ, double directionX, double directionY, HR_Boolean metric);
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_CalcUGRArray(ref IntPtr meterPositions, ref IntPtr meterDirections, ref IntPtr values, HR_Boolean metric);
        /// <summary>
        /// This takes only a position and two flags. There is no direction argument.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern double HR_CalcSkyFactor(double positionX, double positionY, double positionZ, HR_Boolean interior, HR_Boolean considerTransitionSurfacesAsOpenings);
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_CalcSkyFactorArray(ref IntPtr meterPositions, ref IntPtr values, HR_Boolean interior, HR_Boolean considerTransitionSurfacesAsOpenings);
        /// <summary>
        /// The basis value takes no arguments and returns a double.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern double HR_CalcSkyFactorBasis();


        /// <summary>
        /// There are five flags in the order enable, exclusive, sky colour, fast approximation,
        /// dynamic. EnableDaylight passes them in that order.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_EnableDaylight(
            HR_Boolean enable,
            HR_Boolean exclusive,
            HR_Boolean scEnable,
            HR_Boolean fasEnable,
            HR_Boolean dynEnable
        );

        /// <summary>
        /// This fifteen-argument form has timeZone right after minute. Its sign is the opposite of
        /// the one the wrapper exposes, which is why GetSolarParameters negates it.
        /// </summary>
        [DllImport("Helios.dll", EntryPoint = "HR_GetSolarParameters")]
        static extern void HR_GetSolarParameters_800(
            ref double latitude,
            ref double longitude,
            ref double compass,
            ref int julianDate,
            ref int hour,
            ref int minute,
            ref double timeZone,
            ref HR_Boolean daylightSavingsTime,
            ref HR_DaylightSkyCondition skyType,
            ref double perezDiffuseHorizontal,
            ref double perezDirectNormal,
            ref double measuredZenithLuminance,
            ref double perezDewpointTemerature,
            ref HR_Units units,
            ref HR_Boolean perezIlluminance
        );

        /// <summary>
        /// This is the setter counterpart of the 800 form above. It returns HR_Boolean, which
        /// SetSolarParameters compares with True.
        /// </summary>
        [DllImport("Helios.dll", EntryPoint = "HR_SetSolarParameters")]
        static extern HR_Boolean HR_SetSolarParameters_800(
            double latitude,
            double longitude,
            double compass,
            int julianDate,
            int hour,
            int minute,
            double timeZone,
            HR_Boolean daylightSavingsTime,
            HR_DaylightSkyCondition skyType,
            double perezDiffuseHorizontal,
            double perezDirectNormal,
            double measuredZenithLuminance,
            double perezDewpointTemerature,
            HR_Units units,
            HR_Boolean perezIlluminance
        );

        /// <summary>
        /// This fourteen-argument form has no time zone, so daylightSavingsTime follows minute
        /// directly.
        /// </summary>
        [DllImport("Helios.dll", EntryPoint = "HR_GetSolarParameters")]
        static extern void HR_GetSolarParameters_700(
            ref double latitude,
            ref double longitude,
            ref double compass,
            ref int julianDate,
            ref int hour,
            ref int minute,
            ref HR_Boolean daylightSavingsTime,
            ref HR_DaylightSkyCondition skyType,
            ref double perezDiffuseHorizontal,
            ref double perezDirectNormal,
            ref double measuredZenithLuminance,
            ref double perezDewpointTemerature,
            ref HR_Units units,
            ref HR_Boolean perezIlluminance
        );

        /// <summary>
        /// This is the setter counterpart of the 700 form. It also has no time-zone argument.
        /// </summary>
        [DllImport("Helios.dll", EntryPoint = "HR_SetSolarParameters")]
        static extern HR_Boolean HR_SetSolarParameters_700(
            double latitude,
            double longitude,
            double compass,
            int julianDate,
            int hour,
            int minute,
            HR_Boolean daylightSavingsTime,
            HR_DaylightSkyCondition skyType,
            double perezDiffuseHorizontal,
            double perezDirectNormal,
            double measuredZenithLuminance,
            double perezDewpointTemerature,
            HR_Units units,
            HR_Boolean perezIlluminance
        );

        /// <summary>
        /// The centre is returned as three doubles followed by the radius. GetSkyDome packs the
        /// centre into a Vector3.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetSkyDome(ref double centerX, ref double centerY, ref double centerZ, ref double radius);

        [DllImport("Helios.dll")]
        static extern void HR_SetSkyDome(double centerX, double centerY, double centerZ, double radius);

        /// <summary>
        /// Both angles are passed in the same order as the wrapper's GetSolarPosition and
        /// SetSolarPosition.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetSolarPosition(ref double altitudeAngle, ref double azimuthAngle);
        [DllImport("Helios.dll")]
        static extern void HR_SetSolarPosition(double alt, double azi);

        [DllImport("Helios.dll")]
        static extern double HR_GetZenithLumin();


        /// <summary>
        /// This returns the station id and the number of weather records through refs.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_GetWeatherData(ref int weatherStationId, ref int weatherRecordsCount);
        /// <summary>
        /// Both buffer pointers are passed by ref, so the engine receives the address of each
        /// IntPtr variable.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_SetWeatherData(int weatherStationId, ref IntPtr sampleData, ref IntPtr weatherData);
        /// <summary>
        /// The index is the engine's one-based record number. GetWeatherRecord adds 1 to its
        /// zero-based index before calling.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_GetWeatherRecord(int index, ref int day, ref int hour, ref int minute, ref double dewPointTemperature, ref double diffuseHorizontalIrradiance, ref double directNormalIrradiance);
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_SetWeatherRecord(int index);


        /// <summary>
        /// This 800 form includes the time zone between compass and units. The 700 form below
        /// leaves it out.
        /// </summary>
        [DllImport("Helios.dll", EntryPoint = "HR_GetDynDayParam")]
        static extern void HR_GetDynDayParam_800(ref double latitude, ref double longitude, ref double compass, ref double timeZone, ref HR_Units units);
        [DllImport("Helios.dll", EntryPoint = "HR_SetDynDayParam")]
        static extern void HR_SetDynDayParam_800(double latitude, double longitude, double compass, double timeZone, HR_Units units);

        [DllImport("Helios.dll", EntryPoint = "HR_GetDynDayParam")]
        static extern void HR_GetDynDayParam_700(ref double latitude, ref double longitude, ref double compass, ref HR_Units units);
        [DllImport("Helios.dll", EntryPoint = "HR_SetDynDayParam")]
        static extern void HR_SetDynDayParam_700(double latitude, double longitude, double compass, HR_Units units);

        /// <summary>
        /// The node buffer pointer is passed by ref. The index of the new meter and its position
        /// and direction come back through refs.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_InsertDynDayMeter(
            ref IntPtr nodesPointer,
            HR_Boolean quadrilateral,
            HR_Boolean exterior,
            ref int index,
            ref double positionX,
            ref double positionY,
            ref double positionZ,
            ref double directionX,
            ref double directionY,
            ref double directionZ
        );

        /// <summary>
        /// The meter index is passed by value. The node pointer, both flags, the position and the
        /// direction come back through refs.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_QueryDynDayMeter(
            int meterIndex,
            ref IntPtr nodesPointer,
            ref HR_Boolean quadrilateral,
            ref HR_Boolean exterior,
            ref double positionX,
            ref double positionY,
            ref double positionZ,
            ref double directionX,
            ref double directionY,
            ref double directionZ
        );

        /// <summary>
        /// Delete, validity and count take at most a meter index and carry no layer argument.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_DeleteDynDayMeter(
            int meterIndex
        );

        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_IsValidDynDayMeter(
            int meterIndex
        );

        [DllImport("Helios.dll")]
        static extern int HR_GetNumDynDayMeters();

        /// <summary>
        /// The weather record index here is one-based. CalculateAnnualDaylightIlluminance adds 1 to
        /// its zero-based index.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_CalcDynDayIllum(
            int meterIndex,
            int weatherRecordIndex,
            ref double total,
            ref double direct
        );

        /// <summary>
        /// This array form takes three buffer pointers by ref: meter indices in, total and direct
        /// values out.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_CalcDynDayIllumArray(
            ref IntPtr indicesPointer,
            ref IntPtr totalPointer,
            ref IntPtr directPointer
        );

        /// <summary>
        /// The number of completed samples is written through a ref while the done flag is
        /// returned.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_IsDynDayCalcDone(
            ref int samplesComplete
        );

        /// <summary>
        /// The file name is marshaled with the default ANSI string conversion, as for the other
        /// Helios.dll imports.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_SaveAsVRML(string VrmlFilename);

        /// <summary>
        /// The view name and field of view come first, then eye, view direction and view-up as
        /// three doubles each.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern HR_Boolean HR_SaveViewPoint(string viewName, double fieldOfView, double eyeX, double eyeY, double eyeZ, double viewDirectionX, double viewDirectionY, double viewDirectionZ, double viewUpX, double viewUpY, double viewUpZ);

        /// <summary>
        /// This clears the viewpoints added with HR_SaveViewPoint.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_ResetViewList();


        /// <summary>
        /// The setter takes four doubles and a flag by value. The getter below returns them through
        /// refs in the same order.
        /// </summary>
        [DllImport("Helios.dll")]
        static extern void HR_SetCloudParameters(double cc, double cd, double cs, double cw, HR_Boolean ce);
        [DllImport("Helios.dll")]
        static extern void HR_GetCloudParameters(ref double cc, ref double cd, ref double cs, ref double cw, ref HR_Boolean ce);


        /// <summary>
        /// HDR_Write lives in HDR.dll, which LoadLibraries loads from its own folder. The width and
        /// height describe the buffer behind the hdr pointer.
        /// </summary>
        [DllImport("HDR.dll")]
        static extern HR_Boolean HDR_Write(string filepath, IntPtr hdr, int imageWidth, int imageHeight);

        /// <summary>
        /// The 32-bit and 64-bit updaters export the same HU_UpdateFile name. UpdateEnvironment
        /// calls the one that matches Environment.Is64BitProcess. Both paths are passed as UTF-16.
        /// </summary>
        [DllImport("ExternalDependencies\\Helios\\Helios32Update.dll", EntryPoint = "HU_UpdateFile")]
        private static extern HR_ErrorCodeUpdate HR_UpdateFile32([MarshalAs(UnmanagedType.LPWStr)] string inputFilePath, [MarshalAs(UnmanagedType.LPWStr)] string outputFilePath);

        [DllImport("ExternalDependencies\\Helios\\Helios64Update.dll", EntryPoint = "HU_UpdateFile")]
        private static extern HR_ErrorCodeUpdate HR_UpdateFile64([MarshalAs(UnmanagedType.LPWStr)] string inputFilePath, [MarshalAs(UnmanagedType.LPWStr)] string outputFilePath);

        /// <summary>
        /// The converter reads the input path and writes to the output path.
        /// ConvertEnvironmentArchitecture passes the backup copy as input and the original path as
        /// output.
        /// </summary>
        [DllImport("ExternalDependencies\\Helios\\Helios64Convert.dll", EntryPoint = "HC_ConvertFile")]
        private static extern HR_ErrorCodeConvert HC_ConvertFile([MarshalAs(UnmanagedType.LPWStr)] string inputFilePath, [MarshalAs(UnmanagedType.LPWStr)] string outputFilePath);

        #endregion

        #region File paths

        /// <summary>
        /// Every library path below is built from this folder. Static field initializers run in
        /// textual order, so these fields must stay above HeliosFilePath, whose initializer reads
        /// them through GetHeliosFilePath.
        /// </summary>
        static string RootPath = Path.GetDirectoryName(AssemblyData.Location);
        /// <summary>
        /// The value follows the running process, not the operating system. A 32-bit process on
        /// 64-bit Windows gets "x86", which matches the DLLs that process can load.
        /// </summary>
        static string Architecture = Environment.Is64BitProcess ? "x64" : "x86";
        /// <summary>
        /// The Helios path adds version and date folders under this prefix. The HDR path below has
        /// only an architecture folder under its own prefix.
        /// </summary>
        static string HeliosRelativePath = Path.Combine("ExternalDependencies", "Helios");
        static string HdrRelativePath = Path.Combine("ExternalDependencies", "Helios", "HDR");
        /// <summary>
        /// The library name is also used in the LoadLibraries error message.
        /// </summary>
        static string HeliosLibraryName = "Helios.dll";
        static string HdrLibraryName = "HDR.dll";

        // Preferred Helios version/date
        private static string PreferredHeliosVersion = "801F";
        /// <summary>
        /// This date is passed directly as the date folder for the fallback path in
        /// GetHeliosFilePath. It is not looked up in AllowedHeliosVersions.
        /// </summary>
        private static string PreferredHeliosDate = "2024-11-27";

        // Default to the preferred version/date (builtin)
        public static string HeliosFilePath { get; private set; } = GetHeliosFilePath();

        // Version and date in use
        private static string HeliosVersion { get; set; } = PreferredHeliosVersion;
        /// <summary>
        /// LoadLibraries records the date along with the version. The version checks in this class
        /// read only HeliosVersion.
        /// </summary>
        private static string HeliosDate { get; set; } = PreferredHeliosDate;

        /// <summary>
        /// This lists the known builds as (version, date) pairs. The date also names a folder in
        /// the library path.
        /// </summary>
        private static List<Tuple<string, string>> AllowedHeliosVersions()
        {
            // A new list is built on each call. Every version string appears once, so a lookup by
            // version alone finds at most one date.
            return new List<Tuple<string, string>>
            {
                new Tuple<string, string>("700D", "2015-08-27"),
                new Tuple<string, string>("700E", "2016-03-14"),
                new Tuple<string, string>("800C", "2016-12-05"),
                new Tuple<string, string>("801B", "2017-01-27"),
                new Tuple<string, string>("801C", "2017-05-03"),
                new Tuple<string, string>("801D", "2017-10-03"),
                new Tuple<string, string>("801E", "2019-03-13"),
                new Tuple<string, string>("801F", "2024-11-27"),
                new Tuple<string, string>("802A", "2017-06-14")
            };
        }


        // Get Helios file path with version lookup
        private static string GetHeliosFilePath(string heliosFilePath = null, string heliosVersion = null, string heliosDate = null)
        {
            // Candidates are tried in order: an existing explicit path, then the requested version
            // and date, then the preferred build. Only the first two must exist on disk. The
            // preferred path is returned even if the file is missing, and an exception returns
            // null.
            try
            {
                // Priority 1: Use explicit file path if provided
                var resolvedPath = heliosFilePath;
                // An explicit path that does not exist on disk is passed over without a log entry,
                // and resolution moves on to the version lookup.
                if (!string.IsNullOrEmpty(resolvedPath) && File.Exists(resolvedPath))
                    return resolvedPath;

                // Priority 2: Use provided version/date
                resolvedPath = GetHeliosFilepath(heliosVersion, heliosDate);
                // When no version was given, as in the HeliosFilePath initializer,
                // GetHeliosFilepath logs and returns null. This step then falls through to the
                // preferred build.
                if (!string.IsNullOrEmpty(resolvedPath) && File.Exists(resolvedPath))
                    return resolvedPath;

                // Priority 3: Use the preferred version/date
                resolvedPath = GetHeliosFilepath(PreferredHeliosVersion, PreferredHeliosDate);
                // Only a null or empty result is logged here. A preferred path whose file is
                // missing is returned without a message.
                if (string.IsNullOrEmpty(resolvedPath))
                    "HeliosWrapper.GetHeliosFilePath: Could not determine Helios file path, returning null".Log();
                return resolvedPath;
            }
            catch (Exception ex)
            {
                // Any exception, including one from File.Exists or Path.Combine, turns into a null
                // path with a log entry.
                ex.Log("HeliosWrapper.GetHeliosFilePath: Exception getting Helios file path");
                return null;
            }
        }

        /// <summary>
        /// This only builds the path and never checks that the file exists. Both existence checks
        /// happen in GetHeliosFilePath.
        /// </summary>
        private static string GetHeliosFilepath(string heliosVersion, string heliosDate = null)
        {
            // A null or empty version logs and returns null before the known-builds lookup runs.
            if (string.IsNullOrEmpty(heliosVersion))
            {
                "HeliosWrapper.GetHeliosFilepath: heliosVersion is null or empty, returning null".Log();
                return null;
            }

            try
            {
                // Get the version/date that matches the provided version, otherwise default to the newest one
                if (string.IsNullOrEmpty(heliosDate))
                {
                    // When no date is given, all known builds with this exact version are
                    // collected and the newest date is taken. This works because ISO dates sort
                    // correctly as strings. If the version is unknown, heliosDate stays empty and
                    // the path check below returns null.
                    var versions = AllowedHeliosVersions()?.Where(v => (v.Item1 ?? "") == (heliosVersion ?? ""));
                    // For example, "700E" with no date matches one entry and takes that entry's
                    // date, while "900" matches none and leaves heliosDate null.
                    if (versions != null && !versions.IsNullOrEmptyValrefen())
                        heliosDate = versions.MaxBy(v => v.Item2)?.Item2;
                }

                // If any path component is empty, null is returned instead of a partial path.
                if (string.IsNullOrEmpty(RootPath) || string.IsNullOrEmpty(HeliosRelativePath) || string.IsNullOrEmpty(heliosVersion) || string.IsNullOrEmpty(heliosDate) || string.IsNullOrEmpty(Architecture) || string.IsNullOrEmpty(HeliosLibraryName))
                {
                    $"HeliosWrapper.GetHeliosFilepath: One or more path components is null - RootPath={RootPath}, Version={heliosVersion}, Date={heliosDate}".Log();
                    // A null result here makes GetHeliosFilePath try its next candidate.
                    return null;
                }

                // The path is laid out as
                // root\ExternalDependencies\Helios\<version>\<date>\<x64|x86>\Helios.dll. For
                // example, "801F" gives ...\Helios\801F\2024-11-27\x64\Helios.dll in a 64-bit
                // process.
                return Path.Combine(
                    RootPath,
                    HeliosRelativePath,
                    heliosVersion,
                    heliosDate,
                    Architecture,
                    HeliosLibraryName
                );
            }
            catch (Exception ex)
            {
                // The version is included in the log so that a failing lookup can be traced to its
                // input.
                ex.Log($"HeliosWrapper.GetHeliosFilepath: Exception building file path for version '{heliosVersion}'");
                return null;
            }
        }

        /// <summary>
        /// This builds root\ExternalDependencies\Helios\HDR\&lt;x64|x86&gt;\HDR.dll. There is no
        /// version or date level, no existence check and no try block, so an exception from
        /// Path.Combine reaches LoadLibraries.
        /// </summary>
        private static string GetHdrFilepath()
        {
            return Path.Combine(
                RootPath,
                HdrRelativePath,
                Architecture,
                HdrLibraryName
            );
        }

        #endregion

        #region Initialization

        /// <summary>
        /// Helios.dll and HDR.dll are loaded from their versioned folders before any P/Invoke call
        /// into them. The call throws DllNotFoundException, wrapping the Win32 error, if either
        /// library fails to load.
        /// </summary>
        internal static void LoadLibraries(string heliosFilePath = null, string heliosVersion = null, string heliosDate = null)
        {
            // (1) Load the correct Helios library
            HeliosFilePath = GetHeliosFilePath(heliosFilePath, heliosVersion, heliosDate);
            // The version and date are recorded only when they are given, because later version
            // checks read HeliosVersion. A call with only an explicit file path leaves the
            // preferred version in place.
            if (!string.IsNullOrEmpty(heliosVersion))
                HeliosVersion = heliosVersion;
            if (!string.IsNullOrEmpty(heliosDate))
                HeliosDate = heliosDate;

            // Helios.dll is loaded by full path before any [DllImport("Helios.dll")] call. Windows
            // reuses a module that is already loaded under the same name, so the later imports
            // bind to this versioned copy and not to one found by the normal search.
            if (LoadLibraryInternal(HeliosFilePath) == IntPtr.Zero)
            {
                // GetLastWin32Error must be read right after LoadLibrary, before any other call
                // can overwrite the error code.
                var error = Marshal.GetLastWin32Error();
                // The message names the library and the full path tried. The inner Win32Exception
                // carries the saved system error code and its text.
                throw new DllNotFoundException(string.Format("Could Not load {0} Or one of its dependencies:    {1}", HeliosLibraryName, HeliosFilePath), new Win32Exception(error));
            }

            // (2) Load the correct HDR library
            var hdrFilePath = GetHdrFilepath();
            // HDR.dll is attempted only after Helios.dll has loaded, because a Helios failure has
            // already thrown.
            if (LoadLibraryInternal(hdrFilePath) == IntPtr.Zero)
            {
                // The error is read immediately after the failed load, for the same reason as
                // above.
                var error = Marshal.GetLastWin32Error();        
                throw new DllNotFoundException(string.Format("Could not load {0} or one of its dependencies:  {1}", HdrLibraryName, hdrFilePath), new Win32Exception(error));

            }
        }

        /// <summary>
        /// Each read calls into the engine again, and nothing is cached.
        /// </summary>
        internal static string Version
        {
            get
            {
                // The string is 2048 spaces long, so the native side gets a buffer of that length.
                string buffer = new string(' ', 2048);
                // Conversion.Hex writes the integer in uppercase hexadecimal without a prefix. For
                // example, 2049 becomes "801".
                var hexVersion = Conversion.Hex(HR_GetDLL_Version(buffer));
                // Trim removes the space padding at both ends.
                buffer = buffer.Trim();
                // The result has the form "Helios x64 <hex> <text>", with the architecture taken
                // from the running process.
                return $"Helios {Architecture} {hexVersion} {buffer}";
            }
        }

        /// <summary>
        /// The caller's list is reused and holds only the returned lines. The engine's code is
        /// returned separately.
        /// </summary>
        internal static HR_ErrorCode GetErrorInfo(List<string> messages)
        {
            // The engine writes its message into this buffer. Trim removes surrounding
            // whitespace, the NUL character is then stripped, and the text is split into one entry
            // per line.
            var builder = new StringBuilder(2048);
            // The call writes into the builder's buffer, and the error code is kept to return at
            // the end.
            var result = HR_GetErrorInfo(builder);
            string buffer = builder.ToString();

            // The caller's list is cleared first, so after the call it holds only the engine's
            // current messages.
            messages.Clear();
            // For example, "a\nb" yields the entries "a" and "b". An empty message yields a single
            // empty entry, because Split always returns at least one element. Only '\n' is split
            // on, so with Windows line breaks every entry but the last keeps a trailing carriage
            // return.
            messages.AddRange(
                buffer.Trim().RemoveRight(Conversions.ToString(Convert.ToChar(0))).Split('\n')
            );

            // The code is returned unchanged, even when the message list is empty.
            return result;
        }

        /// <summary>
        /// This reads only the recorded HeliosVersion, not the loaded DLL, so it reflects what
        /// LoadLibraries was told.
        /// </summary>
        internal static bool AnnualDaylightCapable()
        {
            // This is an ordinal string comparison, not a numeric one. For example, "700E" sorts
            // before "800", while "800C", "801F" and "802A" sort at or after it. Every version
            // check in this class uses this same test.
            return (string.CompareOrdinal(HeliosVersion, "800") >= 0);
        }

        /// <summary>
        /// This is true only when the engine returns HR_Boolean.True. Any other value counts as
        /// failure.
        /// </summary>
        internal static bool OpenRenderer(string environmentFilePath) => HR_OpenRenderer(environmentFilePath) == HR_Boolean.True;
        /// <summary>
        /// This overload also passes a debug log path to the engine. Success is judged in the same
        /// way.
        /// </summary>
        internal static bool OpenRenderer(string environmentFilePath, string debugLogFilePath) => HR_OpenRendererDebug(environmentFilePath, debugLogFilePath) == HR_Boolean.True;
        internal static void CloseRenderer() => HR_CloseRenderer();

        #endregion

        #region I/O

        /// <summary>
        /// Success means the engine returned True. No file check is made on the managed side.
        /// </summary>
        internal static bool SaveEnvironment(string filepath)
            => HR_SaveEnvironment(filepath) == HR_Boolean.True;

        /// <summary>
        /// The engine reports whether the restored scene is an annual-daylight environment, and
        /// that flag is converted to bool for the caller.
        /// </summary>
        internal static bool RestoreEnvironment(string filepath, ref bool annualDaylightEnvironment)
        {
            // The local is set to False first because a ref argument must be definitely assigned.
            // It is converted to bool after the call.
            var _annualDaylightEnvironment = HR_Boolean.False;
            // The engine's own result is kept separately from the flag, and each is converted on
            // its own.
            var result = HR_RestoreEnvironment(filepath, ref _annualDaylightEnvironment);
            annualDaylightEnvironment = _annualDaylightEnvironment.FromHeliosBoolean();
            // The flag is copied out even when the restore failed, so callers should check the
            // return value first.
            return result == HR_Boolean.True;
        }

        /// <summary>
        /// The older updater returns 1 on success.
        /// </summary>
        internal static bool UpdgradeEnvironment(string filepath) => HU_UpdateFile(filepath) == 1;

        /// <summary>
        /// This is true only when the engine reports True for the write.
        /// </summary>
        internal static bool SaveDisplayData(string filepath) => HR_WriteDisplayData(filepath) == HR_Boolean.True;

        #endregion

        #region   Envrionment and Scene I/O (preferences)

        internal static bool CoplanarMergingEnabled
        {
            // This reads and writes the engine's global state directly, with no caching on the
            // managed side.
            get { return HR_GetMerge() == HR_Boolean.True; }
            set { HR_SetMerge(value.ToHeliosBoolean()); }
        }

        /// <summary>
        /// Two separate native calls fill the three modifiers. The first fills the patch and
        /// element levels, and the second fills the transition level.
        /// </summary>
        internal static void GetMeshLevelModifiers(
            ref MeshLevelModifier patchLevelModifier,
            ref MeshLevelModifier elementLevelModifier,
            ref MeshLevelModifier daylightTransitionPatchLevelModifer
        )
        {
            HR_GetMeshLevelMod(ref patchLevelModifier, ref elementLevelModifier);
            HR_GetTransLevelMod(ref daylightTransitionPatchLevelModifer);
        }

        /// <summary>
        /// The transition modifier is taken by ref but is only passed through to the engine.
        /// </summary>
        internal static void SetMeshLevelModifiers(
            MeshLevelModifier patchLevelModifier,
            MeshLevelModifier elementLevelModifier,
            ref MeshLevelModifier daylightTransitionPatchLevelModifer
        )
        {
            // The two native setters run one after the other. If the second fails inside the
            // engine, the first has already been applied.
            HR_SetMeshLevelMod(patchLevelModifier, elementLevelModifier);
            HR_SetTransLevelMod(daylightTransitionPatchLevelModifer);
        }

        /// <summary>
        /// All four values come back through ref in the order of the native call.
        /// </summary>
        internal static void GetMeshParameters(
            ref double maximumFaceAspectRatio,
            ref double maximumFacePlanarTolerance,
            ref double minimumFaceArea,
            ref double minimumFaceDimension
        )
        {
            HR_GetMeshParameters(ref maximumFaceAspectRatio, ref maximumFacePlanarTolerance, ref minimumFaceArea, ref minimumFaceDimension);
        }

        /// <summary>
        /// The values are passed in the same order that GetMeshParameters returns them.
        /// </summary>
        internal static void SetMeshParameters(
            double maximumFaceAspectRatio,
            double maximumFacePlanarTolerance,
            double minimumFaceArea,
            double minimumFaceDimension
        )
        {
            HR_SetMeshParameters(maximumFaceAspectRatio, maximumFacePlanarTolerance, minimumFaceArea, minimumFaceDimension);
        }


        /// <summary>
        /// The engine's flag goes into a local HR_Boolean and is converted afterwards, because ref
        /// arguments must match the native type.
        /// </summary>
        internal static void GetLuminaireSubdivisionModifiers(ref LuminaireSubdivisionLevel modifier, ref bool enabled)
        {
            HR_Boolean _enabled = HR_Boolean.False;
            HR_GetLumSubMod(ref modifier, ref _enabled);
            // Only HR_Boolean.True gives true.
            enabled = (_enabled == HR_Boolean.True);
        }

        internal static void SetLuminaireSubdivisionModifiers(LuminaireSubdivisionLevel modifier, bool enabled)
        {
            // The level is passed as given, and the flag is converted with ToHeliosBoolean.
            HR_SetLumSubMod(modifier, enabled.ToHeliosBoolean());
        }

        #endregion

        #region   Radiosity Engine

        /// <summary>
        /// The daylighting flag is converted, and the step limit and both criteria are passed
        /// through as given.
        /// </summary>
        internal static bool StartRadiosityCalculation(
            bool Daylighting,
            int MaximumRadiositySteps,
            double ExteriorStoppingCriterion,
            double InteriorStoppingCriterion
        )
        {
            // This is true only when the engine accepts the start.
            return (HR_StartRadCalc(Daylighting.ToHeliosBoolean(), MaximumRadiositySteps, ExteriorStoppingCriterion, InteriorStoppingCriterion) == HR_Boolean.True);
        }

        /// <summary>
        /// These one-line wrappers add nothing but names. Their effect depends entirely on the
        /// engine's current calculation state.
        /// </summary>
        internal static void SuspendRadiosityCalculation() => HR_SuspendRadCalc();
        internal static void ResumeRadiosityCalculation() => HR_ResumeRadCalc();
        internal static void StopRadiosityCalculation() => HR_StopRadCalc();
        internal static void RestartRadiosityCalculation() => HR_Restart();
        /// <summary>
        /// The done flag is compared with True, so any other engine value reads as not done.
        /// </summary>
        internal static bool IsRadiosityCalculationComplete() => HR_IsRadCalcDone() == HR_Boolean.True;
        internal static HR_CalculationState GetRadiosityCalculationState() => HR_GetRadCalcState();
        /// <summary>
        /// The three outputs are written directly into the caller's refs.
        /// </summary>
        internal static void GetRadiosityStatistics(ref int stepCount, ref double exteriorConvergence, ref double interiorConvergence)
            => HR_GetRadStatistics(ref stepCount, ref exteriorConvergence, ref interiorConvergence);
        /// <summary>
        /// These are the engine's step totals, in the native order sunlight, electric, skylight,
        /// transition, which differs from the progress call below.
        /// </summary>
        internal static void GetRadiosityStepTotals(ref int directSunlightStepCount, ref int directElectricStepCount, ref int diffuseSkylightStepCount, ref int daylightTransitionStepCount)
            => HR_GetNumRadSteps(ref directSunlightStepCount, ref directElectricStepCount, ref diffuseSkylightStepCount, ref daylightTransitionStepCount);
        /// <summary>
        /// These are the current per-phase counts. The parameter order matches HR_GetRadProgress,
        /// with electric fourth.
        /// </summary>
        internal static void GetRadiosityStepCounts(ref int directSunlightStepCount, ref int directSunlightBsdfStepCount, ref int diffuseSkylightStepCount, ref int directElectricStepCount, ref int exteriorRadiosityStepCount, ref int daylightTransitionStepCount, ref int interiorRadiosityStepCount)
            => HR_GetRadProgress(ref directSunlightStepCount, ref directSunlightBsdfStepCount, ref diffuseSkylightStepCount, ref directElectricStepCount, ref exteriorRadiosityStepCount, ref daylightTransitionStepCount, ref interiorRadiosityStepCount);


        internal static void GetRadiosityParameters(
            ref bool AmbientExitanceEnabled,
            ref double AmbientExitanceLevel,
            ref double AmbientExitanceColorBleed,
            ref bool PositiveOvershootEnabled,
            ref bool SecondarySourcesEnabled,
            ref double SecondarySourceThreshold,
            ref bool TransitionSurfaceColorBleedEnabled
        )
        {
            // Each flag is read into a local HR_Boolean, and the doubles go straight into the
            // caller's refs.
            HR_Boolean _AmbientExitanceEnabled = HR_Boolean.False;
            HR_Boolean _PositiveOvershootEnabled = HR_Boolean.False;
            HR_Boolean _SecondarySourcesEnabled = HR_Boolean.False;
            HR_Boolean _TransitionSurfaceColorBleedEnabled = HR_Boolean.False;

            HR_GetRadParameters(ref _AmbientExitanceEnabled, ref AmbientExitanceLevel, ref AmbientExitanceColorBleed, ref _PositiveOvershootEnabled, ref _SecondarySourcesEnabled, ref SecondarySourceThreshold, ref _TransitionSurfaceColorBleedEnabled);
            AmbientExitanceEnabled = (_AmbientExitanceEnabled == HR_Boolean.True);
            PositiveOvershootEnabled = (_PositiveOvershootEnabled == HR_Boolean.True);
            SecondarySourcesEnabled = (_SecondarySourcesEnabled == HR_Boolean.True);
            // The engine reports a "disabled" flag, so enabled is true when that flag is False.
            // For example, an engine value of True gives false here.
            TransitionSurfaceColorBleedEnabled = (_TransitionSurfaceColorBleedEnabled == HR_Boolean.False);
        }

        internal static void SetRadiosityParameters(
            bool AmbientExitanceEnabled,
            double AmbientExitanceLevel,
            double AmbientExitanceColorBleed,
            bool PositiveOvershootEnabled,
            bool SecondarySourcesEnabled,
            double SecondarySourceThreshold,
            bool TransitionSurfaceColorBleedEnabled
        )
        {
            // The engine takes a "disabled" flag, so the public "enabled" value is inverted before
            // it is passed. For example, true is sent as HR_Boolean.False.
            HR_SetRadParameters(AmbientExitanceEnabled.ToHeliosBoolean(), AmbientExitanceLevel, AmbientExitanceColorBleed, PositiveOvershootEnabled.ToHeliosBoolean(), SecondarySourcesEnabled.ToHeliosBoolean(), SecondarySourceThreshold, (!TransitionSurfaceColorBleedEnabled).ToHeliosBoolean());
        }

        /// <summary>
        /// The levels, areas and thresholds go straight into the caller's refs. Only the two flags
        /// need locals for conversion.
        /// </summary>
        internal static void GetAdaptiveSubdivisionParameters(
            ref AdaptiveSubdivisionLevel ExteriorSubdivisionLevel,
            ref AdaptiveSubdivisionLevel InteriorSubdivisionLevel,
            ref double ExteriorElementArea,
            ref double InteriorElementArea,
            ref double ExteriorLuminanceThresold,
            ref double InteriorLuminanceThresold,
            ref bool ExteriorEnabled,
            ref bool InteriorEnabled
        )
        {
            HR_Boolean _ExerteriorEnabled = HR_Boolean.False;
            HR_Boolean _InteriorEnabled = HR_Boolean.False;

            HR_GetAdaptParameters(ref ExteriorSubdivisionLevel, ref InteriorSubdivisionLevel, ref ExteriorElementArea, ref InteriorElementArea, ref ExteriorLuminanceThresold, ref InteriorLuminanceThresold, ref _ExerteriorEnabled, ref _InteriorEnabled);
            ExteriorEnabled = (_ExerteriorEnabled == HR_Boolean.True);
            // Only HR_Boolean.True gives true for each flag.
            InteriorEnabled = (_InteriorEnabled == HR_Boolean.True);
        }

        internal static void SetAdaptiveSubdivisionParameters(
            AdaptiveSubdivisionLevel ExteriorSubdivisionLevel,
            AdaptiveSubdivisionLevel InteriorSubdivisionLevel,
            double ExteriorElementArea,
            double InteriorElementArea,
            double ExteriorLuminanceThresold,
            double InteriorLuminanceThresold,
            bool ExteriorEnabled,
            bool InteriorEnabled
        )
        {
            // The two flags are converted, and the other six values are passed in native order.
            HR_SetAdaptParameters(ExteriorSubdivisionLevel, InteriorSubdivisionLevel, ExteriorElementArea, InteriorElementArea, ExteriorLuminanceThresold, InteriorLuminanceThresold, ExteriorEnabled.ToHeliosBoolean(), InteriorEnabled.ToHeliosBoolean());
        }

        /// <summary>
        /// The property reads and writes the engine's value on each access, with no managed copy.
        /// </summary>
        internal static double MinimumDirectIlluminance
        {
            get { return HR_GetMinDirectIllum(); }
            set { HR_SetMinDirectIllum(value); }
        }

        #endregion

        #region OpenGL Display

        /// <summary>
        /// The flat-shaded flag is converted and passed on. No result is returned.
        /// </summary>
        internal static void CaptureEnvironment(bool flatShaded) => HR_CaptureEnvironment(flatShaded.ToHeliosBoolean());

        /// <summary>
        /// The flag is converted before it is passed on.
        /// </summary>
        internal static void EnableDisplayListOpenGL(bool enabled) => HR_EnableDisplayList(enabled.ToHeliosBoolean());

        /// <summary>
        /// The signature always carries displayAnnualDaylightMeters, so callers can pass the same
        /// arguments for every engine version. The flag is dropped for pre-800 engines.
        /// </summary>
        internal static void BuildDisplayListOpenGL(
            int displayListIndex,
            HR_DisplayMode displayMode,
            HR_DisplayComponent displayComponent,
            bool texturesEnabled,
            bool maximumEnabled,
            bool illuminanceMode,
            bool displayPolygonOutlines,
            bool coloredPolygonOutlines,
            bool displaySkyDome,
            bool displayTransitionSurfaceOrientationVectors,
            bool displayLuminousBox,
            bool displayAnnualDaylightMeters,
            bool excludeBlackPolygons,
            HR_LuminousBoxDisplayMode luminousBoxMode
        )
        {
            // For version 800 and later, "HR_BuildDisplayList" takes an extra
            // annual-daylight-meters flag before excludeBlackPolygons. The older entry point has
            // no slot for that flag, so displayAnnualDaylightMeters is dropped for pre-800
            // engines.
            if (string.CompareOrdinal(HeliosVersion, "800") >= 0)
                HR_BuildDisplayList_800(
                    displayListIndex,
                    displayMode,
                    displayComponent,
                    texturesEnabled.ToHeliosBoolean(),
                    maximumEnabled.ToHeliosBoolean(),
                    illuminanceMode.ToHeliosBoolean(),
                    displayPolygonOutlines.ToHeliosBoolean(),
                    coloredPolygonOutlines.ToHeliosBoolean(),
                    displaySkyDome.ToHeliosBoolean(),
                    displayTransitionSurfaceOrientationVectors.ToHeliosBoolean(),
                    displayLuminousBox.ToHeliosBoolean(),
                    displayAnnualDaylightMeters.ToHeliosBoolean(),
                    excludeBlackPolygons.ToHeliosBoolean(),
                    luminousBoxMode
                );
            else
                HR_BuildDisplayList_700(
                    displayListIndex,
                    displayMode,
                    displayComponent,
                    texturesEnabled.ToHeliosBoolean(),
                    maximumEnabled.ToHeliosBoolean(),
                    illuminanceMode.ToHeliosBoolean(),
                    displayPolygonOutlines.ToHeliosBoolean(),
                    coloredPolygonOutlines.ToHeliosBoolean(),
                    displaySkyDome.ToHeliosBoolean(),
                    displayTransitionSurfaceOrientationVectors.ToHeliosBoolean(),
                    displayLuminousBox.ToHeliosBoolean(),
                    excludeBlackPolygons.ToHeliosBoolean(),
                    luminousBoxMode
                );
        }

        /// <summary>
        /// The display settings from here on are plain engine getters and setters, read fresh on
        /// each access.
        /// </summary>
        internal static HR_DisplayEnvironment DisplayEnvironment
        {
            get { return HR_GetEnvDisplay(); }
            set { HR_SetEnvDisplay(value); }
        }

        internal static HR_DisplayColor DisplayColor
        {
            get { return HR_GetColor(); }
            set { HR_SetColor(value); }
        }

        internal static double DisplayExposure
        {
            get { return HR_GetExposure(); }
            set { HR_SetExposure(value); }
        }

        internal static double DisplayGamma
        {
            get { return HR_GetGamma(); }
            set { HR_SetGamma(value); }
        }

        internal static double MaximumDisplayLuminance
        {
            // The engine returns this value through a ref argument rather than as a return value.
            get { var value = 0D; HR_GetDisplayLumin(ref value); return value; }
            set { HR_SetDisplayLumin(value); }
        }

        internal static double MaximumDisplayIlluminance
        {
            // Like the luminance maximum above, this value is returned through a ref argument that
            // starts at 0.
            get { var value = 0D; HR_GetDisplayIllum(ref value); return value; }
            set { HR_SetDisplayIllum(value); }
        }

        internal static double DisplayCorelatedColorTemperature
        {
            get { return HR_GetCCT(); }
            set { HR_SetCCT(value); }
        }

        #endregion

        #region Misc Environment Statistics

        /// <summary>
        /// The six components are read into locals and then packed into the two vectors. The
        /// caller's incoming vectors are overwritten.
        /// </summary>
        internal static void GetEnvironmentLimits(ref Vector3 max, ref Vector3 min)
        {
            var xMax = 0D;
            var yMax = 0D;
            var zMax = 0D;
            var xMin = 0D;
            var yMin = 0D;
            var zMin = 0D;
            // The native order is all three maxima, then all three minima.
            HR_GetEnvLimits(ref xMax, ref yMax, ref zMax, ref xMin, ref yMin, ref zMin);
            max = new Vector3(xMax, yMax, zMax);
            min = new Vector3(xMin, yMin, zMin);
        }

        internal static void GetEnvrionmentStatistics(
            ref long instanceCount,
            ref long surfaceCount,
            ref long patchCount,
            ref long elementCount,
            ref long vertexCount,
            ref int luminaireCount,
            ref int attributesCount,
            ref int photometricFilesCount,
            ref int textureCount,
            ref int lightingChannelCount
        )
        {
            // From version 800, the native statistics call has an extra BSDF file count. That
            // count is read into a local variable and not passed back to the caller.
            if (string.CompareOrdinal(HeliosVersion, "800") >= 0)
            {
                int bsdfFilesCount = 0;
                HR_GetEnvStatistics_800(ref instanceCount, ref surfaceCount, ref patchCount, ref elementCount, ref vertexCount, ref luminaireCount, ref attributesCount, ref photometricFilesCount, ref bsdfFilesCount, ref textureCount, ref lightingChannelCount);
            }
            else
            {
                HR_GetEnvStatistics_700(ref instanceCount, ref surfaceCount, ref patchCount, ref elementCount, ref vertexCount, ref luminaireCount, ref attributesCount, ref photometricFilesCount, ref textureCount, ref lightingChannelCount);
            }
        }

        #endregion

        #region Photometric Meter

        /// <summary>
        /// All ten values are written directly into the caller's refs in native order.
        /// </summary>
        internal static void GetPhotometricStatistics(
            ref double maxExteriorLuminance,
            ref double maxInteriorLuminance,
            ref double minExteriorLuminance,
            ref double minInteriorLuminance,
            ref double maxExteriorIlluminance,
            ref double maxInteriorIlluminance,
            ref double minExteriorIlluminance,
            ref double minInteriorIlluminance,
            ref double maxExteriorReflectedLuminance,
            ref double maxInteriorReflectedLuminance
        )
        {
            HR_GetPhotoStatistics(ref maxExteriorLuminance, ref maxInteriorLuminance, ref minExteriorLuminance, ref minInteriorLuminance, ref maxExteriorIlluminance, ref maxInteriorIlluminance, ref minExteriorIlluminance, ref minInteriorIlluminance, ref maxExteriorReflectedLuminance, ref maxInteriorReflectedLuminance);
        }

        /// <summary>
        /// This converts the flag in and the result out. Only True from the engine gives true.
        /// </summary>
        internal static bool OpenMeter(bool dynamic) => HR_OpenMeter(dynamic.ToHeliosBoolean()).FromHeliosBoolean();
        internal static void CloseMeter() => HR_CloseMeter();
        /// <summary>
        /// completedCount is updated even when the calculation is not yet done.
        /// </summary>
        internal static bool IsMeterCalculationComplete(ref int completedCount) => HR_IsPhotoCalcDone(ref completedCount).FromHeliosBoolean();
        internal static void StopMeterCalculation() => HR_StopPhotoCalc();

        /// <summary>
        /// The multiplier goes straight into the caller's ref. The ray-direction flag goes through
        /// a local for conversion.
        /// </summary>
        internal static void GetMeterParameters(ref double visibilityRayLengthMultiplier, ref bool classicRayDirection)
        {
            HR_Boolean _classicRayDirection = HR_Boolean.False;
            HR_GetPhotoParameters(ref visibilityRayLengthMultiplier, ref _classicRayDirection);
            classicRayDirection = _classicRayDirection.FromHeliosBoolean();
        }

        /// <summary>
        /// The multiplier is passed as given, and the flag is converted.
        /// </summary>
        internal static void SetMeterParameters(double visibilityRayLengthMultiplier, bool classicRayDirection)
            => HR_SetPhotoParameters(visibilityRayLengthMultiplier, classicRayDirection.ToHeliosBoolean());

        /// <summary>
        /// The vectors are split into components. The return value is the total, and the direct
        /// part comes back through the ref.
        /// </summary>
        internal static double CalculateIlluminance(Vector3 position, Vector3 direction, ref double directIlluminance, bool interior)
            => HR_CalcIlluminance(position.X, position.Y, position.Z, direction.X, direction.Y, direction.Z, ref directIlluminance, interior.ToHeliosBoolean());

        /// <summary>
        /// This is the array form. The caller owns the native buffers for positions, directions and
        /// results, and the engine fills the result buffers.
        /// </summary>
        internal static bool CalculateIlluminance(
            IntPtr meterPositions,
            IntPtr meterDirections,
            IntPtr totalIlluminance,
            IntPtr directIlluminance,
            bool interior
        )
        {
            // The four IntPtr parameters are local copies, so the engine receives the addresses of
            // those copies. Any change the engine makes to the pointer values themselves is not
            // seen by the caller.
            return (HR_CalcIllumArray(ref meterPositions, ref meterDirections, ref totalIlluminance, ref directIlluminance, interior.ToHeliosBoolean()) == HR_Boolean.True);
        }

        /// <summary>
        /// The intersection point is rebuilt into a new Vector3 from three locals. The returned
        /// double is the engine's result for the point.
        /// </summary>
        internal static double CalculateLuminanceMeterIlluminance(Vector3 position, Vector3 direction, ref Vector3 intersection)
        {
            var x = 0D;
            var y = 0D;
            var z = 0D;
            var value = HR_CalcPointIllum(position.X, position.Y, position.Z, direction.X, direction.Y, direction.Z, ref x, ref y, ref z);
            intersection = new Vector3(x, y, z);
            return value;
        }

        /// <summary>
        /// This has the same shape as CalculateLuminanceMeterIlluminance but calls the exitance
        /// entry point.
        /// </summary>
        internal static double CalculateLuminanceMeterExitance(Vector3 position, Vector3 direction, ref Vector3 intersection)
        {
            var x = 0D;
            var y = 0D;
            var z = 0D;
            var value = HR_CalcPointExitance(position.X, position.Y, position.Z, direction.X, direction.Y, direction.Z, ref x, ref y, ref z);
            intersection = new Vector3(x, y, z);
            return value;
        }

        /// <summary>
        /// Only the X and Y components of the orientation are passed, so the direction is
        /// horizontal.
        /// </summary>
        internal static double CalculateUnifiedGlareRating(Vector3 position, Vector3 orientationHorizontal, bool metricUnits)
            => HR_CalcUGR(position.X, position.Y, position.Z, orientationHorizontal.X, orientationHorizontal.Y, metricUnits.ToHeliosBoolean());

        /// <summary>
        /// As in the illuminance array form, the pointers are passed as addresses of local copies.
        /// </summary>
        internal static bool CalculateUnifiedGlareRating(IntPtr meterPositions, IntPtr meterDirections, IntPtr values, bool metricUnits)
        {
            return (HR_CalcUGRArray(ref meterPositions, ref meterDirections, ref values, metricUnits.ToHeliosBoolean()) == HR_Boolean.True);
        }

        /// <summary>
        /// Only the position is used. There is no direction argument.
        /// </summary>
        internal static double CalculateDaylightFactor(Vector3 position, bool interior, bool considerTransitionSurfacesAsOpenings)
            => HR_CalcSkyFactor(position.X, position.Y, position.Z, interior.ToHeliosBoolean(), considerTransitionSurfacesAsOpenings.ToHeliosBoolean());

        /// <summary>
        /// This is the array form. The caller owns the native buffers behind the pointers.
        /// </summary>
        internal static bool CalculateDaylightFactor(IntPtr meterPositions, IntPtr values, bool interior, bool considerTransitionSurfacesAsOpenings)
        {
            // The two pointers are passed by ref to local copies, and both flags are converted.
            return (HR_CalcSkyFactorArray(ref meterPositions, ref values, interior.ToHeliosBoolean(), considerTransitionSurfacesAsOpenings.ToHeliosBoolean()) == HR_Boolean.True);
        }

        /// <summary>
        /// The engine returns the basis value directly.
        /// </summary>
        internal static double CalculateDaylightFactorBasis() => HR_CalcSkyFactorBasis();

        #endregion

        #region   Daylighting

        internal static void EnableDaylight(
            bool enabled,
            bool exclusive,
            bool skyColorEnabled,
            bool fastApproximateSkylightEnabled,
            bool AnnualDaylightEnabled
        )
        {
            // The five flags are converted and passed in the native order.
            HR_EnableDaylight(enabled.ToHeliosBoolean(), exclusive.ToHeliosBoolean(), skyColorEnabled.ToHeliosBoolean(), fastApproximateSkylightEnabled.ToHeliosBoolean(), AnnualDaylightEnabled.ToHeliosBoolean());
        }

        internal static void GetSolarParameters(
            ref double latitude,
            ref double longitude,
            ref double compass,
            ref int julianDate,
            ref int hour,
            ref int minute,
            ref double timeZone,
            ref bool daylightSavingsTime,
            ref HR_DaylightSkyCondition skyType,
            ref double perezDiffuseHorizontal,
            ref double perezDirectNormal,
            ref double measuredZenithLuminance,
            ref double perezDewpointTemerature,
            ref HR_Units units,
            ref bool perezIlluminance
        )
        {
            // Both flags go through locals of the native type and are converted after the call.
            HR_Boolean _daylightSavingsTime = HR_Boolean.False;
            HR_Boolean _perezIlluminance = HR_Boolean.False;

            // Only the 800+ entry point has a time-zone parameter. With a pre-800 engine, timeZone
            // is left as the caller passed it.
            if (string.CompareOrdinal(HeliosVersion, "800") >= 0)
            {
                HR_GetSolarParameters_800(ref latitude, ref longitude, ref compass, ref julianDate, ref hour, ref minute, ref timeZone, ref _daylightSavingsTime, ref skyType, ref perezDiffuseHorizontal, ref perezDirectNormal, ref measuredZenithLuminance, ref perezDewpointTemerature, ref units, ref _perezIlluminance);
                // Version 800+ reports the time zone with the opposite sign from the one this
                // wrapper exposes, so the value is negated on the way out. For example, an engine
                // value of 5 is returned as -5. SetSolarParameters negates it again on the way in,
                // so a get followed by a set gives back the same engine value.
                timeZone = -timeZone;
            }
            else
            {
                HR_GetSolarParameters_700(ref latitude, ref longitude, ref compass, ref julianDate, ref hour, ref minute, ref _daylightSavingsTime, ref skyType, ref perezDiffuseHorizontal, ref perezDirectNormal, ref measuredZenithLuminance, ref perezDewpointTemerature, ref units, ref _perezIlluminance);
            }

            // Only HR_Boolean.True gives true, whichever entry point was used.
            daylightSavingsTime = (_daylightSavingsTime == HR_Boolean.True);
            perezIlluminance = (_perezIlluminance == HR_Boolean.True);
        }


        /// <summary>
        /// The caller's timeZone is negated before it reaches an 800 or later engine, and it is not
        /// passed to older ones. The return value is true only when the engine reports True.
        /// </summary>
        internal static bool SetSolarParameters(
            double latitude,
            double longitude,
            double compass,
            int julianDate,
            int hour,
            int minute,
            double timeZone,
            bool daylightSavingsTime,
            HR_DaylightSkyCondition skyType,
            double perezDiffuseHorizontal,
            double perezDirectNormal,
            double measuredZenithLuminance,
            double perezDewpointTemerature,
            HR_Units units,
            bool perezIlluminance
        )
        {
            // Both native signatures share the "HR_SetSolarParameters" entry point but differ in
            // their argument list. Passing the wrong overload for the loaded engine would shift
            // every later argument, so the choice follows HeliosVersion.
            if (string.CompareOrdinal(HeliosVersion, "800") >= 0)
                return (HR_SetSolarParameters_800(
                    latitude,
                    longitude,
                    compass,
                    julianDate,
                    hour,
                    minute,
                    -timeZone,
                    daylightSavingsTime.ToHeliosBoolean(),
                    skyType,
                    perezDiffuseHorizontal,
                    perezDirectNormal,
                    measuredZenithLuminance,
                    perezDewpointTemerature,
                    units,
                    perezIlluminance.ToHeliosBoolean()
                ) == HR_Boolean.True);
            else
                return (HR_SetSolarParameters_700(
                    latitude,
                    longitude,
                    compass,
                    julianDate,
                    hour,
                    minute,
                    daylightSavingsTime.ToHeliosBoolean(),
                    skyType,
                    perezDiffuseHorizontal,
                    perezDirectNormal,
                    measuredZenithLuminance,
                    perezDewpointTemerature,
                    units,
                    perezIlluminance.ToHeliosBoolean()
                ) == HR_Boolean.True);
        }

        /// <summary>
        /// The centre comes back as three doubles and is packed into a new Vector3. The radius goes
        /// straight into the caller's ref.
        /// </summary>
        internal static void GetSkyDome(ref Vector3 center, ref double radius)
        {
            var x = 0D;
            var y = 0D;
            var z = 0D;
            HR_GetSkyDome(ref x, ref y, ref z, ref radius);
            center = new Vector3(x, y, z);
        }

        /// <summary>
        /// The centre vector is split into components for the native call.
        /// </summary>
        internal static void SetSkyDome(Vector3 center, double radius) => HR_SetSkyDome(center.X, center.Y, center.Z, radius);

        /// <summary>
        /// Both angles pass through unchanged in either direction.
        /// </summary>
        internal static void GetSolarPosition(ref double altitudeAngle, ref double azimuthAngle) => HR_GetSolarPosition(ref altitudeAngle, ref azimuthAngle);
        internal static void SetSolarPosition(double altitudeAngle, double azimuthAngle) => HR_SetSolarPosition(altitudeAngle, azimuthAngle);

        /// <summary>
        /// Each read calls the engine, and nothing is cached.
        /// </summary>
        internal static double SkyZenithLuminance => HR_GetZenithLumin();

        /// <summary>
        /// The two outputs are written directly into the caller's refs.
        /// </summary>
        internal static void GetWeatherData(ref int weatherStationId, ref int weatherRecordsCount) => HR_GetWeatherData(ref weatherStationId, ref weatherRecordsCount);
        /// <summary>
        /// The two pointers are by-value copies here and are passed to the engine by ref. The
        /// caller's pointer variables are not changed.
        /// </summary>
        internal static void SetWeatherData(int weatherStationId, IntPtr sampleData, IntPtr weatherData) => HR_SetWeatherData(weatherStationId, ref sampleData, ref weatherData);
        /// <summary>
        /// Record indices are zero-based in this wrapper and one-based in the engine. Index 0 here
        /// is record 1 there.
        /// </summary>
        internal static bool GetWeatherRecord(int index, ref int day, ref int hour, ref int minute, ref double dewPointTemperature, ref double diffuseHorizontalIrradiance, ref double directNormalIrradiance)
            => HR_GetWeatherRecord(index + 1, ref day, ref hour, ref minute, ref dewPointTemperature, ref diffuseHorizontalIrradiance, ref directNormalIrradiance).FromHeliosBoolean();
        /// <summary>
        /// The same zero-based to one-based shift as GetWeatherRecord applies here.
        /// </summary>
        internal static bool SetWeatherRecord(int index) => HR_SetWeatherRecord(index + 1).FromHeliosBoolean();

        internal static void GetAnnualDaylightParameters(ref double latitude, ref double longitude, ref double compass, ref double timeZone, ref HR_Units units)
        {
            // Only the 800+ entry point reports a time zone, and it is negated here, as in
            // GetSolarParameters. With a pre-800 engine, timeZone keeps the caller's value.
            if (string.CompareOrdinal(HeliosVersion, "800") >= 0)
            {
                HR_GetDynDayParam_800(ref latitude, ref longitude, ref compass, ref timeZone, ref units);
                timeZone = -timeZone;
            }
            else
                HR_GetDynDayParam_700(ref latitude, ref longitude, ref compass, ref units);
        }

        internal static void SetAnnualDaylightParameters(double latitude, double longitude, double compass, double timeZone, HR_Units units)
        {
            if (string.CompareOrdinal(HeliosVersion, "800") >= 0)
            {
                // The time zone is negated before it reaches the engine, matching the sign used by
                // GetAnnualDaylightParameters. The pre-800 entry point has no time zone, so the
                // value is not passed there.
                HR_SetDynDayParam_800(latitude, longitude, compass, -timeZone, units);
                timeZone = -timeZone;
            }
            else
                HR_SetDynDayParam_700(latitude, longitude, compass, units);
        }

        /// <summary>
        /// The caller owns the node buffer. The engine returns the index of the new meter, with its
        /// position and direction.
        /// </summary>
        internal static bool InsertAnnualDaylightMeter(
            int layerIndex,
            IntPtr nodesPointer,
            bool quadrilateral,
            bool exterior,
            ref int meterIndex,
            ref Vector3 position,
            ref Vector3 direction
        )
        {
            // The position and direction are read into locals and then packed into vectors for the
            // caller.
            var positionX = 0D;
            var positionY = 0D;
            var positionZ = 0D;
            var directionX = 0D;
            var directionY = 0D;
            var directionZ = 0D;

            // nodesPointer is a by-value copy inside this method, so anything the engine writes to
            // that pointer variable is not passed back. meterIndex, on the other hand, is the
            // caller's own ref.
            var result = HR_InsertDynDayMeter(ref nodesPointer, quadrilateral.ToHeliosBoolean(), exterior.ToHeliosBoolean(), ref meterIndex, ref positionX, ref positionY, ref positionZ, ref directionX, ref directionY, ref directionZ);
            position = new Vector3(positionX, positionY, positionZ);
            direction = new Vector3(directionX, directionY, directionZ);
            // The vectors are written even when the insert failed, so callers should check the
            // return value first.
            return result.FromHeliosBoolean();
        }

        internal static bool QueryAnnualDaylightMeter(
            int meterIndex,
            int layerIndex,
            ref IntPtr nodesPointer,
            ref bool quadrilateral,
            ref bool exterior,
            ref Vector3 position,
            ref Vector3 direction
        )
        {
            var positionX = 0D;
            var positionY = 0D;
            var positionZ = 0D;
            var directionX = 0D;
            var directionY = 0D;
            var directionZ = 0D;
            // Both flags are read into HR_Boolean locals and converted after the call. Only True
            // gives true.
            var _quadrilateral = HR_Boolean.False;
            var _exterior = HR_Boolean.False;

            // Here nodesPointer is the caller's own ref, so a pointer value the engine writes
            // reaches the caller.
            var result = HR_QueryDynDayMeter(meterIndex, ref nodesPointer, ref _quadrilateral, ref _exterior, ref positionX, ref positionY, ref positionZ, ref directionX, ref directionY, ref directionZ);
            position = new Vector3(positionX, positionY, positionZ);
            direction = new Vector3(directionX, directionY, directionZ);

            quadrilateral = _quadrilateral.FromHeliosBoolean();
            exterior = _exterior.FromHeliosBoolean();

            // The outputs are set before the result is returned, even when the query failed.
            return result.FromHeliosBoolean();
        }

        internal static bool DeleteAnnualDaylightMeter(
            int meterIndex,
            int layerIndex
        )
        {
            // The meter index is passed unchanged, and layerIndex does not reach the engine.
            return HR_DeleteDynDayMeter(meterIndex).FromHeliosBoolean();
        }

        internal static bool AnnualDaylightMeterIsValid(
            int meterIndex,
            int layerIndex
        )
        {
            // Only True from the engine counts as valid.
            return HR_IsValidDynDayMeter(meterIndex).FromHeliosBoolean();
        }

        /// <summary>
        /// The count covers every annual-daylight meter the engine holds. layerIndex is not passed
        /// to the engine.
        /// </summary>
        internal static int AnnualDaylightMeterCount(
            int layerIndex
        )
        {
            return HR_GetNumDynDayMeters();
        }

        internal static bool CalculateAnnualDaylightIlluminance(
            int meterIndex,
            int layerIndex,
            int weatherRecrodIndex,
            ref double total,
            ref double direct
        )
        {
            // The weather record index is shifted from zero-based to the engine's one-based index.
            // The meter index is passed through unchanged.
            return HR_CalcDynDayIllum(meterIndex, weatherRecrodIndex + 1, ref total, ref direct).FromHeliosBoolean();
        }

        internal static bool CalculateAnnualDaylightIlluminance(
            int layerIndex,
            IntPtr indicesPointer,
            ref IntPtr totalPointer,
            ref IntPtr directPointer
        )
        {
            // indicesPointer is passed by ref to a local copy. The two result pointers are the
            // caller's own refs.
            return HR_CalcDynDayIllumArray(ref indicesPointer, ref totalPointer, ref directPointer).FromHeliosBoolean();
        }

        internal static bool IsCalculateAnnualDaylightIlluminanceComplete(
            ref int samplesComplete
        )
        {
            // samplesComplete is updated even when the calculation is not done.
            return HR_IsDynDayCalcDone(ref samplesComplete) == HR_Boolean.True;
        }

        #endregion

        #region Vrml

        /// <summary>
        /// Success means the engine returned True for the given file.
        /// </summary>
        internal static bool SaveAsVrml(string filepath)
            => HR_SaveAsVRML(filepath) == HR_Boolean.True;

        /// <summary>
        /// Each vector is split into X, Y and Z in the order eye, view direction, view-up.
        /// </summary>
        internal static bool AddVrmlViewpoint(string viewName, double fieldOfView, Vector3 eyePosition, Vector3 viewDirection, Vector3 viewUp)
            => HR_SaveViewPoint(viewName, fieldOfView, eyePosition.X, eyePosition.Y, eyePosition.Z, viewDirection.X, viewDirection.Y, viewDirection.Z, viewUp.X, viewUp.Y, viewUp.Z) == HR_Boolean.True;
              
        /// <summary>
        /// This clears the viewpoints added through AddVrmlViewpoint.
        /// </summary>
        internal static void ResetVrmlViewpointList() => HR_ResetViewList();

        #endregion

        #region RayTrace

        /// <summary>
        /// The caller supplies and owns the RGB and HDR image buffers that the engine renders into.
        /// </summary>
        internal static bool StartRaytrace(IntPtr rgbImage, IntPtr hdrImage) => HR_StartRayTrace(rgbImage, hdrImage).FromHeliosBoolean();

        /// <summary>
        /// There is no result, so progress and completion must be read separately.
        /// </summary>
        internal static void StopRaytrace() => HR_StopRayTrace();
        /// <summary>
        /// Both counters are written directly into the caller's refs.
        /// </summary>
        internal static void GetRaytraceProgress(ref int ScanLinesProcessed, ref int RaysProcessed) => HR_GetRayProgress(ref ScanLinesProcessed, ref RaysProcessed);

        internal static System.Drawing.Size RaytraceBitmapParameters
        {
            get
            {
                var w = 0;
                var h = 0;
                var x1 = 0;
                var y1 = 0;
                var x2 = 0;
                var y2 = 0;
                // All six values are read, but only the width and height are returned. The two
                // corners are discarded.
                HR_GetRayBitmapParam(ref w, ref h, ref x1, ref y1, ref x2, ref y2);
                // For example, an engine bitmap of 640 by 480 returns Size(640, 480) whatever its
                // region corners are.
                return new System.Drawing.Size(w, h);
            }
            set
            {
                // The render region is always set to the full bitmap, from (0,0) to
                // (Width,Height). The getter reports only the width and height, so any other
                // region corners set elsewhere are not visible through this property.
                HR_SetRayBitmapParam(value.Width, value.Height, 0, 0, value.Width, value.Height);
            }
        }

        internal static Viewpoint RaytraceViewpoint
        {
            get
            {
                double position_x = 0D;
                double position_y = 0D;
                double position_z = 0D;
                double direction_x = 0D;
                double direction_y = 0D;
                double direction_z = 0D;
                double viewUp_x = 0D;
                double viewUp_y = 0D;
                double viewUp_z = 0D;
                double fieldOfViewY = 0D;
                double near = 0D;
                double far = 0D;

                // The twelve outputs arrive in native order: position, direction, view-up,
                // vertical angle, near, far.
                HR_GetRayCameraParam(
                    ref position_x,
                    ref position_y,
                    ref position_z,
                    ref direction_x,
                    ref direction_y,
                    ref direction_z,
                    ref viewUp_x,
                    ref viewUp_y,
                    ref viewUp_z,
                    ref fieldOfViewY,
                    ref near,
                    ref far
                );

                // The three vectors are built from the locals before the viewpoint is created.
                Vector3 position = new Vector3(position_x, position_y, position_z);
                Vector3 viewDirection = new Vector3(direction_x, direction_y, direction_z);
                Vector3 viewUp = new Vector3(viewUp_x, viewUp_y, viewUp_z);

                // The engine stores a direction, not a target point, so the camera target is
                // rebuilt as position plus that direction. The aspect ratio is fixed at 1.
                return new Viewpoint(
                    new Camera(position, position + viewDirection, viewUp),
                    ViewProjection.Perspective,
                    near,
                    far,
                    fieldOfViewY.ToDegrees(),
                    1D
                );
            }
            set
            {
                // The view and up directions are normalized before they are sent to the engine.
                // The vertical view angle is converted to radians.
                Vector3 viewDirection = value.Camera.ViewDirection.Unit();
                // Unit() is applied to the view direction and the view-up vector before they are
                // sent. For example, a view direction of (0, 0, 5) is sent as (0, 0, 1), and the
                // camera position is sent unchanged.
                Vector3 viewUp = value.Camera.ViewUpDirection.Unit();

                // The getter applies ToDegrees to the engine's angle and this setter applies
                // ToRadians, so a get followed by a set returns the engine's original angle.
                HR_SetRayCameraParam(
                    value.Camera.Position.X,
                    value.Camera.Position.Y,
                    value.Camera.Position.Z,
                    viewDirection.X,
                    viewDirection.Y,
                    viewDirection.Z,
                    viewUp.X,
                    viewUp.Y,
                    viewUp.Z,
                    value.ViewAngleVertical.ToRadians(),
                    value.ClipDistanceNear,
                    value.ClipDistanceFar
                );
            }
        }

        internal static void GetRaytraceParameters(
            ref bool DirectIlluminaitionEnabled,
            ref bool SoftShadowsEnabled,
            ref bool TexturesEnabled,
            ref bool MultiProcessingEnabled,
            ref bool SkyDomeEnabled,
            ref bool GlossinessEnabled,
            ref int AntiAliasingLevel,
            ref int BounceCount
        )
        {
            // The six flags are read into HR_Boolean locals. The two ints go straight into the
            // caller's refs.
            HR_Boolean _DirectIlluminaitionEnabled = HR_Boolean.False;
            HR_Boolean _SoftShadowsEnabled = HR_Boolean.False;
            HR_Boolean _TexturesEnabled = HR_Boolean.False;
            HR_Boolean _MultiProcessingEnabled = HR_Boolean.False;
            HR_Boolean _SkyDomeEnabled = HR_Boolean.False;
            HR_Boolean _GlossinessEnabled = HR_Boolean.False;

            // The argument order matches HR_GetRayMiscParam: six flags, then antialiasing level,
            // then bounce count.
            HR_GetRayMiscParam(ref _DirectIlluminaitionEnabled, ref _SoftShadowsEnabled, ref _TexturesEnabled, ref _MultiProcessingEnabled, ref _SkyDomeEnabled, ref _GlossinessEnabled, ref AntiAliasingLevel, ref BounceCount);
            DirectIlluminaitionEnabled = _DirectIlluminaitionEnabled.FromHeliosBoolean();
            SoftShadowsEnabled = _SoftShadowsEnabled.FromHeliosBoolean();
            TexturesEnabled = _TexturesEnabled.FromHeliosBoolean();
            MultiProcessingEnabled = _MultiProcessingEnabled.FromHeliosBoolean();
            SkyDomeEnabled = _SkyDomeEnabled.FromHeliosBoolean();
            GlossinessEnabled = _GlossinessEnabled.FromHeliosBoolean();
        }

        internal static void SetRaytraceParameters(
            bool DirectIlluminaitionEnabled,
            bool SoftShadowsEnabled,
            bool TexturesEnabled,
            bool MultiProcessingEnabled,
            bool SkyDomeEnabled,
            bool GlossinessEnabled,
            int AntiAliasingLevel,
            int BounceCount,
            double FisheyeAngle,
            bool FisheyeEnabled
        )
        {
            // The six flags are converted and passed before the two ints, in the same order as the
            // getter.
            HR_SetRayMiscParam(
                DirectIlluminaitionEnabled.ToHeliosBoolean(),
                SoftShadowsEnabled.ToHeliosBoolean(),
                TexturesEnabled.ToHeliosBoolean(),
                MultiProcessingEnabled.ToHeliosBoolean(),
                SkyDomeEnabled.ToHeliosBoolean(),
                GlossinessEnabled.ToHeliosBoolean(),
                AntiAliasingLevel,
                BounceCount
            );
            // The fisheye settings are applied together with the other ray-trace parameters. The
            // integer type argument is always 0 here.
            HR_SetRayFisheyeParam(FisheyeAngle, 0, FisheyeEnabled);
        }


        /// <summary>
        /// The compression value goes straight into the caller's ref. The flag goes through a
        /// local.
        /// </summary>
        internal static void GetRaytraceToneMappingParameters(ref bool Enabled, ref double Compression)
        {
            HR_Boolean _Enabled = HR_Boolean.False;
            HR_GetRayToneMap(ref _Enabled, ref Compression);
            Enabled = _Enabled.FromHeliosBoolean();
        }

        /// <summary>
        /// The flag is converted and the compression is passed as given.
        /// </summary>
        internal static void SetRaytraceToneMappingParameters(bool Enabled, double Compression)
            => HR_SetRayToneMap(Enabled.ToHeliosBoolean(), Compression);

        /// <summary>
        /// The width and height must match the buffer behind image.
        /// </summary>
        internal static bool SaveHighDynamicRangeImage(string filepath, IntPtr image, int imageWidth, int imageHeight)
            => HDR_Write(filepath, image, imageWidth, imageHeight).FromHeliosBoolean();

        #endregion


        /// <summary>
        /// This writes the updated scene to a temporary file and overwrites the original only when
        /// the updater returns 0. The temporary file is deleted whether or not the update
        /// succeeded. The 32-bit or 64-bit updater is picked to match the current process.
        /// </summary>
        internal static HR_ErrorCodeUpdate UpdateEnvironment(string filepath)
        {
            // Get the modernized environment from the updater (outputs to temp file)
            var temporaryFile = Path.GetTempFileName();
            // The updater DLL must match the bitness of the process, or it cannot be loaded.
            var result = Environment.Is64BitProcess
                ? HR_UpdateFile64(filepath, temporaryFile)
                : HR_UpdateFile32(filepath, temporaryFile);

            // Replace the original (old) file only if the result was okay
            if (result == 0)
                File.Copy(temporaryFile, filepath, true);

            // Remove temporary files, regardless of outcome
            File.Delete(temporaryFile);

            // The updater's code is returned even when it is not 0. When it is 0, the original
            // file now holds the updated scene.
            return result;
        }

        /// <summary>
        /// The original file is first copied to "&lt;filepath&gt;.bak", which is replaced if it
        /// already exists. The converter then reads that copy and writes its output over the
        /// original path. The backup file is kept after the call.
        /// </summary>
        internal static HR_ErrorCodeConvert ConvertEnvironmentArchitecture(string filepath)
        {
            // Get the converted environment from the converter (overwrites original file)
            var backupFile = $"{filepath}.bak";
            // The overwrite argument is true, so an existing backup is replaced. If the copy
            // throws, the converter is never called and the original file is unchanged.
            File.Copy(filepath, backupFile, true);
            // The converter's code is returned as is. The original path holds whatever the
            // converter wrote.
            return HC_ConvertFile(backupFile, filepath);
        }


        #region Helpers

        /// <summary>
        /// This relies on HR_Boolean.True and HR_Boolean.False matching the integers that ToInteger
        /// produces for true and false.
        /// </summary>
        private static HR_Boolean ToHeliosBoolean(this bool value) => (HR_Boolean)value.ToInteger();
        /// <summary>
        /// Any value other than HR_Boolean.True maps to false.
        /// </summary>
        private static bool FromHeliosBoolean(this HR_Boolean value) => value == HR_Boolean.True;

        #endregion

    }
}
