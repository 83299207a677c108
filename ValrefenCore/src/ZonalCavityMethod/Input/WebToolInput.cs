/*
 * Builds, completes and compares the immutable input for a zonal-cavity lighting calculation
 * served to a web tool. The legacy constructor reads a deserialized PelbeZo_FlashTOOLS document
 * and converts lengths between the file's display units and feet. It then picks one calculation
 * criterion, resolves file, image and logo URLs against a base URL, and flattens color sections
 * into a keyed dictionary. Validate completes an instance: it picks the photometric file,
 * downloads and parses it if only its URL is known, attaches its data to the zone and fills
 * defaults. Every With method returns a modified shallow copy, and each of the three classes
 * compares memberwise and caches its hash code.
 */
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Photometry;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Runtime.Serialization;
using System.Xml;

namespace Valrefen.Core.ZonalCavityMethod.Input {
    using Legacy;
    using Units = Valrefen.Core.Units;
    /// <summary>
    /// Immutable input record. Fields are set only by the constructors or by data-contract
    /// deserialization, and every later change goes through a With method that returns a copy, so
    /// an instance can be shared and its cached hash stays valid.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class WebToolInput : IEquatable<WebToolInput> {

        /// <summary>
        /// Data-contract fields. The Name of each DataMember is the key used on serialization, so
        /// renaming a field keeps the wire format but changing a Name alters it.
        /// </summary>
        [DataMember(Name = "CalculateFileName")]
        string _CalculateFileName;
        [DataMember(Name = "Photometry")]
        ImmutableArray<PhotometricFile> _Photometry;
        [DataMember(Name = "LightLossFactor")]
        double _LightLossFactor;
        [DataMember(Name = "Zone")]
        ZonalCavityMethod _Zone;
        [DataMember(Name = "Colors")]
        ImmutableDictionary<string, Color4> _Colors;
        [DataMember(Name = "CustomCommands")]
        ImmutableArray<CustomCommand> _CustomCommands;
        [DataMember(Name = "DistanceDisplayUnits")]
        string _DistanceDisplayUnits;
        [DataMember(Name = "IlluminanceDisplayUnits")]
        string _IlluminanceDisplayUnits;
        [DataMember(Name = "ToolName")]
        string _ToolName;
        [DataMember(Name = "IconUrl")]
        string _IconUrl;
        [DataMember(Name = "LogoUrl")]
        string _LogoUrl;
        [DataMember(Name = "SenderFromEmail")]
        string _SenderFromEmail;
        [DataMember(Name = "SenderFromName")]
        string _SenderFromName;
        [DataMember(Name = "PrintPageSize")]
        string _PrintPageSize;
        /// <summary>
        /// Memoized by GetHashCode and not serialized; ShallowCopyWith clears it on every copy
        /// because the copy's fields are about to change.
        /// </summary>
        int? _hashCodeCache;

        /// <summary>
        /// Leaves every field at its default, including uninitialized immutable arrays; Validate
        /// later replaces a default CustomCommands with an empty array.
        /// </summary>
        public WebToolInput() { }

