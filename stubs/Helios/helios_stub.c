/*
 * Plain stand-in for the native Helios radiosity and ray-trace renderer (Helios.dll), its HDR.dll,
 * the file updaters and converter (HeliosUpdate.dll, Helios32/64Update.dll, Helios64Convert.dll),
 * and the Windows calls Valrefen.Helios makes around them (Kernel32 LoadLibrary and the Oleaut32
 * SAFEARRAY functions), so that the project's code runs through a calculation on Linux and Mono.
 *
 * It is no renderer. It keeps what the code hands it (parameters, the environment file it opened,
 * calc-point and meter sets, weather records) and answers with plain values:
 *   - radiosity converges by halves on each progress poll, until both stopping criteria or the
 *     step limit are met;
 *   - a meter facing up gets 100 lx direct plus 10 lx inter-reflected, one facing down 10 lx;
 *   - the scene is a fixed box (BoxMin, BoxMax): a point's ray meets its floor or ceiling, whatever the model;
 *   - annual meters get 2 % of the weather record's horizontal and normal irradiance (x 110 lm/W);
 *   - a ray-traced image is a vertical grey ramp, written as Radiance RGBE by HDR_Write;
 *   - a saved environment is a small text file that names the opened environment.
 * Array calls finish at once, and the first completion poll reports them done.
 *
 * Build with build.sh; the Mono dllmap files beside Valrefen.Helios.dll point the DLL names here.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <math.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#if defined(__i386__)
#define STDCALL __attribute__((stdcall))
#else
#define STDCALL
#endif

#define EXPORT __attribute__((visibility("default")))
#define TRUE 1
#define FALSE 0

/* ---------------------------------------------------------------- SAFEARRAY (Oleaut32) */

enum { VT_I4 = 3, VT_R4 = 4, VT_R8 = 5 };

typedef struct { int32_t length; int32_t lowerBound; } SafeArrayBound;

/* Column-major, as OLE lays it out: the first index varies fastest. */
typedef struct {
    int32_t dims;
    int32_t type;
    int32_t elementSize;
    void *data;
    SafeArrayBound bounds[8];
} SafeArray;

static int element_size(int type) { return type == VT_R8 ? 8 : 4; }

static long element_offset(const SafeArray *a, const int32_t *indices)
{
    long offset = 0, stride = 1;
    for (int d = 0; d < a->dims; d++) {
        long i = indices[d] - a->bounds[d].lowerBound;
        if (i < 0 || i >= a->bounds[d].length) return -1;
        offset += i * stride;
        stride *= a->bounds[d].length;
    }
    return offset;
}

EXPORT STDCALL SafeArray *SafeArrayCreate(int32_t type, int32_t dims, const SafeArrayBound *bounds)
{
    if ((type != VT_I4 && type != VT_R4 && type != VT_R8) || dims < 1 || dims > 8) return NULL;
    long count = 1;
    for (int d = 0; d < dims; d++) {
        if (bounds[d].length < 0) return NULL;
        count *= bounds[d].length;
    }
    SafeArray *a = calloc(1, sizeof(SafeArray));
    a->dims = dims;
    a->type = type;
    a->elementSize = element_size(type);
    memcpy(a->bounds, bounds, sizeof(SafeArrayBound) * dims);
    a->data = calloc(count ? count : 1, a->elementSize);
    return a;
}

EXPORT STDCALL int32_t SafeArrayDestroy(SafeArray *a)
{
    if (a) { free(a->data); free(a); }
    return 0;
}

EXPORT STDCALL int32_t SafeArrayPutElement(SafeArray *a, const int32_t *indices, const void *value)
{
    long offset = a ? element_offset(a, indices) : -1;
    if (offset < 0) return (int32_t)0x8002000B; /* DISP_E_BADINDEX */
    memcpy((char *)a->data + offset * a->elementSize, value, a->elementSize);
    return 0;
}

EXPORT STDCALL int32_t SafeArrayGetElement(SafeArray *a, const int32_t *indices, void *value)
{
    long offset = a ? element_offset(a, indices) : -1;
    if (offset < 0) return (int32_t)0x8002000B;
    memcpy(value, (char *)a->data + offset * a->elementSize, a->elementSize);
    return 0;
}

EXPORT STDCALL int32_t SafeArrayGetDim(SafeArray *a) { return a ? a->dims : 0; }

EXPORT STDCALL int32_t SafeArrayGetLBound(SafeArray *a, int32_t dim, int32_t *value)
{
    if (!a || dim < 1 || dim > a->dims) return (int32_t)0x8002000B;
    *value = a->bounds[dim - 1].lowerBound;
    return 0;
}

EXPORT STDCALL int32_t SafeArrayGetUBound(SafeArray *a, int32_t dim, int32_t *value)
{
    if (!a || dim < 1 || dim > a->dims) return (int32_t)0x8002000B;
    *value = a->bounds[dim - 1].lowerBound + a->bounds[dim - 1].length - 1;
    return 0;
}

EXPORT STDCALL int32_t SafeArrayAccessData(SafeArray *a, void **data) { if (!a) return -1; *data = a->data; return 0; }
EXPORT STDCALL int32_t SafeArrayUnaccessData(SafeArray *a) { return a ? 0 : -1; }

/* Zero-based helpers for the engine calls below. */
static int sa_length(const SafeArray *a, int dim) { return a && dim < a->dims ? a->bounds[dim].length : 0; }

static double sa_get(const SafeArray *a, int i, int j)
{
    int32_t idx[2] = { i + a->bounds[0].lowerBound, a->dims > 1 ? j + a->bounds[1].lowerBound : 0 };
    long offset = element_offset(a, idx);
    if (offset < 0) return 0;
    char *p = (char *)a->data + offset * a->elementSize;
    return a->type == VT_R8 ? *(double *)p : a->type == VT_R4 ? *(float *)p : *(int32_t *)p;
}

