using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using Shape = Valrefen.Core.Photometry.LuminousShape;

namespace Valrefen.Core.Photometry
{
    /// <summary>
    /// A luminous intensity distribution as read from an IES LM-63 or TM-33 file: the header,
    /// the angles and the candela table (multiplier applied, one row per horizontal angle), with
    /// the quantities derived from it. Luminous sizes are held in feet, signed as in LM-63.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public partial class PhotometricData
    {
        internal PhotometricData(
            string fileName, IEnumerable<string> keywords, int lampCount, double lampLumens,
            PhotometricType photometricType, UnitsType unitsType, Vector3 luminousShapeSize,
            double ballastFactor, double inputWatts, IEnumerable<double> verticalAngles,
            IEnumerable<double> horizontalAngles, IEnumerable<IEnumerable<double>> candela)
        {
            _FileName = fileName;
            _Keywords = keywords.EmptyIfNullValrefen().ToImmutableArray();
            _LampCount = lampCount;
            _LampLumens = lampLumens;
            _PhotometricType = photometricType;
            _UnitsType = unitsType;
            _LuminousShapeSize = luminousShapeSize;
            _BallastFactor = ballastFactor;
            _InputWatts = inputWatts;
            _VerticalAngles = verticalAngles.ToImmutableArray();
            _HorizontalAngles = horizontalAngles.ToImmutableArray();
            _Candela = candela.Select(row => row.ToImmutableArray()).ToImmutableArray();
        }

        #region Properties

        public string FileName => _FileName;

        public int LampCount => _LampCount;

        /// <summary>
        /// Lumens of one lamp; -1 marks absolute photometry.
        /// </summary>
        public double LampLumens => _LampLumens;

        public double TotalLampLumens => LampLumens < 0 ? LampLumens : LampCount * LampLumens;

        public PhotometricType PhotometricType => _PhotometricType;

        public double BallastFactor => _BallastFactor;

        public double InputWatts => _InputWatts;

        public ImmutableArray<double> VerticalAngles => _VerticalAngles;

        public ImmutableArray<double> HorizontalAngles => _HorizontalAngles;

        public Vector3 LuminousShapeSize => _LuminousShapeSize;

        public double LuminousLength => LuminousShapeSize.X;

        public double LuminousWidth => LuminousShapeSize.Y;

        public double LuminousHeight => LuminousShapeSize.Z;

        /// <summary>
        /// The LM-63 shape code: zero sizes drop a dimension, negative sizes make it round.
        /// </summary>
        public Shape LuminousShapeType
        {
            get
            {
                int Sign(double d) => d > 0 ? 1 : d < 0 ? -1 : 0;
                return (Sign(LuminousLength), Sign(LuminousWidth), Sign(LuminousHeight)) switch
                {
                    (0, 0, 0) => Shape.Point,
                    (1, 0, 0) => Shape.LineX,
                    (0, 1, 0) => Shape.LineY,
                    (0, 0, 1) => Shape.LineZ,
                    (1, 1, 0) => Shape.RectangleNormalZ,
                    (0, 1, 1) => Shape.RectangleNormalX,
                    (1, 0, 1) => Shape.RectangleNormalY,
                    (1, 1, 1) => Shape.Box,
                    (-1, -1, 0) => Shape.EllipseNormalZ,
                    (0, -1, -1) => Shape.EllipseNormalX,
                    (-1, 0, -1) => Shape.EllipseNormalY,
                    (-1, -1, 1) => Shape.EllipticalCylinderAlongZ,
                    (1, -1, -1) => Shape.EllipticalCylinderAlongX,
                    (-1, 1, -1) => Shape.EllipticalCylinderAlongY,
                    (-1, -1, -1) => Shape.Ellipsoid,
                    _ => Shape.Invalid,
                };
            }
        }

        /// <summary>
        /// The symmetry the horizontal angles of the file imply.
        /// </summary>
        public Symmetry HorizontalSymmetry
        {
            get
            {
                double first = HorizontalAngles.First(), last = HorizontalAngles.Last();
                if (PhotometricType == PhotometricType.TypeB)
                    return first == 0 ? Symmetry.Bilateral : first == -90 ? Symmetry.Asymmetric : Symmetry.Invalid;
                return (first, last) switch
                {
                    (0, 0) => Symmetry.Axial,
                    (0, 90) => Symmetry.Quadrilateral,
                    (0, 180) => Symmetry.Bilateral,
                    (90, 270) => Symmetry.BilateralPerpendicular,
                    (0, 360) => Symmetry.Asymmetric,
                    _ => Symmetry.Invalid,
                };
            }
        }

        /// <summary>
        /// Horizontal angles unfolded by symmetry over the whole range: 0 to 360 for Type C, -90
        /// to 90 for Type B.
        /// </summary>
        public ImmutableArray<double> HorizontalAnglesFullSet => Full.Horizontal;

        public ImmutableArray<double> VerticalAnglesFullSet => Full.Vertical;

        public double MaximumIntensity => Full.Candela.SelectMany(row => row).DefaultIfEmpty(0).Max();

        public Coordinate MaximumIntensityCoordinate
        {
            get
            {
                var full = Full;
                var best = (h: 0, v: 0);
                for (int h = 0; h < full.Horizontal.Length; h++)
                    for (int v = 0; v < full.Vertical.Length; v++)
                        if (full.Candela[h][v] > full.Candela[best.h][best.v])
                            best = (h, v);
                return new Coordinate(full.Horizontal[best.h], full.Vertical[best.v], PhotometricType);
            }
        }

        /// <summary>
        /// Total flux of the distribution, integrated over the sphere.
        /// </summary>
        public double LuminaireLumens => Zonal(0, 360, 0, 180).Lumens;

        /// <summary>
        /// Luminaire lumens over rated lamp lumens; absolute photometry counts as 1.
        /// </summary>
        public double Efficiency => TotalLampLumens > 0 ? LuminaireLumens / TotalLampLumens : 1;

        /// <summary>
        /// Luminaire efficacy rating in lumens per watt, with the ballast factor applied.
        /// </summary>
        public double LuminaireEfficacyRating => InputWatts > 0 ? LuminaireLumens * BallastFactor / InputWatts : 0;

        public ZonalLumens ZonalLumensDownward => Zonal(0, 360, 0, 90);

        public ZonalLumens ZonalLumensUpward => Zonal(0, 360, 90, 180);

        /// <summary>
        /// The eighteen 10° cones from nadir to zenith.
        /// </summary>
        public ImmutableArray<ZonalLumens> ZonalLumensCones => Enumerable.Range(0, 18).Select(i => Zonal(0, 360, i * 10, i * 10 + 10)).ToImmutableArray();

        /// <summary>
        /// The ten IES TM-15 luminaire classification zones in the order FL, FM, FH, FVH, BL, BM,
        /// BH, BVH, UL, UH. Front is the street side, horizontal angles 0 to 180.
        /// </summary>
        public ImmutableArray<ZonalLumens> ZonalLumensRoadwayLcs =>
        [
            Zonal(0, 180, 0, 30), Zonal(0, 180, 30, 60), Zonal(0, 180, 60, 80), Zonal(0, 180, 80, 90),
            Zonal(180, 360, 0, 30), Zonal(180, 360, 30, 60), Zonal(180, 360, 60, 80), Zonal(180, 360, 80, 90),
            Zonal(0, 360, 90, 100), Zonal(0, 360, 100, 180),
        ];

        public IndoorCieType CieType
        {
            get
            {
                var total = LuminaireLumens;
                if (total <= 0)
                    return IndoorCieType.None;
                var down = ZonalLumensDownward.Lumens / total;
                return down >= 0.9 ? IndoorCieType.Direct
                    : down >= 0.6 ? IndoorCieType.SemiDirect
                    : down >= 0.4 ? IndoorCieType.GeneralDiffuse
                    : down >= 0.1 ? IndoorCieType.SemiIndirect
                    : IndoorCieType.Indirect;
            }
        }

        /// <summary>
        /// Largest spacing to mounting height ratio along the 0°-180° plane at which the point
        /// midway between two luminaires gets at least the illuminance found under one of them.
        /// </summary>
        public double SpacingCriterionX => SpacingCriterion(0, 180);

        /// <summary>
        /// As <see cref="SpacingCriterionX"/>, along the 90°-270° plane.
        /// </summary>
        public double SpacingCriterionY => SpacingCriterion(90, 270);

        /// <summary>
        /// Roadway lateral type from the half-maximum candela trace on the street side, in
        /// mounting heights: Type I below 1.75, II to 2.75, III to 3.75, IV beyond. Distributions
        /// that are symmetric front to back (about the 0°-180° plane) take the symmetrical types.
        /// </summary>
        public OutdoorTypeClassification OutdoorTypeClassification
        {
            get
            {
                switch (HorizontalSymmetry)
                {
                    case Symmetry.Axial:
                    case Symmetry.Quadrilateral:
                        return OutdoorTypeClassification.SymmetricalType5;
                    case Symmetry.Bilateral:
                        return OutdoorTypeClassification.SymmetricalType4;
                }
                var max = (i: 0.0, h: 0.0, v: 0.0);
                for (int h = 0; h <= 180; h++)
                    for (int v = 0; v < 90; v++)
                        if (IntensityTypeC(h, v) is var i && i > max.i)
                            max = (i, h, v);
                if (max.i <= 0)
                    return OutdoorTypeClassification.None;
                var longitudinalRange = Math.Abs(Math.Tan(max.v.ToRadians()) * Math.Cos(max.h.ToRadians()));
                var trace = new List<(double x, double y)>();
                for (int h = 0; h <= 180; h++)
                {
                    for (double v = 89; v >= 0; v -= 0.5)
                    {
                        if (IntensityTypeC(h, v) >= max.i / 2)
                        {
                            var r = Math.Tan(v.ToRadians());
                            trace.Add((r * Math.Cos(((double)h).ToRadians()), r * Math.Sin(((double)h).ToRadians())));
                            break;
                        }
                    }
                }
                var inRange = trace.Where(p => Math.Abs(p.x) <= longitudinalRange + 1e-9).ToList();
                var lateral = (inRange.Count > 0 ? inRange : trace).Max(p => p.y);
                return lateral < 1.75 ? OutdoorTypeClassification.Type1
                    : lateral <= 2.75 ? OutdoorTypeClassification.Type2
                    : lateral <= 3.75 ? OutdoorTypeClassification.Type3
                    : OutdoorTypeClassification.Type4;
            }
        }

        /// <summary>
        /// The outline of the luminous opening, centred on the origin.
        /// </summary>
        public LineString3 LuminousShape
        {
            get
            {
                double a = Math.Abs(LuminousLength) / 2, b = Math.Abs(LuminousWidth) / 2, c = Math.Abs(LuminousHeight) / 2;
                IEnumerable<Vector3> Ellipse(Func<double, double, Vector3> plane, double start = 0, double sweep = 360) =>
                    Enumerable.Range(0, 37).Select(i => (start + sweep * i / 36).ToRadians()).Select(t => plane(Math.Cos(t), Math.Sin(t)));
                Vector3[] Rectangle(Func<double, double, Vector3> plane) => [plane(-1, -1), plane(1, -1), plane(1, 1), plane(-1, 1), plane(-1, -1)];
                IEnumerable<Vector3> nodes = LuminousShapeType switch
                {
                    Shape.LineX => [new Vector3(-a, 0, 0), new Vector3(a, 0, 0)],
                    Shape.LineY => [new Vector3(0, -b, 0), new Vector3(0, b, 0)],
                    Shape.LineZ => [new Vector3(0, 0, -c), new Vector3(0, 0, c)],
                    Shape.RectangleNormalZ => Rectangle((x, y) => new Vector3(x * a, y * b, 0)),
                    Shape.RectangleNormalX => Rectangle((y, z) => new Vector3(0, y * b, z * c)),
                    Shape.RectangleNormalY => Rectangle((x, z) => new Vector3(x * a, 0, z * c)),
                    Shape.Box => [.. Rectangle((x, y) => new Vector3(x * a, y * b, -c)), .. Rectangle((x, y) => new Vector3(x * a, y * b, c)),
                        new Vector3(a, -b, c), new Vector3(a, -b, -c), new Vector3(a, b, -c), new Vector3(a, b, c), new Vector3(-a, b, c), new Vector3(-a, b, -c)],
                    Shape.EllipseNormalZ => Ellipse((x, y) => new Vector3(x * a, y * b, 0)),
                    Shape.EllipseNormalX => Ellipse((y, z) => new Vector3(0, y * b, z * c)),
                    Shape.EllipseNormalY => Ellipse((x, z) => new Vector3(x * a, 0, z * c)),
                    Shape.EllipticalCylinderAlongZ => Ellipse((x, y) => new Vector3(x * a, y * b, -c)).Concat(Ellipse((x, y) => new Vector3(x * a, y * b, c))),
                    Shape.EllipticalCylinderAlongX => Ellipse((y, z) => new Vector3(-a, y * b, z * c)).Concat(Ellipse((y, z) => new Vector3(a, y * b, z * c))),
                    Shape.EllipticalCylinderAlongY => Ellipse((x, z) => new Vector3(x * a, -b, z * c)).Concat(Ellipse((x, z) => new Vector3(x * a, b, z * c))),
                    Shape.Ellipsoid => Ellipse((x, y) => new Vector3(x * a, y * b, 0)).Concat(Ellipse((x, z) => new Vector3(x * a, 0, z * c)))
                        .Concat(Ellipse((x, y) => new Vector3(x * a, y * b, 0), 0, 90)).Concat(Ellipse((y, z) => new Vector3(0, y * b, z * c))),
                    _ => [Vector3.Origin],
                };
                return new LineString3(nodes);
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Interpolated intensity in candela in the given direction, of any photometric type.
        /// </summary>
        public double Intensity(Coordinate coordinate)
        {
            var c = coordinate.Convert(PhotometricType);
            return Intensity(c.HorizontalAngle, c.VerticalAngle);
        }

        /// <summary>
        /// Interpolated intensity in candela along the given direction of the luminaire's frame.
        /// </summary>
        public double Intensity(Vector3 direction) => Intensity(new Coordinate(direction, PhotometricType));

        /// <summary>
        /// The values of the given keywords, such as "[LUMCAT]", in that order, each headed by
        /// its keyword unless includeKeywords is false; null when none is present.
        /// </summary>
        public string? DescriptionCustom(IEnumerable<string> keywords, bool includeKeywords = true)
        {
            var parts = keywords
                .Select(k => (k, line: _Keywords.FirstOrDefault(l => l.TrimStart().StartsWith(k, StringComparison.OrdinalIgnoreCase))))
                .Where(q => q.line != null)
                .Select(q => (includeKeywords ? q.k + " " : "") + q.line.TrimStart().Substring(q.k.Length).Trim())
                .ToList();
            return parts.Count == 0 ? null : string.Join(" ", parts);
        }

        /// <summary>
        /// The photometric web: one line per full-set horizontal angle and one ring per vertical
        /// angle, each node at its intensity times scale along its direction.
        /// </summary>
        public ImmutableArray<LineString3> CreatePhotometricWeb(double scale, Transform3 transform)
        {
            var full = Full;
            Vector3 Node(int h, int v) => Coordinate.CalculateDirection(full.Horizontal[h], full.Vertical[v], PhotometricType) * (full.Candela[h][v] * scale);
            var planes = Enumerable.Range(0, full.Horizontal.Length).Select(h => new LineString3(Enumerable.Range(0, full.Vertical.Length).Select(v => Node(h, v))));
            var rings = Enumerable.Range(0, full.Vertical.Length).Select(v => new LineString3(Enumerable.Range(0, full.Horizontal.Length).Select(h => Node(h, v))));
            return planes.Concat(rings).Select(l => l.Transform(transform)).ToImmutableArray();
        }

        /// <summary>
        /// The LM-63 text of this distribution.
        /// </summary>
        public string BuildIesFile()
        {
            return FileBuilderIes.BuildIesFile(
                string.Join(Environment.NewLine, _Keywords), LampCount, LampLumens, 1,
                LuminousLength, LuminousWidth, LuminousHeight, PhotometricType, _UnitsType, BallastFactor, InputWatts,
                VerticalAngles, HorizontalAngles, _Candela, 1);
        }

        /// <summary>
        /// A path in a new temporary folder that ends with the given file name.
        /// </summary>
        public static FileInfo CreateTempPathWithOriginalFileName(string fileName)
        {
            var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")));
            return new FileInfo(Path.Combine(folder.FullName, fileName));
        }

        /// <summary>
        /// Deletes a path made by <see cref="CreateTempPathWithOriginalFileName"/> with its folder.
        /// </summary>
        public static void CleanupTempPath(FileInfo file)
        {
            if (file.Directory?.Exists == true)
                file.Directory.Delete(true);
        }

        /// <summary>
        /// A copy with the lamps, watts and sizes given; for relative photometry the candela
        /// values follow the change in total lamp lumens.
        /// </summary>
        internal PhotometricData WithModifications(int lampCount, double lampLumens, double inputWatts, Vector3 luminousShapeSize, double intensityFactor = 1)
        {
            var factor = intensityFactor * (TotalLampLumens > 0 && lampLumens > 0 ? lampCount * lampLumens / TotalLampLumens : 1);
            var copy = (PhotometricData)MemberwiseClone();
            copy._LampCount = lampCount;
            copy._LampLumens = LampLumens < 0 ? LampLumens : lampLumens;
            copy._InputWatts = inputWatts;
            copy._LuminousShapeSize = luminousShapeSize;
            copy._Candela = _Candela.Select(row => row.Select(q => q * factor).ToImmutableArray()).ToImmutableArray();
            copy._Full = null;
            copy._CellFlux = null;
            return copy;
        }

        #endregion

        #region Interpolation and integration

        /// <summary>
        /// The candela table unfolded by symmetry over the full horizontal range (and, for Type B
        /// files that start at 0, the full vertical range).
        /// </summary>
        private sealed class FullSet
        {
            public ImmutableArray<double> Horizontal, Vertical;
            public ImmutableArray<ImmutableArray<double>> Candela;
        }

        private FullSet Full => _Full ??= CreateFullSet();

        private FullSet CreateFullSet()
        {
            var h = HorizontalAngles;
            var v = VerticalAngles;
            Func<double, double> mapH = q => q, mapV = q => q;
            IEnumerable<double> fullH = h, fullV = v;
            if (PhotometricType == PhotometricType.TypeB)
            {
                if (h.First() == 0) { fullH = h.Select(q => -q).Concat(h); mapH = Math.Abs; }
                if (v.First() == 0) { fullV = v.Select(q => -q).Concat(v); mapV = Math.Abs; }
            }
            else
            {
                switch (HorizontalSymmetry)
                {
                    case Symmetry.Axial:
                        fullH = [0, 360]; mapH = q => h[0];
                        break;
                    case Symmetry.Quadrilateral:
                        fullH = h.Concat(h.Select(q => 180 - q)).Concat(h.Select(q => 180 + q)).Concat(h.Select(q => 360 - q));
                        mapH = q => q <= 90 ? q : q <= 180 ? 180 - q : q <= 270 ? q - 180 : 360 - q;
                        break;
                    case Symmetry.Bilateral:
                        fullH = h.Concat(h.Select(q => 360 - q));
                        mapH = q => q <= 180 ? q : 360 - q;
                        break;
                    case Symmetry.BilateralPerpendicular:
                        fullH = h.Concat(h.Where(q => q <= 180).Select(q => 180 - q)).Concat(h.Where(q => q >= 180).Select(q => 540 - q));
                        mapH = q => q < 90 ? 180 - q : q > 270 ? 540 - q : q;
                        break;
                }
            }
            var hs = fullH.Distinct().OrderBy(q => q).ToImmutableArray();
            var vs = fullV.Distinct().OrderBy(q => q).ToImmutableArray();
            int Nearest(ImmutableArray<double> angles, double a) => Enumerable.Range(0, angles.Length).MinBy(i => Math.Abs(angles[i] - a));
            var candela = hs.Select(q => _Candela[Nearest(h, mapH(q))]).Select(row => vs.Select(q => row[Nearest(v, mapV(q))]).ToImmutableArray()).ToImmutableArray();
            return new FullSet { Horizontal = hs, Vertical = vs, Candela = candela };
        }

        /// <summary>
        /// Bilinear interpolation on the full set at angles of this file's type. Directions
        /// outside the measured vertical range give 0.
        /// </summary>
        private double Intensity(double horizontal, double vertical)
        {
            var full = Full;
            var v = full.Vertical;
            if (vertical < v[0] || vertical > v[v.Length - 1])
                return 0;
            var (h0, h1, th) = Bracket(full.Horizontal, horizontal);
            var (v0, v1, tv) = Bracket(v, vertical);
            double Row(int i) => full.Candela[i][v0] * (1 - tv) + full.Candela[i][v1] * tv;
            return Row(h0) * (1 - th) + Row(h1) * th;
        }

        private static (int, int, double) Bracket(ImmutableArray<double> angles, double a)
        {
            if (angles.Length == 1 || a <= angles[0])
                return (0, 0, 0);
            if (a >= angles[angles.Length - 1])
                return (angles.Length - 1, angles.Length - 1, 0);
            int i = angles.BinarySearch(a);
            if (i >= 0)
                return (i, i, 0);
            i = ~i;
            return (i - 1, i, (a - angles[i - 1]) / (angles[i] - angles[i - 1]));
        }

        private double IntensityTypeC(double horizontal, double vertical) =>
            PhotometricType == PhotometricType.TypeC ? Intensity(horizontal, vertical) : Intensity(new Coordinate(horizontal, vertical, PhotometricType.TypeC));

        /// <summary>
        /// Flux of each 1° by 1° Type C cell, [vertical, horizontal].
        /// </summary>
        private double[,] CellFlux => _CellFlux ??= CreateCellFlux();

        private double[,] CreateCellFlux()
        {
            var flux = new double[180, 360];
            var dh = 1.0.ToRadians();
            for (int v = 0; v < 180; v++)
            {
                var solidAngle = dh * (Math.Cos(((double)v).ToRadians()) - Math.Cos((v + 1.0).ToRadians()));
                for (int h = 0; h < 360; h++)
                    flux[v, h] = IntensityTypeC(h + 0.5, v + 0.5) * solidAngle;
            }
            return flux;
        }

        private ZonalLumens Zonal(int horizontalMinimum, int horizontalMaximum, int verticalMinimum, int verticalMaximum)
        {
            var flux = CellFlux;
            double lumens = 0;
            for (int v = verticalMinimum; v < verticalMaximum; v++)
                for (int h = horizontalMinimum; h < horizontalMaximum; h++)
                    lumens += flux[v, h];
            return new ZonalLumens(new Coordinate(horizontalMinimum, verticalMinimum), new Coordinate(horizontalMaximum, verticalMaximum), lumens);
        }

        private double SpacingCriterion(double toward, double away)
        {
            double E(double h, double angle) => IntensityTypeC(h, angle.ToDegrees()) * Math.Pow(Math.Cos(angle), 3);
            var nadir = IntensityTypeC(0, 0);
            double criterion = 0;
            for (double s = 0.01; s <= 5; s += 0.01)
            {
                var underOne = nadir + E(away, Math.Atan(s));
                var midway = E(toward, Math.Atan(s / 2)) + E(away, Math.Atan(s / 2));
                if (underOne <= 0 || midway < underOne)
                    break;
                criterion = s;
            }
            return Math.Round(criterion, 2);
        }

        #endregion

        #region Fields

        [DataMember(Name = "FileName")]
        private string _FileName;

        /// <summary>
        /// The header lines before TILT, keywords such as "[LUMCAT] 123" among them.
        /// </summary>
        [DataMember(Name = "Keywords")]
        private ImmutableArray<string> _Keywords;

        [DataMember(Name = "LampCount")]
        private int _LampCount;

        [DataMember(Name = "LampLumens")]
        private double _LampLumens;

        [DataMember(Name = "PhotometricType")]
        private PhotometricType _PhotometricType;

        [DataMember(Name = "UnitsType")]
        private UnitsType _UnitsType;

        [DataMember(Name = "LuminousShapeSize")]
        private Vector3 _LuminousShapeSize;

        [DataMember(Name = "BallastFactor")]
        private double _BallastFactor;

        [DataMember(Name = "InputWatts")]
        private double _InputWatts;

        [DataMember(Name = "VerticalAngles")]
        private ImmutableArray<double> _VerticalAngles;

        [DataMember(Name = "HorizontalAngles")]
        private ImmutableArray<double> _HorizontalAngles;

        [DataMember(Name = "Candela")]
        private ImmutableArray<ImmutableArray<double>> _Candela;

        private FullSet? _Full;

        private double[,]? _CellFlux;

        #endregion
    }

    /// <summary>
    /// The flux within a zone of directions bounded by two Type C coordinates.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class ZonalLumens
    {
        public ZonalLumens(Coordinate minimum, Coordinate maximum, double lumens)
        {
            _Minimum = minimum;
            _Maximum = maximum;
            _Lumens = lumens;
        }

        public Coordinate Minimum => _Minimum;

        public Coordinate Maximum => _Maximum;

        public double Lumens => _Lumens;

        [DataMember(Name = "Minimum")]
        private readonly Coordinate _Minimum;

        [DataMember(Name = "Maximum")]
        private readonly Coordinate _Maximum;

        [DataMember(Name = "Lumens")]
        private readonly double _Lumens;
    }
}