        /// <summary>
        /// Maps the legacy document into this model. Unit strings that ParseEnumOrDefault cannot
        /// parse fall back to feet and footcandles. Power density is taken as watts per square foot
        /// when distances are in feet, and as watts per square meter otherwise. ToolName, IconUrl,
        /// PrintPageSize and CustomCommands are not set here; Validate supplies values for all of
        /// them except IconUrl.
        /// </summary>
        public WebToolInput(PelbeZo_FlashTOOLS input, string baseUrl) {
            Zone z = input.FlashIndoor.Zone;
            const Units displayUnitsDefaultDistance = Units.Feet;
            const Units displayUnitsDefaultIlluminance = Units.Footcandles;
            const Units displayUnitsPowerDensity = Units.WattsPerSquareFoot;
            Units displayUnitsDistance = z.Units_Dimensions.ParseEnumOrDefault(displayUnitsDefaultDistance);
            Units displayUnitsIlluminance = z.Units_Illuminance.ParseEnumOrDefault(displayUnitsDefaultIlluminance);
            Units displayUnitsPowerDensityDistance = displayUnitsDistance == Units.Feet ? Units.WattsPerSquareFoot : Units.WattsPerSquareMeter;
            _CalculateFileName = input.IES_Files.CalculateFileName;
            // Each IES_File becomes a PhotometricFile. When it carries FileData the text is parsed
            // right away; otherwise only the name and URLs are stored, and Validate fetches the
            // data later.
            _Photometry = input.IES_Files.IES_File.Select(x => CreatePhotometricFile(x, baseUrl)).ToImmutableArray();
            _LightLossFactor = input.FlashIndoor.Zone.LightLossFactor.ToDouble();
            // Three per-axis vectors are built from the layout, spacing and wall-spacing fields,
            // with the _R field as the first component and the _C field as the second. Distances
            // use the same conversion as the room dimensions. An axis whose Constrained flag is
            // false gets 0.0: for example, Layout_R constrained with text 4 and Layout_C
            // unconstrained give (4, 0).
            RectangularLayoutInfo numberOfLuminaires = new RectangularLayoutInfo(
                new Vector2(
                    z.Layout_R.Constrained.ToBoolean() ? z.Layout_R.Text.ToDouble() : 0.0,
                    z.Layout_C.Constrained.ToBoolean() ? z.Layout_C.Text.ToDouble() : 0.0),
                new Vector2(
                    (z.Spacing_R.Constrained.ToBoolean() ? ValrefenUnitConversion.ConvertUnits(z.Spacing_R.Text.ToDouble(), displayUnitsDistance, displayUnitsDefaultDistance) : 0.0),
                    (z.Spacing_C.Constrained.ToBoolean() ? ValrefenUnitConversion.ConvertUnits(z.Spacing_C.Text.ToDouble(), displayUnitsDistance, displayUnitsDefaultDistance) : 0.0)),
                new Vector2(
                    (z.WallSpacing_R.Constrained.ToBoolean() ? ValrefenUnitConversion.ConvertUnits(z.WallSpacing_R.Text.ToDouble(), displayUnitsDistance, displayUnitsDefaultDistance) : 0.0),
                    (z.WallSpacing_C.Constrained.ToBoolean() ? ValrefenUnitConversion.ConvertUnits(z.WallSpacing_C.Text.ToDouble(), displayUnitsDistance, displayUnitsDefaultDistance) : 0.0)));
            // The two unit pairs let the chosen criterion convert the entered value, so that it
            // matches the Units the criterion stores it with.
            Criterion criterion = InitializeCriterion(
                z,
                displayUnitsDefaultIlluminance,
                displayUnitsIlluminance,
                displayUnitsPowerDensity,
                displayUnitsPowerDensityDistance);
            // Two leading arguments are null here; Validate later supplies the zone's source and
            // photometric data through WithSource and WithPhotometry. Room length, width and
            // height, workplane height, suspension length and ceiling-grid spacing all use the
            // same distance conversion. Reflectances and rotation are passed as read.
            _Zone = new ZonalCavityMethod(
                null,
                null,
                new Vector3(
                    z.RoomLength.ToDouble().ConvertUnits(displayUnitsDistance, displayUnitsDefaultDistance),
                    z.RoomWidth.ToDouble().ConvertUnits(displayUnitsDistance, displayUnitsDefaultDistance),
                    z.RoomHeight.ToDouble().ConvertUnits(displayUnitsDistance, displayUnitsDefaultDistance)),
                z.WorkplaneHeight.ToDouble().ConvertUnits(displayUnitsDistance, displayUnitsDefaultDistance),
                z.SuspensionLength.ToDouble().ConvertUnits(displayUnitsDistance, displayUnitsDefaultDistance),
                z.Reflectance_Ceiling.ToDouble(),
                z.Reflectance_Walls.ToDouble(),
                z.Reflectance_Floor.ToDouble(),
                new Vector2(
                    z.CeilingGridSpacing_R.ToDouble().ConvertUnits(displayUnitsDistance, displayUnitsDefaultDistance),
                    z.CeilingGridSpacing_C.ToDouble().ConvertUnits(displayUnitsDistance, displayUnitsDefaultDistance)),
                z.CeilingGrid_Apply.ToBoolean(),
                z.CeilingGrid_Center.ToBoolean(),
                z.Continuous_R.ToBoolean(),
                z.Continuous_C.ToBoolean(),
                z.Luminaire_Rotation.ToDouble(),
                criterion,
                numberOfLuminaires);
            _Colors = InitializeColors(input.FlashIndoor.Colors);
            // The raw unit strings are kept as entered, even when parsing them fell back to a
            // default above.
            _DistanceDisplayUnits = input.FlashIndoor.Zone.Units_Dimensions;
            _IlluminanceDisplayUnits = input.FlashIndoor.Zone.Units_Illuminance;
            // Only the logo URL is resolved against baseUrl here; the sender fields are copied
            // unchanged.
            _LogoUrl = BuildUrl(input.FlashIndoor.ToolSettings.LogoURL, baseUrl);
            _SenderFromEmail = input.FlashIndoor.ToolSettings.SenderFromEmail;
            _SenderFromName = input.FlashIndoor.ToolSettings.SenderFromName;
        }