static void sa_set(SafeArray *a, int i, int j, double v)
{
    int32_t idx[2] = { i + a->bounds[0].lowerBound, a->dims > 1 ? j + a->bounds[1].lowerBound : 0 };
    long offset = element_offset(a, idx);
    if (offset < 0) return;
    char *p = (char *)a->data + offset * a->elementSize;
    if (a->type == VT_R8) *(double *)p = v; else if (a->type == VT_R4) *(float *)p = (float)v; else *(int32_t *)p = (int32_t)v;
}

/* ---------------------------------------------------------------- Kernel32 */

EXPORT void *LoadLibrary(const char *path)
{
    (void)path; /* the versioned Windows DLLs are all this library */
    return dlopen(NULL, RTLD_NOW);
}

/* ---------------------------------------------------------------- engine state */

#define MAX_WEATHER 8784
#define MAX_METERS 65536

typedef struct { double position[3], direction[3], nodes[4][3]; int quadrilateral, exterior, valid; } Meter;

static struct {
    char environment[4096];
    int open, annualDaylight;
    /* meshing */
    int merge, patchLevel, elementLevel, transitionLevel, lumSubLevel, lumSubEnabled;
    double mesh[4];
    /* radiosity */
    int radRunning, radSuspended, radStopped, radSteps, maxSteps, radDaylight;
    double exteriorStop, interiorStop, exteriorConvergence, interiorConvergence;
    int ambientEnabled, overshoot, secondaryEnabled, transitionBleedDisabled;
    double ambientLevel, ambientBleed, secondaryThreshold, minDirect;
    int adaptLevel[2], adaptEnabled[2];
    double adaptArea[2], adaptLuminance[2];
    /* ray trace */
    int bitmap[6], rayLines, rays, rayMisc[8], toneMapEnabled, fogType, fisheyeType, fisheyeEnabled;
    double camera[12], fog[4], toneCompression, fisheyeAngle;
    /* display */
    int envDisplay, color, displayList;
    double exposure, gamma, maxLuminance, maxIlluminance, cct;
    /* meters */
    int meterOpen, meterDynamic, photoCount, classicRays;
    double visibilityMultiplier;
    /* daylight */
    int daylight[5], julianDate, hour, minute, dst, skyType, units, perezIlluminance, cloudEnabled;
    double latitude, longitude, compass, timeZone, diffuseHorizontal, directNormal, zenithLuminance, dewpoint;
    double skyDome[4], solarAltitude, solarAzimuth, cloud[4];
    /* annual daylight */
    int stationId, weatherCount, weatherRecord, dynUnits, dynCount;
    int weatherDay[MAX_WEATHER], weatherHour[MAX_WEATHER], weatherMinute[MAX_WEATHER];
    float weatherValues[MAX_WEATHER][3];
    double dynLatitude, dynLongitude, dynCompass, dynTimeZone;
    int meterCount;
    Meter meters[MAX_METERS];
} S;

static const double BoxMin[3] = { 0, 0, 0 }, BoxMax[3] = { 10, 10, 3 };

static void reset_state(void)
{
    memset(&S, 0, sizeof S);
    S.merge = TRUE;
    S.mesh[0] = 10; S.mesh[1] = 0.01; S.mesh[2] = 0.0001; S.mesh[3] = 0.01;
    S.lumSubEnabled = TRUE;
    S.exteriorConvergence = S.interiorConvergence = 1;
    S.ambientEnabled = TRUE; S.ambientLevel = 1; S.ambientBleed = 1; S.secondaryThreshold = 0.1;
    S.minDirect = 0.01;
    S.adaptLevel[0] = S.adaptLevel[1] = 1; S.adaptArea[0] = S.adaptArea[1] = 0.01; S.adaptLuminance[0] = S.adaptLuminance[1] = 10;
    S.bitmap[0] = S.bitmap[4] = 640; S.bitmap[1] = S.bitmap[5] = 480;
    S.rayMisc[0] = S.rayMisc[1] = S.rayMisc[2] = S.rayMisc[3] = TRUE; S.rayMisc[6] = 1; S.rayMisc[7] = 1;
    S.camera[3] = 1; S.camera[8] = 1; S.camera[9] = 0.785398; S.camera[10] = 0.1; S.camera[11] = 1000;
    S.exposure = 1; S.gamma = 2.2; S.maxLuminance = 1000; S.maxIlluminance = 1000; S.cct = 6500;
    S.visibilityMultiplier = 1;
    S.latitude = 40; S.longitude = -105; S.julianDate = 172; S.hour = 12;
    for (int i = 0; i < 3; i++) S.skyDome[i] = (BoxMin[i] + BoxMax[i]) / 2;
    S.skyDome[3] = 100;
    S.solarAltitude = 60; S.solarAzimuth = 180;
}

__attribute__((constructor)) static void initialize(void) { reset_state(); }

static int file_exists(const char *path)
{
    FILE *f = path ? fopen(path, "rb") : NULL;
    if (!f) return FALSE;
    fclose(f);
    return TRUE;
}

static int copy_file(const char *from, const char *to)
{
    FILE *in = fopen(from, "rb");
    if (!in) return FALSE;
    FILE *out = fopen(to, "wb");
    if (!out) { fclose(in); return FALSE; }
    char buffer[65536];
    size_t n;
    while ((n = fread(buffer, 1, sizeof buffer, in)) > 0) fwrite(buffer, 1, n, out);
    fclose(in);
    fclose(out);
    return TRUE;
}

/* ---------------------------------------------------------------- life cycle and files */

EXPORT int HR_GetDLL_Version(char *version) { (void)version; return 0x801F; }
EXPORT int HR_GetErrorInfo(char *message) { (void)message; return 0; }

EXPORT int HR_OpenRenderer(const char *environment)
{
    if (!file_exists(environment)) return FALSE;
    reset_state();
    snprintf(S.environment, sizeof S.environment, "%s", environment);
    S.open = TRUE;
    return TRUE;
}

