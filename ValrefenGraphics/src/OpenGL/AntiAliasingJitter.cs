/*
 * Supplies fixed tables of 2D offsets for anti-aliasing jitter, one table per AntiAliasLevel. Each
 * table is a static list built once with the class. get_Values maps a level to its table and falls
 * back to the one-entry zero table for any level it does not list. Every component in every table
 * lies between -0.5 and 0.5. The digits in each table's name match its entry count: 1, 2, 4, 8,
 * 15, 24 and 66.
 */
using Valrefen.Core;
namespace Valrefen.Graphics.OpenGL;

public sealed class AntiAliasingJitter
{
    /// <summary>
    /// The private constructor keeps the class from being instantiated, so everything is reached
    /// through static members.
    /// </summary>
    private AntiAliasingJitter() { }

    /// <summary>
    /// A single offset at the origin, so a level using it samples with no displacement; it is also
    /// the fallback for unlisted levels.
    /// </summary>
    static List<Vector2> Jitters00 = [new Vector2(0, 0)];

    /// <summary>
    /// The two offsets are exact negatives of each other, so their average is (0, 0) and the pair
    /// stays centred.
    /// </summary>
    static List<Vector2> Jitters02 = [new Vector2(0.246490, 0.249999), new Vector2(-0.246490, -0.249999)];

    /// <summary>
    /// For these four offsets the x components sum to exactly 0 (-0.208147 + 0.203849 - 0.292626 +
    /// 0.296924). The y components sum to -0.000001 (0.353730 - 0.353780 - 0.149945 + 0.149994).
    /// </summary>
    static List<Vector2> Jitters04 =
    [
        new Vector2(-0.208147, 0.353730),
        new Vector2(0.203849, -0.353780),
        new Vector2(-0.292626, -0.149945),
        new Vector2(0.296924, 0.149994)
    ];

    /// <summary>
    /// These eight offsets are not arranged as mirrored pairs, so callers get them in this listed
    /// order with no symmetry to rely on.
    /// </summary>
    static List<Vector2> Jitters08 =
    [
        new Vector2(-0.334818, 0.435331),
        new Vector2(0.286438, -0.393495),
        new Vector2(0.459462, 0.141540),
        new Vector2(-0.414498, -0.192829),
        new Vector2(-0.183790, 0.082102),
        new Vector2(-0.079263, -0.317383),
        new Vector2(0.102254, 0.299133),
        new Vector2(0.164216, -0.054399)
    ];

    /// <summary>
    /// With fifteen offsets the count is odd, so unlike the two-entry table these cannot all form
    /// mirrored pairs.
    /// </summary>
    static List<Vector2> Jitters15 =
    [
        new Vector2(0.285561, 0.188437),
        new Vector2(0.360176, -0.065688),
        new Vector2(-0.111751, 0.275019),
        new Vector2(-0.055918, -0.215197),
        new Vector2(-0.080231, -0.470965),
        new Vector2(0.138721, 0.409168),
        new Vector2(0.384120, 0.458500),
        new Vector2(-0.454968, 0.134088),
        new Vector2(0.179271, -0.331196),
        new Vector2(-0.307049, -0.364927),
        new Vector2(0.105354, -0.010099),
        new Vector2(-0.154180, 0.021794),
        new Vector2(-0.370135, -0.116425),
        new Vector2(0.451636, -0.300013),
        new Vector2(-0.370610, 0.387504)
    ];

    /// <summary>
    /// Twenty-four offsets. Like every table here this is a mutable List, so its contents depend on
    /// no caller adding, removing or reordering entries.
    /// </summary>
    static List<Vector2> Jitters24 =
    [
        new Vector2(0.030245, 0.136384),
        new Vector2(0.018865, -0.348867),
        new Vector2(-0.350114, -0.472309),
        new Vector2(0.222181, 0.149524),
        new Vector2(-0.393670, -0.266873),
        new Vector2(0.404568, 0.230436),
        new Vector2(0.098381, 0.465337),
        new Vector2(0.462671, 0.442116),
        new Vector2(0.400373, -0.212720),
        new Vector2(-0.409988, 0.263345),
        new Vector2(-0.115878, -0.001981),
        new Vector2(0.348425, -0.009237),
        new Vector2(-0.464016, 0.066467),
        new Vector2(-0.138674, -0.468006),
        new Vector2(0.144932, -0.022780),
        new Vector2(-0.250195, 0.150161),
        new Vector2(-0.181400, -0.264219),
        new Vector2(0.196097, -0.234139),
        new Vector2(-0.311082, -0.078815),
        new Vector2(0.268379, 0.366778),
        new Vector2(-0.040601, 0.327109),
        new Vector2(-0.234392, 0.354659),
        new Vector2(-0.003102, -0.154402),
        new Vector2(0.297997, -0.417965)
    ];