        /// <summary>
        /// Builds the request body that asks for input by instance key. Any casing of XML yields
        /// one empty PelbeZo_FlashTOOLS element carrying an InstanceKey attribute. Any other mode
        /// yields a JSON object with a single instanceKey property. A null inputMode throws on
        /// ToUpper.
        /// </summary>
        public static string CreateInputRequestData(string inputMode, string instanceKey) {
            if (inputMode.ToUpper() == "XML") {
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.Indent = true;
                // With OmitXmlDeclaration set, the WriteStartDocument call emits no declaration,
                // so the result is only the indented element.
                settings.OmitXmlDeclaration = true;
                StringBuilder stringBuilder = new StringBuilder();
                using (var writer = XmlWriter.Create(stringBuilder, settings)) {
                    writer.WriteStartDocument();
                    writer.WriteStartElement("PelbeZo_FlashTOOLS");
                    writer.WriteAttributeString("InstanceKey", instanceKey);
                    writer.WriteEndElement();
                    writer.WriteEndDocument();
                    writer.Flush();
                }
                // The using block has already disposed the writer, so everything it wrote is in
                // the StringBuilder.
                return stringBuilder.ToString();
            }
            else {
                return Newtonsoft.Json.JsonConvert.SerializeObject(new { instanceKey = instanceKey });
            }
        }

        /// <summary>
        /// Passes no links. Whether fileData is present decides whether the new PhotometricFile is
        /// parsed now or left for Validate to fetch.
        /// </summary>
        private static PhotometricFile CreatePhotometricFile(IES_File file, string baseUrl) {
            string fileUrl = BuildFileUrl(file, baseUrl);
            string imageUrl = BuildImageUrl(file, baseUrl);
            return new PhotometricFile(
                fileName: file.FileName,
                fileUrl: fileUrl,
                imageUrl: imageUrl,
                links: null,
                fileData: file.FileData);
        }

        /// <summary>
        /// Tries three forms in order. First it tries FilePath joined with FileName, if that
        /// escapes to an absolute URI. Next it tries baseUrl, FilePath and FileName joined. Finally
        /// it returns FilePath alone, without the file name. An empty or null FilePath gives null.
        /// </summary>
        private static string BuildFileUrl(IES_File file, string baseUrl) {
            if (!file.FilePath.IsNullOrEmpty()) {
                // EscapeUriString percent-encodes characters such as spaces before the
                // absolute-URI check.
                string url = Uri.EscapeUriString(PathUtilities.UriCombine(file.FilePath, file.FileName));
                if (Uri.IsWellFormedUriString(url, UriKind.Absolute)) {
                    return url;
                }
                url = Uri.EscapeUriString(PathUtilities.UriCombine(baseUrl, file.FilePath, file.FileName));
                if (Uri.IsWellFormedUriString(url, UriKind.Absolute)) {
                    return url;
                }
                return file.FilePath;
            }
            return null;
        }

        /// <summary>
        /// An absolute ImageURL is kept as is. Otherwise baseUrl is prefixed by plain
        /// concatenation, with no separator added, if that yields an absolute URI; failing that,
        /// the relative value is returned unchanged. Empty or null gives null.
        /// </summary>
        private static string BuildImageUrl(IES_File file, string baseUrl) {
            if (!file.ImageURL.IsNullOrEmpty()) {
                if (Uri.IsWellFormedUriString(file.ImageURL, UriKind.Absolute)) {
                    return file.ImageURL;
                }
                else if (Uri.IsWellFormedUriString(baseUrl + file.ImageURL, UriKind.Absolute)) {
                    return baseUrl + file.ImageURL;
                }
                else {
                    return file.ImageURL;
                }
            }
            return null;
        }