EXPORT int HR_OpenRendererDebug(const char *environment, const char *log)
{
    if (!HR_OpenRenderer(environment)) return FALSE;
    FILE *f = log ? fopen(log, "a") : NULL;
    if (f) { fprintf(f, "Opened %s\n", environment); fclose(f); }
    return TRUE;
}

EXPORT void HR_CloseRenderer(void) { reset_state(); }

EXPORT int HR_SaveEnvironment(const char *path)
{
    FILE *f = S.open ? fopen(path, "w") : NULL;
    if (!f) return FALSE;
    fprintf(f, "HeliosStandIn 1\n%d %d %d %.17g %.17g\n%s\n", S.annualDaylight, S.radDaylight, S.radSteps,
            S.exteriorConvergence, S.interiorConvergence, S.environment);
    fclose(f);
    return TRUE;
}

EXPORT int HR_RestoreEnvironment(const char *path, int *annualDaylight)
{
    FILE *f = fopen(path, "r");
    if (!f) return FALSE;
    int version = 0, annual = 0, daylight = 0, steps = 0;
    double exterior = 1, interior = 1;
    char environment[sizeof S.environment] = "";
    int ok = fscanf(f, "HeliosStandIn %d %d %d %d %lg %lg ", &version, &annual, &daylight, &steps, &exterior, &interior) == 6
             && fgets(environment, sizeof environment, f) != NULL;
    fclose(f);
    if (!ok) return FALSE;
    environment[strcspn(environment, "\r\n")] = 0;
    reset_state();
    snprintf(S.environment, sizeof S.environment, "%s", environment);
    S.open = TRUE;
    S.annualDaylight = annual;
    S.radDaylight = daylight;
    S.radSteps = steps;
    S.exteriorConvergence = exterior;
    S.interiorConvergence = interior;
    *annualDaylight = annual;
    return TRUE;
}

/* HeliosUpdate.dll (older form, mapped here by a dllentry): 1 is OK; the stand-in's files need no update. */
EXPORT int HU_UpdateFileLegacy(const char *path) { return file_exists(path) ? 1 : 0; }

static void utf16_to_utf8(const uint16_t *in, char *out, size_t size)
{
    size_t n = 0;
    for (; in && *in && n + 4 < size; in++) {
        uint32_t c = *in;
        if (c < 0x80) out[n++] = (char)c;
        else if (c < 0x800) { out[n++] = (char)(0xC0 | c >> 6); out[n++] = (char)(0x80 | (c & 0x3F)); }
        else { out[n++] = (char)(0xE0 | c >> 12); out[n++] = (char)(0x80 | ((c >> 6) & 0x3F)); out[n++] = (char)(0x80 | (c & 0x3F)); }
    }
    out[n] = 0;
}

/* Helios32/64Update.dll and Helios64Convert.dll: the stand-in's files are current, so each copies its input: 0 is OK. */
static int copy_utf16(const uint16_t *from, const uint16_t *to)
{
    char in[4096], out[4096];
    utf16_to_utf8(from, in, sizeof in);
    utf16_to_utf8(to, out, sizeof out);
    return copy_file(in, out) ? 0 : 1;
}

EXPORT int HU_UpdateFile(const uint16_t *input, const uint16_t *output) { return copy_utf16(input, output); }
EXPORT int HC_ConvertFile(const uint16_t *input, const uint16_t *output) { return copy_utf16(input, output); }

/* Display data (.ddf): a header with the scene bounds and no surfaces. */
EXPORT int HR_WriteDisplayData(const char *path)
{
    FILE *f = S.open ? fopen(path, "wb") : NULL;
    if (!f) return FALSE;
    char schema[10] = "DDF1";
    fwrite(schema, 1, sizeof schema, f);
    fwrite(BoxMax, sizeof(double), 3, f);
    fwrite(BoxMin, sizeof(double), 3, f);
    uint32_t counts[12] = { 0 };
    int32_t offsets[5] = { 386, 386, 386, 386, 386 };
    uint16_t channels[2] = { 0 };
    int16_t channelIds[128] = { 0 };
    fwrite(counts, sizeof counts, 1, f);
    fwrite(offsets, sizeof offsets, 1, f);
    fwrite(channels, sizeof channels, 1, f);
    fwrite(channelIds, sizeof channelIds, 1, f);
    fclose(f);
    return TRUE;
}

/* ---------------------------------------------------------------- meshing */

EXPORT int HR_GetMerge(void) { return S.merge; }
EXPORT void HR_SetMerge(int enabled) { S.merge = enabled; }
EXPORT void HR_GetMeshLevelMod(int *patch, int *element) { *patch = S.patchLevel; *element = S.elementLevel; }
EXPORT void HR_SetMeshLevelMod(int patch, int element) { S.patchLevel = patch; S.elementLevel = element; }
EXPORT void HR_GetTransLevelMod(int *patch) { *patch = S.transitionLevel; }
EXPORT void HR_SetTransLevelMod(int patch) { S.transitionLevel = patch; }
EXPORT void HR_GetMeshParameters(double *a, double *b, double *c, double *d) { *a = S.mesh[0]; *b = S.mesh[1]; *c = S.mesh[2]; *d = S.mesh[3]; }
EXPORT void HR_SetMeshParameters(double a, double b, double c, double d) { S.mesh[0] = a; S.mesh[1] = b; S.mesh[2] = c; S.mesh[3] = d; }
EXPORT void HR_GetLumSubMod(int *level, int *enabled) { *level = S.lumSubLevel; *enabled = S.lumSubEnabled; }
EXPORT void HR_SetLumSubMod(int level, int enabled) { S.lumSubLevel = level; S.lumSubEnabled = enabled; }

/* ---------------------------------------------------------------- radiosity */

static int rad_converged(void)
{
    return S.radStopped || (S.maxSteps > 0 && S.radSteps >= S.maxSteps)
           || (S.exteriorConvergence <= S.exteriorStop && S.interiorConvergence <= S.interiorStop);
}