    /// <summary>
    /// The largest table, 66 offsets, is handed out only for AntiAliasLevel.Jitter66.
    /// </summary>
    static List<Vector2> Jitters66 =
    [
        new Vector2(0.266377, -0.218171),
        new Vector2(-0.170919, -0.429368),
        new Vector2(0.047356, -0.387135),
        new Vector2(-0.430063, 0.363413),
        new Vector2(-0.221638, -0.313768),
        new Vector2(0.124758, -0.197109),
        new Vector2(-0.400021, 0.482195),
        new Vector2(0.247882, 0.152010),
        new Vector2(-0.286709, -0.470214),
        new Vector2(-0.426790, 0.004977),
        new Vector2(-0.361249, -0.104549),
        new Vector2(-0.040643, 0.123453),
        new Vector2(-0.189296, 0.438963),
        new Vector2(-0.453521, -0.299889),
        new Vector2(0.408216, -0.457699),
        new Vector2(0.328973, -0.101914),
        new Vector2(-0.055540, -0.477952),
        new Vector2(0.194421, 0.453510),
        new Vector2(0.404051, 0.224974),
        new Vector2(0.310136, 0.419700),
        new Vector2(-0.021743, 0.403898),
        new Vector2(-0.466210, 0.248839),
        new Vector2(0.341369, 0.081490),
        new Vector2(0.124156, -0.016859),
        new Vector2(-0.461321, -0.176661),
        new Vector2(0.013210, 0.234401),
        new Vector2(0.174258, -0.311854),
        new Vector2(0.294061, 0.263364),
        new Vector2(-0.114836, 0.328189),
        new Vector2(0.041206, -0.106205),
        new Vector2(0.079227, 0.345021),
        new Vector2(-0.109319, -0.242380),
        new Vector2(0.425005, -0.332397),
        new Vector2(0.009146, 0.015098),
        new Vector2(-0.339084, -0.355707),
        new Vector2(-0.224596, -0.189548),
        new Vector2(0.083475, 0.117028),
        new Vector2(0.295962, -0.334699),
        new Vector2(0.452998, 0.025397),
        new Vector2(0.206511, -0.104668),
        new Vector2(0.447544, -0.096004),
        new Vector2(-0.108006, -0.002471),
        new Vector2(-0.380810, 0.130036),
        new Vector2(-0.242440, 0.186934),
        new Vector2(-0.200363, 0.070863),
        new Vector2(-0.344844, -0.230814),
        new Vector2(0.408660, 0.345826),
        new Vector2(-0.233016, 0.305203),
        new Vector2(0.158475, -0.430762),
        new Vector2(0.486972, 0.139163),
        new Vector2(-0.301610, 0.009319),
        new Vector2(0.282245, -0.458671),
        new Vector2(0.482046, 0.443890),
        new Vector2(-0.121527, 0.210223),
        new Vector2(-0.477606, -0.424878),
        new Vector2(-0.083941, -0.121440),
        new Vector2(-0.345773, 0.253779),
        new Vector2(0.234646, 0.034549),
        new Vector2(0.394102, -0.210901),
        new Vector2(-0.312571, 0.397656),
        new Vector2(0.200906, 0.333293),
        new Vector2(0.018703, -0.261792),
        new Vector2(-0.209349, -0.065383),
        new Vector2(0.076248, 0.478538),
        new Vector2(-0.073036, -0.355064),
        new Vector2(0.145087, 0.221726)
    ];

    /// <summary>
    /// Returns the shared static list itself rather than a new copy. Every caller for the same
    /// level gets the same instance, and any change one caller makes is seen by all later calls.
    /// </summary>
    public static List<Vector2> get_Values(AntiAliasLevel level)
    {
        // Any level without its own arm takes the discard arm and gets the single zero offset
        // instead of an exception. This includes a value cast from an integer outside the enum.
        return level switch
        {
            AntiAliasLevel.Jitter00 => Jitters00,
            AntiAliasLevel.Jitter02 => Jitters02,
            AntiAliasLevel.Jitter04 => Jitters04,
            AntiAliasLevel.Jitter08 => Jitters08,
            AntiAliasLevel.Jitter15 => Jitters15,
            AntiAliasLevel.Jitter24 => Jitters24,
            AntiAliasLevel.Jitter66 => Jitters66,
            _ => Jitters00,
        };
    }
}