        /// <summary>
        /// Resolves a possibly relative URL exactly as BuildImageUrl does; used here for the logo.
        /// </summary>
        private static string BuildUrl(string url, string baseUrl) {
            if (!url.IsNullOrEmpty()) {
                if (Uri.IsWellFormedUriString(url, UriKind.Absolute)) {
                    return url;
                }
                else if (Uri.IsWellFormedUriString(baseUrl + url, UriKind.Absolute)) {
                    return baseUrl + url;
                }
                return url;
            }
            return null;
        }

        /// <summary>
        /// Checks the desired values in a fixed priority: count, then illuminance, then power
        /// density, and the first one above zero wins. For example, count 0 and illuminance 30
        /// yield a minimum-inclusive average-illuminance criterion of 30, converted to footcandles,
        /// and any power density given is ignored. Power density becomes a maximum-inclusive bound
        /// in watts per square foot.
        /// </summary>
        private static Criterion InitializeCriterion(Zone z, Units illuminanceValueUnits, Units illuminanceDisplayUnits, Units powerDensityValueUnits, Units powerDensityDisplayUnits) {
            if (z.Desired_NumberOfLuminaires.ToDouble() > 0) {
                return new Criterion(z.Desired_NumberOfLuminaires.ToDouble(), CriterionMode.Target, StatisticType.Count, Metric.Quantity, Units.None, 0.0, VarianceMode.None);
            }
            else if (z.Desired_Illuminance.ToDouble() > 0) {
                return new Criterion(z.Desired_Illuminance.ToDouble().ConvertUnits(illuminanceDisplayUnits, illuminanceValueUnits), CriterionMode.MinimumInclusive, StatisticType.Average, Metric.Illuminance, Units.Footcandles, 0.0, VarianceMode.None);
            }
            else if (z.Desired_LightingPowerDensity.ToDouble() > 0) {
                return new Criterion(z.Desired_LightingPowerDensity.ToDouble().ConvertUnits(powerDensityDisplayUnits, powerDensityValueUnits), CriterionMode.MaximumInclusive, StatisticType.Count, Metric.LightingPowerDensity, Units.WattsPerSquareFoot, 0.0, VarianceMode.None);
            }
            else {
                // With no positive desired value, the criterion is a target count of 0.
                return new Criterion(0.0, CriterionMode.Target, StatisticType.Count, Metric.Quantity, Units.None, 0.0, VarianceMode.None);
            }
        }

        /// <summary>
        /// Flattens every color of every section into one dictionary. Each key is the section name
        /// plus the color type with underscores removed, so section Room and type _Foreground give
        /// RoomForeground, a key Validate looks up. Keys must therefore be unique across all
        /// sections.
        /// </summary>
        private static ImmutableDictionary<string, Color4> InitializeColors(Colors colors) {
            return colors.Section.SelectMany(s => s.Color.Select(c => new KeyValuePair<string, Color4>((s.Name + c.Type).Replace("_", ""), InitializeColor(c, colors.ColorMode))))
                .ToImmutableDictionary();
        }

        /// <summary>
        /// Scales the parsed components by mode. For 0-100 all four are divided by 100 and for
        /// 0-255 all four by 255, so 255, 128, 0, 255 becomes 1, about 0.502, 0, 1. Mixed divides
        /// by the color (255, 255, 255, 100). An unknown or null mode discards the parsed value and
        /// yields (0, 0, 0, 1).
        /// </summary>
        private static Color4 InitializeColor(Color color, string mode) {
            Color4 result = new Color4(color.Text);
            switch (mode) {
                case "RGBA_0-100":
                    result = result / 100.0;
                    break;
                case "RGBA_0-255":
                    result = result / 255.0;
                    break;
                case "RGBA_Mixed":
                    result = result / new Color4(255, 255, 255, 100);
                    break;
                default:
                    result = new Color4(0, 0, 0, 1);
                    break;
            }
            // RemoveAlpha is checked after scaling, so it also applies to the (0, 0, 0, 1)
            // fallback.
            if (color.RemoveAlpha.ToBoolean()) {
                result = result.RemoveTransmittance(new Color4(1, 1, 1, 1));
            }
            return result;
        }

        /// <summary>
        /// Core of every With method. MemberwiseClone copies field references, so arrays,
        /// dictionaries and the zone are shared rather than duplicated. The hash cache is then
        /// cleared and the action sets one field on the copy before it is returned. The original
        /// instance is never changed.
        /// </summary>
        private WebToolInput ShallowCopyWith(Action<WebToolInput> action) {
            var copy = MemberwiseClone() as WebToolInput;
            copy._hashCodeCache = null;
            action(copy);
            return copy;
        }