/* One step per progress poll while running. */
static void rad_advance(void)
{
    if (!S.radRunning || S.radSuspended) return;
    if (rad_converged()) { S.radRunning = FALSE; return; }
    S.radSteps++;
    S.exteriorConvergence /= 2;
    S.interiorConvergence /= 2;
    if (rad_converged()) S.radRunning = FALSE;
}

EXPORT int HR_StartRadCalc(int daylight, int maxSteps, double exteriorStop, double interiorStop)
{
    if (!S.open) return FALSE;
    S.radDaylight = daylight; S.maxSteps = maxSteps; S.exteriorStop = exteriorStop; S.interiorStop = interiorStop;
    S.radRunning = TRUE; S.radSuspended = FALSE; S.radStopped = FALSE;
    if (S.maxSteps <= 0 && S.exteriorStop <= 0 && S.interiorStop <= 0) S.maxSteps = 50;
    return TRUE;
}

EXPORT void HR_SuspendRadCalc(void) { S.radSuspended = TRUE; }
EXPORT void HR_ResumeRadCalc(void) { S.radSuspended = FALSE; }
EXPORT void HR_StopRadCalc(void) { S.radStopped = TRUE; S.radRunning = FALSE; }
EXPORT void HR_Restart(void) { S.radSteps = 0; S.exteriorConvergence = S.interiorConvergence = 1; S.radStopped = FALSE; }
EXPORT int HR_IsRadCalcDone(void) { return S.open && !S.radRunning; }
EXPORT int HR_GetRadCalcState(void) { return S.radSteps == 0 ? (S.radDaylight ? 0 : 1) : 5; }

EXPORT void HR_GetRadStatistics(int *steps, double *exterior, double *interior)
{
    rad_advance();
    *steps = S.radSteps; *exterior = S.exteriorConvergence; *interior = S.interiorConvergence;
}

EXPORT void HR_GetNumRadSteps(int *sun, int *electric, int *sky, int *transition)
{
    *sun = S.radDaylight; *electric = 1; *sky = S.radDaylight; *transition = 0;
}

EXPORT void HR_GetRadProgress(int *sun, int *sunBsdf, int *sky, int *electric, int *exterior, int *transition, int *interior)
{
    rad_advance();
    int started = S.radSteps > 0;
    *sun = started && S.radDaylight; *sunBsdf = 0; *sky = started && S.radDaylight; *electric = started;
    *exterior = S.radDaylight ? S.radSteps : 0; *transition = 0; *interior = S.radSteps;
}

EXPORT void HR_GetRadParameters(int *ambient, double *level, double *bleed, int *overshoot, int *secondary, double *threshold, int *transitionBleedDisabled)
{
    *ambient = S.ambientEnabled; *level = S.ambientLevel; *bleed = S.ambientBleed; *overshoot = S.overshoot;
    *secondary = S.secondaryEnabled; *threshold = S.secondaryThreshold; *transitionBleedDisabled = S.transitionBleedDisabled;
}

EXPORT void HR_SetRadParameters(int ambient, double level, double bleed, int overshoot, int secondary, double threshold, int transitionBleedDisabled)
{
    S.ambientEnabled = ambient; S.ambientLevel = level; S.ambientBleed = bleed; S.overshoot = overshoot;
    S.secondaryEnabled = secondary; S.secondaryThreshold = threshold; S.transitionBleedDisabled = transitionBleedDisabled;
}

EXPORT void HR_GetAdaptParameters(int *exteriorLevel, int *interiorLevel, double *exteriorArea, double *interiorArea,
                                  double *exteriorLuminance, double *interiorLuminance, int *exteriorEnabled, int *interiorEnabled)
{
    *exteriorLevel = S.adaptLevel[0]; *interiorLevel = S.adaptLevel[1]; *exteriorArea = S.adaptArea[0]; *interiorArea = S.adaptArea[1];
    *exteriorLuminance = S.adaptLuminance[0]; *interiorLuminance = S.adaptLuminance[1];
    *exteriorEnabled = S.adaptEnabled[0]; *interiorEnabled = S.adaptEnabled[1];
}

EXPORT void HR_SetAdaptParameters(int exteriorLevel, int interiorLevel, double exteriorArea, double interiorArea,
                                  double exteriorLuminance, double interiorLuminance, int exteriorEnabled, int interiorEnabled)
{
    S.adaptLevel[0] = exteriorLevel; S.adaptLevel[1] = interiorLevel; S.adaptArea[0] = exteriorArea; S.adaptArea[1] = interiorArea;
    S.adaptLuminance[0] = exteriorLuminance; S.adaptLuminance[1] = interiorLuminance;
    S.adaptEnabled[0] = exteriorEnabled; S.adaptEnabled[1] = interiorEnabled;
}

EXPORT double HR_GetMinDirectIllum(void) { return S.minDirect; }
EXPORT void HR_SetMinDirectIllum(double value) { S.minDirect = value; }

/* ---------------------------------------------------------------- ray trace and HDR */

static void rgbe(double v, uint8_t *out)
{
    if (v < 1e-32) { out[0] = out[1] = out[2] = out[3] = 0; return; }
    int e;
    double m = frexp(v, &e) * 256.0 / v;
    out[0] = out[1] = out[2] = (uint8_t)(v * m);
    out[3] = (uint8_t)(e + 128);
}

/* Fills byte[h,w,3] RGB and byte[h,w,4] RGBE, bottom scanline first: a grey ramp, darker at the bottom. */
EXPORT int HR_StartRayTrace(uint8_t *rgb, uint8_t *hdr)
{
    int w = S.bitmap[0], h = S.bitmap[1];
    if (!S.open || w <= 0 || h <= 0) return FALSE;
    for (int y = 0; y < h; y++) {
        double level = S.exposure * (0.25 + 0.5 * y / (double)h);
        uint8_t grey = (uint8_t)(255 * pow(fmin(level, 1.0), 1.0 / (S.gamma > 0 ? S.gamma : 1)));
        for (int x = 0; x < w; x++) {
            if (rgb) { uint8_t *p = rgb + ((long)y * w + x) * 3; p[0] = p[1] = p[2] = grey; }
            if (hdr) rgbe(level * S.maxLuminance, hdr + ((long)y * w + x) * 4);
        }
    }
    S.rayLines = h;
    S.rays = w * h * (S.rayMisc[6] > 0 ? S.rayMisc[6] : 1);
    return TRUE;
}

EXPORT void HR_StopRayTrace(void) { }
EXPORT void HR_GetRayProgress(int *lines, int *rays) { *lines = S.rayLines; *rays = S.rays; }

EXPORT void HR_GetRayBitmapParam(int *w, int *h, int *x1, int *y1, int *x2, int *y2)
{
    *w = S.bitmap[0]; *h = S.bitmap[1]; *x1 = S.bitmap[2]; *y1 = S.bitmap[3]; *x2 = S.bitmap[4]; *y2 = S.bitmap[5];
}

EXPORT void HR_SetRayBitmapParam(int w, int h, int x1, int y1, int x2, int y2)
{
    S.bitmap[0] = w; S.bitmap[1] = h; S.bitmap[2] = x1; S.bitmap[3] = y1; S.bitmap[4] = x2; S.bitmap[5] = y2;
    S.rayLines = 0; S.rays = 0;
}

EXPORT void HR_GetRayCameraParam(double *px, double *py, double *pz, double *dx, double *dy, double *dz,
                                 double *ux, double *uy, double *uz, double *fov, double *nc, double *fc)
{
    double *out[12] = { px, py, pz, dx, dy, dz, ux, uy, uz, fov, nc, fc };
    for (int i = 0; i < 12; i++) *out[i] = S.camera[i];
}

EXPORT void HR_SetRayCameraParam(double px, double py, double pz, double dx, double dy, double dz,
                                 double ux, double uy, double uz, double fov, double nc, double fc)
{
    double in[12] = { px, py, pz, dx, dy, dz, ux, uy, uz, fov, nc, fc };
    memcpy(S.camera, in, sizeof in);
}

EXPORT void HR_GetRayFogParam(double *density, int *type, double *r, double *g, double *b)
{
    *density = S.fog[0]; *type = S.fogType; *r = S.fog[1]; *g = S.fog[2]; *b = S.fog[3];
}

EXPORT void HR_SetRayFogParam(double density, int type, double r, double g, double b)
{
    S.fog[0] = density; S.fogType = type; S.fog[1] = r; S.fog[2] = g; S.fog[3] = b;
}

EXPORT void HR_SetRayFisheyeParam(double fov, int type, int enable) { S.fisheyeAngle = fov; S.fisheyeType = type; S.fisheyeEnabled = enable; }

EXPORT void HR_GetRayMiscParam(int *direct, int *soft, int *textures, int *multi, int *sky, int *gloss, int *aa, int *bounces)
{
    int *out[8] = { direct, soft, textures, multi, sky, gloss, aa, bounces };
    for (int i = 0; i < 8; i++) *out[i] = S.rayMisc[i];
}

EXPORT void HR_SetRayMiscParam(int direct, int soft, int textures, int multi, int sky, int gloss, int aa, int bounces)
{
    int in[8] = { direct, soft, textures, multi, sky, gloss, aa, bounces };
    memcpy(S.rayMisc, in, sizeof in);
}

EXPORT void HR_GetRayToneMap(int *enabled, double *compression) { *enabled = S.toneMapEnabled; *compression = S.toneCompression; }
EXPORT void HR_SetRayToneMap(int enabled, double compression) { S.toneMapEnabled = enabled; S.toneCompression = compression; }

/* HDR.dll: writes byte[h,w,4] RGBE, stored bottom scanline first, as a flat Radiance picture. */
EXPORT int HDR_Write(const char *path, const uint8_t *hdr, int w, int h)
{
    FILE *f = hdr && w > 0 && h > 0 ? fopen(path, "wb") : NULL;
    if (!f) return FALSE;
    fprintf(f, "#?RADIANCE\nFORMAT=32-bit_rle_rgbe\n\n-Y %d +X %d\n", h, w);
    for (int y = h - 1; y >= 0; y--) fwrite(hdr + (long)y * w * 4, 4, w, f);
    fclose(f);
    return TRUE;
}

/* ---------------------------------------------------------------- GL display (no GL calls: the lists stay empty) */

EXPORT void HR_CaptureEnvironment(int flat) { (void)flat; }
EXPORT void HR_EnableDisplayList(int enabled) { S.displayList = enabled; }
EXPORT void HR_BuildDisplayList(int list, int mode, int component, int a, int b, int c, int d, int e, int f, int g, int h, int i, int j, int k)
{
    (void)list; (void)mode; (void)component; (void)a; (void)b; (void)c; (void)d; (void)e; (void)f; (void)g; (void)h; (void)i; (void)j; (void)k;
}
EXPORT int HR_GetEnvDisplay(void) { return S.envDisplay; }
EXPORT void HR_SetEnvDisplay(int value) { S.envDisplay = value; }
EXPORT int HR_GetColor(void) { return S.color; }
EXPORT void HR_SetColor(int value) { S.color = value; }
EXPORT double HR_GetExposure(void) { return S.exposure; }
EXPORT void HR_SetExposure(double value) { S.exposure = value; }
EXPORT double HR_GetGamma(void) { return S.gamma; }
EXPORT void HR_SetGamma(double value) { S.gamma = value; }
EXPORT void HR_GetDisplayLumin(double *value) { *value = S.maxLuminance; }
EXPORT void HR_SetDisplayLumin(double value) { S.maxLuminance = value; }
EXPORT void HR_GetDisplayIllum(double *value) { *value = S.maxIlluminance; }
EXPORT void HR_SetDisplayIllum(double value) { S.maxIlluminance = value; }
EXPORT double HR_GetCCT(void) { return S.cct; }
EXPORT void HR_SetCCT(double value) { S.cct = value; }