        /// <summary>
        /// Returns a completed copy and leaves this instance unchanged. The steps run in order
        /// because each one reads the result of the earlier ones. It throws when Photometry is
        /// empty, through First, and when the chosen file has parse errors.
        /// </summary>
        public WebToolInput Validate() {
            var result = this;
            // A CalculateFileName that matches no file falls back to the first file, and the name
            // is rewritten to match that file.
            var file = result.Photometry.FirstOrDefault(p => p.FileName == this.CalculateFileName);
            if (file is null) {
                result = result.WithCalculateFileName(result.Photometry.First().FileName);
                file = result.Photometry.First();
            }
            if (file.Source == null || file.Data == null) {
                // only minimal data was included in the request, and/or
                // this was initialized with only file name and urls. 
                string fileData = Web.Get(file.FileUrl, cache: true).GetResponseString();
                var newFile = new PhotometricFile(
                    fileName: file.FileName,
                    fileUrl: file.FileUrl,
                    imageUrl: file.ImageUrl,
                    links: file.Links,
                    fileData: fileData);
                // ImmutableArray.Replace swaps the first element equal to the old file under
                // PhotometricFile.Equals. The old file was taken from this array, so a match
                // exists.
                result = result.WithPhotometry(result.Photometry.Replace(file, newFile));
                file = newFile;
            }
            // Stops here with every parse error in the message, so a file that failed to parse
            // never reaches the zone.
            file.ThrowParseError();
            var zone = result.Zone
                .WithSource(file.Source)
                .WithPhotometry(file.Data);
            result = result.WithZone(zone);
            // A default ImmutableArray, as left by the parameterless or legacy constructor, throws
            // when enumerated, so it is replaced by an empty one.
            if (result.CustomCommands.IsDefault) {
                result = result.WithCustomCommands(ImmutableArray<CustomCommand>.Empty);
            }
            // These defaults read the original instance's properties. That gives the same values,
            // because no earlier step changes these fields.
            result = result.WithToolName(ToolName ?? "Demo Zonal");
            result = result.WithSenderFromEmail(SenderFromEmail ?? "layouts@mailer.example");
            result = result.WithSenderFromName(SenderFromName ?? "Demo Layouts");
            result = result.WithPrintPageSize(PrintPageSize ?? "Letter");
            // A light loss factor of zero or below becomes 1: 0 or -0.2 gives 1, while 0.8 is
            // kept.
            result = result.WithLightLossFactor(this.LightLossFactor <= 0 ? 1 : this.LightLossFactor);
            // RoomForeground and RoomBackground are copied to the DrawingForeground and
            // DrawingBackground keys, overwriting any value already there. A null lookup result
            // skips the copy.
            Color4 roomDrawingFGC = result.Colors.GetValueOrDefaultValrefen("RoomForeground");
            if (roomDrawingFGC != null) {
                result = result.WithColors(result.Colors.SetItem("DrawingForeground", roomDrawingFGC));
            }
            Color4 roomDrawingBGC = result.Colors.GetValueOrDefaultValrefen("RoomBackground");
            if (roomDrawingBGC != null) {
                result = result.WithColors(result.Colors.SetItem("DrawingBackground", roomDrawingBGC));
            }
            return result;
        }

        public string CalculateFileName => _CalculateFileName;

        /// <summary>
        /// Each With method returns a copy, made through ShallowCopyWith, that differs in one field
        /// only; a chain of calls makes one copy per call.
        /// </summary>
        public WebToolInput WithCalculateFileName(string value) => ShallowCopyWith(copy => copy._CalculateFileName = value);

        public ImmutableArray<PhotometricFile> Photometry => _Photometry;

        public WebToolInput WithPhotometry(ImmutableArray<PhotometricFile> value) => ShallowCopyWith(copy => copy._Photometry = value);

        public double LightLossFactor => _LightLossFactor;

        public WebToolInput WithLightLossFactor(double value) => ShallowCopyWith(copy => copy._LightLossFactor = value);

        public ZonalCavityMethod Zone => _Zone;

        public WebToolInput WithZone(ZonalCavityMethod value) => ShallowCopyWith(copy => copy._Zone = value);

        public ImmutableDictionary<string, Color4> Colors => _Colors;

        public WebToolInput WithColors(ImmutableDictionary<string, Color4> value) => ShallowCopyWith(copy => copy._Colors = value);