/* ---------------------------------------------------------------- statistics */

EXPORT void HR_GetEnvLimits(double *maxX, double *maxY, double *maxZ, double *minX, double *minY, double *minZ)
{
    *maxX = BoxMax[0]; *maxY = BoxMax[1]; *maxZ = BoxMax[2]; *minX = BoxMin[0]; *minY = BoxMin[1]; *minZ = BoxMin[2];
}

EXPORT void HR_GetEnvStatistics(int64_t *instances, int64_t *surfaces, int64_t *patches, int64_t *elements, int64_t *vertices,
                                int *luminaires, int *attributes, int *photometricFiles, int *bsdfFiles, int *textures, int *channels)
{
    *instances = S.open; *surfaces = 6 * S.open; *patches = 24 * S.open; *elements = 96 * S.open; *vertices = 150 * S.open;
    *luminaires = S.open; *attributes = S.open; *photometricFiles = S.open; *bsdfFiles = 0; *textures = 0; *channels = S.open;
}

EXPORT void HR_GetPhotoStatistics(double *maxExtLum, double *maxIntLum, double *minExtLum, double *minIntLum,
                                  double *maxExtIll, double *maxIntIll, double *minExtIll, double *minIntIll,
                                  double *maxExtRefl, double *maxIntRefl)
{
    int done = S.radSteps > 0;
    *maxExtLum = 0; *minExtLum = 0; *maxExtIll = 0; *minExtIll = 0; *maxExtRefl = 0;
    *maxIntIll = done ? 110 : 0; *minIntIll = done ? 10 : 0;
    *maxIntLum = *maxIntIll / M_PI; *minIntLum = *minIntIll / M_PI; *maxIntRefl = *maxIntLum;
}

/* ---------------------------------------------------------------- meters */

static void illuminance(const double *direction, double *total, double *direct)
{
    double length = sqrt(direction[0] * direction[0] + direction[1] * direction[1] + direction[2] * direction[2]);
    double up = length > 0 ? direction[2] / length : 0;
    *direct = 100 * (up > 0 ? up : 0);
    *total = *direct + 10;
}

EXPORT int HR_OpenMeter(int dynamic) { if (!S.open) return FALSE; S.meterOpen = TRUE; S.meterDynamic = dynamic; S.photoCount = 0; return TRUE; }
EXPORT void HR_CloseMeter(void) { S.meterOpen = FALSE; }
EXPORT int HR_IsPhotoCalcDone(int *count) { *count = S.photoCount; return TRUE; }
EXPORT void HR_StopPhotoCalc(void) { }
EXPORT void HR_GetPhotoParameters(double *multiplier, int *classic) { *multiplier = S.visibilityMultiplier; *classic = S.classicRays; }
EXPORT void HR_SetPhotoParameters(double multiplier, int classic) { S.visibilityMultiplier = multiplier; S.classicRays = classic; }

EXPORT double HR_CalcIlluminance(double px, double py, double pz, double dx, double dy, double dz, double *direct, int interior)
{
    (void)px; (void)py; (void)pz; (void)interior;
    double d[3] = { dx, dy, dz }, total;
    illuminance(d, &total, direct);
    return total;
}

/* positions and directions double[3+, N]; results double[N]. */
EXPORT int HR_CalcIllumArray(SafeArray **positions, SafeArray **directions, SafeArray **total, SafeArray **direct, int interior)
{
    (void)positions; (void)interior;
    if (!S.meterOpen || !directions || !*directions || !total || !*total) return FALSE;
    int n = sa_length(*total, 0);
    for (int i = 0; i < n; i++) {
        double d[3] = { sa_get(*directions, 0, i), sa_get(*directions, 1, i), sa_get(*directions, 2, i) }, t, e;
        illuminance(d, &t, &e);
        sa_set(*total, i, 0, t);
        if (direct && *direct) sa_set(*direct, i, 0, e);
    }
    S.photoCount = n;
    return TRUE;
}

static double point_value(double dx, double dy, double dz, double *ix, double *iy, double *iz, double px, double py, double pz, double scale)
{
    /* The ray meets the floor or ceiling of the scene box. */
    double t = dz < 0 ? (BoxMin[2] - pz) / dz : dz > 0 ? (BoxMax[2] - pz) / dz : 0;
    *ix = px + t * dx; *iy = py + t * dy; *iz = pz + t * dz;
    return dz < 0 ? 110 * scale : 10 * scale;
}

EXPORT double HR_CalcPointIllum(double px, double py, double pz, double dx, double dy, double dz, double *ix, double *iy, double *iz)
{
    return point_value(dx, dy, dz, ix, iy, iz, px, py, pz, 1);
}

EXPORT double HR_CalcPointExitance(double px, double py, double pz, double dx, double dy, double dz, double *ix, double *iy, double *iz)
{
    return point_value(dx, dy, dz, ix, iy, iz, px, py, pz, 0.5);
}

EXPORT double HR_CalcUGR(double px, double py, double pz, double dx, double dy, int metric)
{
    (void)px; (void)py; (void)pz; (void)dx; (void)dy; (void)metric;
    return 19;
}

EXPORT int HR_CalcUGRArray(SafeArray **positions, SafeArray **directions, SafeArray **values, int metric)
{
    (void)positions; (void)directions; (void)metric;
    if (!S.meterOpen || !values || !*values) return FALSE;
    int n = sa_length(*values, 0);
    for (int i = 0; i < n; i++) sa_set(*values, i, 0, 19);
    S.photoCount = n;
    return TRUE;
}

EXPORT double HR_CalcSkyFactor(double px, double py, double pz, int interior, int transitionAsOpenings)
{
    (void)px; (void)py; (void)pz; (void)transitionAsOpenings;
    return interior ? 2 : 100;
}

EXPORT int HR_CalcSkyFactorArray(SafeArray **positions, SafeArray **values, int interior, int transitionAsOpenings)
{
    (void)positions;
    if (!S.meterOpen || !values || !*values) return FALSE;
    int n = sa_length(*values, 0);
    for (int i = 0; i < n; i++) sa_set(*values, i, 0, HR_CalcSkyFactor(0, 0, 0, interior, transitionAsOpenings));
    S.photoCount = n;
    return TRUE;
}

EXPORT double HR_CalcSkyFactorBasis(void) { return 10000; }

/* ---------------------------------------------------------------- daylight */

EXPORT void HR_EnableDaylight(int enable, int exclusive, int skyColor, int fastSkylight, int annual)
{
    int in[5] = { enable, exclusive, skyColor, fastSkylight, annual };
    memcpy(S.daylight, in, sizeof in);
    S.annualDaylight = annual;
}

EXPORT void HR_GetSolarParameters(double *latitude, double *longitude, double *compass, int *julianDate, int *hour, int *minute,
                                  double *timeZone, int *dst, int *sky, double *diffuse, double *direct, double *zenith,
                                  double *dewpoint, int *units, int *perezIlluminance)
{
    *latitude = S.latitude; *longitude = S.longitude; *compass = S.compass; *julianDate = S.julianDate; *hour = S.hour;
    *minute = S.minute; *timeZone = S.timeZone; *dst = S.dst; *sky = S.skyType; *diffuse = S.diffuseHorizontal;
    *direct = S.directNormal; *zenith = S.zenithLuminance; *dewpoint = S.dewpoint; *units = S.units; *perezIlluminance = S.perezIlluminance;
}

EXPORT int HR_SetSolarParameters(double latitude, double longitude, double compass, int julianDate, int hour, int minute,
                                 double timeZone, int dst, int sky, double diffuse, double direct, double zenith,
                                 double dewpoint, int units, int perezIlluminance)
{
    if (latitude < -90 || latitude > 90 || julianDate < 1 || julianDate > 366 || hour < 0 || hour > 24) return FALSE;
    S.latitude = latitude; S.longitude = longitude; S.compass = compass; S.julianDate = julianDate; S.hour = hour;
    S.minute = minute; S.timeZone = timeZone; S.dst = dst; S.skyType = sky; S.diffuseHorizontal = diffuse;
    S.directNormal = direct; S.zenithLuminance = zenith; S.dewpoint = dewpoint; S.units = units; S.perezIlluminance = perezIlluminance;
    return TRUE;
}

EXPORT void HR_GetSkyDome(double *x, double *y, double *z, double *radius) { *x = S.skyDome[0]; *y = S.skyDome[1]; *z = S.skyDome[2]; *radius = S.skyDome[3]; }
EXPORT void HR_SetSkyDome(double x, double y, double z, double radius) { S.skyDome[0] = x; S.skyDome[1] = y; S.skyDome[2] = z; S.skyDome[3] = radius; }
EXPORT void HR_GetSolarPosition(double *altitude, double *azimuth) { *altitude = S.solarAltitude; *azimuth = S.solarAzimuth; }
EXPORT void HR_SetSolarPosition(double altitude, double azimuth) { S.solarAltitude = altitude; S.solarAzimuth = azimuth; }
EXPORT double HR_GetZenithLumin(void) { return S.zenithLuminance > 0 ? S.zenithLuminance : 5000; }

EXPORT void HR_GetCloudParameters(double *cc, double *cd, double *cs, double *cw, int *ce)
{
    *cc = S.cloud[0]; *cd = S.cloud[1]; *cs = S.cloud[2]; *cw = S.cloud[3]; *ce = S.cloudEnabled;
}

EXPORT void HR_SetCloudParameters(double cc, double cd, double cs, double cw, int ce)
{
    S.cloud[0] = cc; S.cloud[1] = cd; S.cloud[2] = cs; S.cloud[3] = cw; S.cloudEnabled = ce;
}

/* ---------------------------------------------------------------- annual daylight */

EXPORT void HR_GetWeatherData(int *station, int *count) { *station = S.stationId; *count = S.weatherCount; }

/* samples int[3, N] {day of year, hour + 1, minute}; values float[3, N] {dew point, DHI, DNI}. */
EXPORT void HR_SetWeatherData(int station, SafeArray **samples, SafeArray **values)
{
    S.stationId = station;
    S.weatherCount = 0;
    if (!samples || !*samples || !values || !*values) return;
    int n = sa_length(*samples, 1);
    if (n > MAX_WEATHER) n = MAX_WEATHER;
    for (int i = 0; i < n; i++) {
        S.weatherDay[i] = (int)sa_get(*samples, 0, i);
        S.weatherHour[i] = (int)sa_get(*samples, 1, i);
        S.weatherMinute[i] = (int)sa_get(*samples, 2, i);
        for (int j = 0; j < 3; j++) S.weatherValues[i][j] = (float)sa_get(*values, j, i);
    }
    S.weatherCount = n;
}

/* index is one-based. */
EXPORT int HR_GetWeatherRecord(int index, int *day, int *hour, int *minute, double *dewpoint, double *diffuse, double *direct)
{
    if (index < 1 || index > S.weatherCount) return FALSE;
    int i = index - 1;
    *day = S.weatherDay[i]; *hour = S.weatherHour[i]; *minute = S.weatherMinute[i];
    *dewpoint = S.weatherValues[i][0]; *diffuse = S.weatherValues[i][1]; *direct = S.weatherValues[i][2];
    return TRUE;
}

EXPORT int HR_SetWeatherRecord(int index)
{
    if (index < 1 || index > S.weatherCount) return FALSE;
    S.weatherRecord = index;
    return TRUE;
}