        public ImmutableArray<CustomCommand> CustomCommands => _CustomCommands;

        public WebToolInput WithCustomCommands(ImmutableArray<CustomCommand> value) => ShallowCopyWith(copy => copy._CustomCommands = value);

        public string DistanceDisplayUnits => _DistanceDisplayUnits;

        public WebToolInput WithDistanceDisplayUnits(string value) => ShallowCopyWith(copy => copy._DistanceDisplayUnits = value);

        public string IlluminanceDisplayUnits => _IlluminanceDisplayUnits;

        public WebToolInput WithIlluminanceDisplayUnits(string value) => ShallowCopyWith(copy => copy._IlluminanceDisplayUnits = value);

        public string ToolName => _ToolName;

        public WebToolInput WithToolName(string value) => ShallowCopyWith(copy => copy._ToolName = value);

        public string IconUrl => _IconUrl;

        public WebToolInput WithIconUrl(string value) => ShallowCopyWith(copy => copy._IconUrl = value);

        public string LogoUrl => _LogoUrl;

        public WebToolInput WithLogoUrl(string value) => ShallowCopyWith(copy => copy._LogoUrl = value);

        public string SenderFromEmail => _SenderFromEmail;

        public WebToolInput WithSenderFromEmail(string value) => ShallowCopyWith(copy => copy._SenderFromEmail = value);

        public string SenderFromName => _SenderFromName;

        public WebToolInput WithSenderFromName(string value) => ShallowCopyWith(copy => copy._SenderFromName = value);

        public string PrintPageSize => _PrintPageSize;

        public WebToolInput WithPrintPageSize(string value) => ShallowCopyWith(copy => copy._PrintPageSize = value);

        /// <summary>
        /// After the reference and null shortcuts, compares every field, Photometry included,
        /// through MemberwiseSingleObjectComparer.
        /// </summary>
        public bool Equals(WebToolInput other) {
            if (ReferenceEquals(this, other)) {
                return true;
            }
            if (other is null) {
                return false;
            }
            var comparer = new MemberwiseSingleObjectComparer();
            return comparer.Equals(_CalculateFileName, other._CalculateFileName)
                && comparer.Equals(_Photometry, other._Photometry)
                && comparer.Equals(_LightLossFactor, other._LightLossFactor)
                && comparer.Equals(_Zone, other._Zone)
                && comparer.Equals(_Colors, other._Colors)
                && comparer.Equals(_CustomCommands, other._CustomCommands)
                && comparer.Equals(_DistanceDisplayUnits, other._DistanceDisplayUnits)
                && comparer.Equals(_IlluminanceDisplayUnits, other._IlluminanceDisplayUnits)
                && comparer.Equals(_ToolName, other._ToolName)
                && comparer.Equals(_IconUrl, other._IconUrl)
                && comparer.Equals(_LogoUrl, other._LogoUrl)
                && comparer.Equals(_SenderFromEmail, other._SenderFromEmail)
                && comparer.Equals(_SenderFromName, other._SenderFromName)
                && comparer.Equals(_PrintPageSize, other._PrintPageSize);
        }

        /// <summary>
        /// A null or a non-WebToolInput object becomes null through the as cast and compares
        /// unequal.
        /// </summary>
        public override bool Equals(object obj) => Equals(obj as WebToolInput);