EXPORT void HR_GetDynDayParam(double *latitude, double *longitude, double *compass, double *timeZone, int *units)
{
    *latitude = S.dynLatitude; *longitude = S.dynLongitude; *compass = S.dynCompass; *timeZone = S.dynTimeZone; *units = S.dynUnits;
}

EXPORT void HR_SetDynDayParam(double latitude, double longitude, double compass, double timeZone, int units)
{
    S.dynLatitude = latitude; S.dynLongitude = longitude; S.dynCompass = compass; S.dynTimeZone = timeZone; S.dynUnits = units;
}

/* nodes double[3, 3 or 4]; the meter sits at their centre and faces along their normal. *index gets the running meter count. */
EXPORT int HR_InsertDynDayMeter(SafeArray **nodes, int quadrilateral, int exterior, int *index,
                                double *px, double *py, double *pz, double *dx, double *dy, double *dz)
{
    if (!nodes || !*nodes || S.meterCount >= MAX_METERS) return FALSE;
    Meter *m = &S.meters[S.meterCount];
    int count = quadrilateral ? 4 : 3;
    if (sa_length(*nodes, 1) < count) return FALSE;
    memset(m, 0, sizeof *m);
    for (int i = 0; i < count; i++)
        for (int c = 0; c < 3; c++) {
            m->nodes[i][c] = sa_get(*nodes, c, i);
            m->position[c] += m->nodes[i][c] / count;
        }
    double a[3], b[3];
    for (int c = 0; c < 3; c++) { a[c] = m->nodes[1][c] - m->nodes[0][c]; b[c] = m->nodes[2][c] - m->nodes[0][c]; }
    double n[3] = { a[1] * b[2] - a[2] * b[1], a[2] * b[0] - a[0] * b[2], a[0] * b[1] - a[1] * b[0] };
    double length = sqrt(n[0] * n[0] + n[1] * n[1] + n[2] * n[2]);
    for (int c = 0; c < 3; c++) m->direction[c] = length > 0 ? n[c] / length : (c == 2);
    m->quadrilateral = quadrilateral; m->exterior = exterior; m->valid = TRUE;
    *px = m->position[0]; *py = m->position[1]; *pz = m->position[2];
    *dx = m->direction[0]; *dy = m->direction[1]; *dz = m->direction[2];
    *index = ++S.meterCount;
    return TRUE;
}

EXPORT int HR_QueryDynDayMeter(int index, SafeArray **nodes, int *quadrilateral, int *exterior,
                               double *px, double *py, double *pz, double *dx, double *dy, double *dz)
{
    if (index < 0 || index >= S.meterCount || !S.meters[index].valid) return FALSE;
    Meter *m = &S.meters[index];
    if (nodes && *nodes)
        for (int i = 0; i < 4 && i < sa_length(*nodes, 1); i++)
            for (int c = 0; c < 3; c++) sa_set(*nodes, c, i, m->nodes[i][c]);
    *quadrilateral = m->quadrilateral; *exterior = m->exterior;
    *px = m->position[0]; *py = m->position[1]; *pz = m->position[2];
    *dx = m->direction[0]; *dy = m->direction[1]; *dz = m->direction[2];
    return TRUE;
}

EXPORT int HR_DeleteDynDayMeter(int index)
{
    if (index < 0 || index >= S.meterCount || !S.meters[index].valid) return FALSE;
    S.meters[index].valid = FALSE;
    return TRUE;
}

EXPORT int HR_IsValidDynDayMeter(int index) { return index >= 0 && index < S.meterCount && S.meters[index].valid; }
EXPORT int HR_GetNumDynDayMeters(void) { return S.meterCount; }

/* record is one-based. 2 % of the sky's and sun's irradiance at 110 lm/W; direct is the sun's part. */
static void meter_illuminance(const Meter *m, int record, double *total, double *direct)
{
    const float *w = S.weatherValues[record - 1];
    double facing = m->direction[2] > 0 ? m->direction[2] : 0;
    *direct = 0.02 * 110 * w[2] * facing;
    *total = 0.02 * 110 * w[1] + *direct;
}

EXPORT int HR_CalcDynDayIllum(int index, int record, double *total, double *direct)
{
    if (index < 0 || index >= S.meterCount || record < 1 || record > S.weatherCount) return FALSE;
    meter_illuminance(&S.meters[index], record, total, direct);
    return TRUE;
}

/* indices int[M]; total and direct double[samples, M]. */
EXPORT int HR_CalcDynDayIllumArray(SafeArray **indices, SafeArray **total, SafeArray **direct)
{
    if (!total || !*total || !direct || !*direct || S.weatherCount == 0) return FALSE;
    int samples = sa_length(*total, 0), meters = sa_length(*total, 1);
    if (samples > S.weatherCount) samples = S.weatherCount;
    for (int m = 0; m < meters && m < S.meterCount; m++) {
        if (indices && *indices) sa_set(*indices, m, 0, m);
        for (int s = 0; s < samples; s++) {
            double t, d;
            meter_illuminance(&S.meters[m], s + 1, &t, &d);
            sa_set(*total, s, m, t);
            sa_set(*direct, s, m, d);
        }
    }
    S.dynCount = samples;
    return TRUE;
}

EXPORT int HR_IsDynDayCalcDone(int *samples) { *samples = S.dynCount; return TRUE; }

/* ---------------------------------------------------------------- VRML (nothing calls these) */

EXPORT int HR_SaveAsVRML(const char *path) { (void)path; return FALSE; }
EXPORT int HR_SaveViewPoint(const char *name, double fov, double ex, double ey, double ez, double dx, double dy, double dz, double ux, double uy, double uz)
{
    (void)name; (void)fov; (void)ex; (void)ey; (void)ez; (void)dx; (void)dy; (void)dz; (void)ux; (void)uy; (void)uz;
    return FALSE;
}
EXPORT void HR_ResetViewList(void) { }