        /// <summary>
        /// Combines the hash of each field except _Photometry and caches the result. Leaving
        /// _Photometry out still gives equal instances equal hashes. The cache stays valid because
        /// fields change only on fresh copies, whose cache ShallowCopyWith clears.
        /// </summary>
        public override int GetHashCode() {
            if (_hashCodeCache.HasValue) {
                return _hashCodeCache.Value;
            }
            int hashCode = HashCodeCreator.Create(new int[] {
                _CalculateFileName?.GetHashCode() ?? 0,
                _LightLossFactor.GetHashCode(),
                _Zone?.GetHashCode() ?? 0,
                _Colors.GetHashCode(),
                _CustomCommands.GetHashCode(),
                _DistanceDisplayUnits?.GetHashCode() ?? 0,
                _IlluminanceDisplayUnits?.GetHashCode() ?? 0,
                _ToolName?.GetHashCode() ?? 0,
                _IconUrl?.GetHashCode() ?? 0,
                _LogoUrl?.GetHashCode() ?? 0,
                _SenderFromEmail?.GetHashCode() ?? 0,
                _SenderFromName?.GetHashCode() ?? 0,
                _PrintPageSize?.GetHashCode() ?? 0 });
            _hashCodeCache = hashCode;
            return hashCode;
        }
    }

    /// <summary>
    /// Immutable description of one photometric file: its name and URLs, the parsed
    /// SourceDefinition when parsing succeeded, and any parse error messages. Its Data is derived
    /// from Source on demand.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class PhotometricFile : IEquatable<PhotometricFile> {

        [DataMember(Name = "FileName")]
        string _FileName;
        [DataMember(Name = "FileUrl")]
        string _FileUrl;
        [DataMember(Name = "ImageUrl")]
        string _ImageUrl;
        [DataMember(Name = "Links")]
        ImmutableArray<CustomCommand> _Links;

        [DataMember(Name = "Source")]
        SourceDefinition _Source;
        // MUST NOT be [DataMember];
        ZonalCavityMethod.PhotometricData _Data;

        [DataMember(Name = "Errors")]
        ImmutableArray<string> _Errors;
        int? _hashCodeCache;

        /// <summary>
        /// Chains to the three-argument constructor, so Initialize runs with null links, source and
        /// errors.
        /// </summary>
        public PhotometricFile() : this(null, null, null) { }

        public PhotometricFile(string fileName, string fileUrl, string imageUrl) {
            Initialize(fileName, fileUrl, imageUrl, null, null, null);
        }
        /// <summary>
        /// Parses fileData at once when it is present. Photometry.PhotometricFile is the parser
        /// type of the same name from Valrefen.Core.Photometry, qualified because this class hides
        /// that name. A failed parse keeps Source null and records the errors for ThrowParseError.
        /// Empty or null fileData leaves both unset, for Validate to download.
        /// </summary>
        public PhotometricFile(string fileName, string fileUrl, string imageUrl, IEnumerable<CustomCommand> links, string fileData) {
            if (fileData.IsNullOrEmpty()) {
                Initialize(fileName, fileUrl, imageUrl, links, null, null);
            }
            else {
                var data = Photometry.PhotometricFile.Parse(fileName, fileData);
                SourceDefinition source = data.HasParseErrors ? null : new SourceDefinition(data.Data);
                var errors = data.ParseErrors;
                Initialize(fileName, fileUrl, imageUrl, links, source, errors);
            }
        }

        public PhotometricFile(string fileName, string fileUrl, string imageUrl, SourceDefinition source) {
            Initialize(fileName, fileUrl, imageUrl, null, source, null);
        }

        /// <summary>
        /// Shared by all constructors. Links and errors go through EmptyIfNullValrefen before
        /// ToImmutableArray. _Data is not set here, because the Data property derives it from
        /// Source.
        /// </summary>
        void Initialize(string fileName, string fileUrl, string imageUrl, IEnumerable<CustomCommand> links, SourceDefinition source, IEnumerable<string> errors) {
            _FileName = fileName;
            _FileUrl = fileUrl;
            _ImageUrl = imageUrl;
            _Links = links.EmptyIfNullValrefen().ToImmutableArray();
            _Source = source;
            _Errors = errors.EmptyIfNullValrefen().ToImmutableArray();
        }

        public string FileName => _FileName;

        public string FileUrl => _FileUrl;

        public string ImageUrl => _ImageUrl;

        public ImmutableArray<CustomCommand> Links => _Links;

        public SourceDefinition Source => _Source;

        /// <summary>
        /// Built from Source on first read and then stored in _Data; it stays null while Source is
        /// null. Because the DataMember sits on the getter, serializing an instance reads it and so
        /// computes it.
        /// </summary>
        [DataMember(Name = "Data")]
        public ZonalCavityMethod.PhotometricData Data => _Data ?? (_Data = Source == null ? null : new ZonalCavityMethod.PhotometricData(Source));

        public ImmutableArray<string> Errors => _Errors;

        /// <summary>
        /// Throws only when Errors is non-empty. Each Prepend puts its line at the front, so the
        /// message reads: Could not parse photometric file., then FileName, then FileUrl, then each
        /// parse error, joined with Environment.NewLine.
        /// </summary>
        public void ThrowParseError() {
            if (Errors.Length > 0) {
                var seqNext = Errors
                    .Prepend("FileUrl:  " + FileUrl)
                    .Prepend("FileName:  " + FileName)
                    .Prepend("Could not parse photometric file.");
                throw new InvalidOperationException(string.Join(Environment.NewLine, seqNext));
            }
        }

        /// <summary>
        /// Compares each field memberwise, reading _Data directly rather than through the Data
        /// property.
        /// </summary>
        public bool Equals(PhotometricFile other) {
            if (ReferenceEquals(this, other)) {
                return true;
            }
            if (other is null) {
                return false;
            }
            var comparer = new MemberwiseSingleObjectComparer();
            return comparer.Equals(_FileName, other._FileName)
                && comparer.Equals(_FileUrl, other._FileUrl)
                && comparer.Equals(_ImageUrl, other._ImageUrl)
                && comparer.Equals(_Links, other._Links)
                && comparer.Equals(_Source, other._Source)
                && comparer.Equals(_Data, other._Data)
                && comparer.Equals(_Errors, other._Errors);
        }

        public override bool Equals(object obj) => Equals(obj as PhotometricFile);

        /// <summary>
        /// Hashes the names, URLs, Source and the _Data field, but not Links or Errors, and caches
        /// the result for the life of the instance.
        /// </summary>
        public override int GetHashCode() {
            if (_hashCodeCache.HasValue) {
                return _hashCodeCache.Value;
            }
            int hashCode = HashCodeCreator.Create(new int[] {
                _FileName?.GetHashCode() ?? 0,
                _FileUrl?.GetHashCode() ?? 0,
                _ImageUrl?.GetHashCode() ?? 0,
                _Source?.GetHashCode() ?? 0,
                _Data?.GetHashCode() ?? 0 });
            _hashCodeCache = hashCode;
            return hashCode;
        }
    }

    /// <summary>
    /// Immutable record of seven strings, used both for a tool's custom commands and for a
    /// photometric file's links. Equality and hashing cover all seven.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class CustomCommand : IEquatable<CustomCommand> {
        [DataMember(Name = "Name")]
        string _Name;
        [DataMember(Name = "Url")]
        string _Url;
        [DataMember(Name = "Window")]
        string _Window;
        [DataMember(Name = "Output")]
        string _Output;
        [DataMember(Name = "Icon")]
        string _Icon;
        [DataMember(Name = "Text")]
        string _Text;
        [DataMember(Name = "Tooltip")]
        string _Tooltip;
        int? _hashCodeCache;

        /// <summary>
        /// Stores the arguments as given. Any of them may be null, which Equals and GetHashCode
        /// both handle.
        /// </summary>
        public CustomCommand(string name, string url, string window, string output, string icon, string text, string tooltip) {
            _Name = name;
            _Url = url;
            _Window = window;
            _Output = output;
            _Icon = icon;
            _Text = text;
            _Tooltip = tooltip;
        }

        public string Name => _Name;

        public string Url => _Url;

        public string Window => _Window;

        public string Output => _Output;

        public string Icon => _Icon;

        public string Text => _Text;

        public string Tooltip => _Tooltip;

        public bool Equals(CustomCommand other) {
            if (ReferenceEquals(this, other)) {
                return true;
            }
            if (other is null) {
                return false;
            }
            var comparer = new MemberwiseSingleObjectComparer();
            return comparer.Equals(_Name, other._Name)
                && comparer.Equals(_Url, other._Url)
                && comparer.Equals(_Window, other._Window)
                && comparer.Equals(_Output, other._Output)
                && comparer.Equals(_Icon, other._Icon)
                && comparer.Equals(_Text, other._Text)
                && comparer.Equals(_Tooltip, other._Tooltip);
        }

        public override bool Equals(object obj) => Equals(obj as CustomCommand);

        /// <summary>
        /// Cached after the first computation; the cache stays valid because no field changes after
        /// construction.
        /// </summary>
        public override int GetHashCode() {
            if (_hashCodeCache.HasValue) {
                return _hashCodeCache.Value;
            }
            int hashCode = HashCodeCreator.Create(new int[] {
                _Name?.GetHashCode() ?? 0,
                _Url?.GetHashCode() ?? 0,
                _Window?.GetHashCode() ?? 0,
                _Output?.GetHashCode() ?? 0,
                _Icon?.GetHashCode() ?? 0,
                _Text?.GetHashCode() ?? 0,
                _Tooltip?.GetHashCode() ?? 0 });
            _hashCodeCache = hashCode;
            return hashCode;
        }
    }
}
