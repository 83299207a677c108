using Valrefen.Core.Photometry;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.AreaEstimator.Input;

/// <summary>
/// Immutable, data-contract input for the web tool. Every With method returns a modified shallow
/// copy and leaves the original untouched, so one instance can be shared while Validate or callers
/// derive variants from it.
/// </summary>
[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class WebToolInput : IEquatable<WebToolInput>
{
    [DataMember(Name = "CalculateFileName")]
    private string _CalculateFileName = null!;

    /// <summary>
    /// Being a struct, this array is default (not empty) until it is assigned, so code that
    /// enumerates it on a bare instance fails rather than seeing zero files.
    /// </summary>
    [DataMember(Name = "Photometry")]
    private ImmutableArray<PhotometricFile> _Photometry;

    /// <summary>
    /// Validate replaces zero or negative values with 1. For example, 0.85 is kept, while 0 and
    /// -0.2 both become 1.
    /// </summary>
    [DataMember(Name = "LightLossFactor")]
    private double _LightLossFactor;

    [DataMember(Name = "Layout")]
    private Layout _Layout = null!;

    [DataMember(Name = "Display")]
    private Display _Display = null!;

    [DataMember(Name = "Colors")]
    private ImmutableDictionary<string, Color4> _Colors = null!;

    /// <summary>
    /// Stays default when the field is absent from the incoming data; Validate turns that into an
    /// empty array.
    /// </summary>
    [DataMember(Name = "CustomCommands")]
    private ImmutableArray<CustomCommand> _CustomCommands;

    [DataMember(Name = "DistanceDisplayUnits")]
    private string _DistanceDisplayUnits = null!;

    [DataMember(Name = "IlluminanceDisplayUnits")]
    private string _IlluminanceDisplayUnits = null!;

    [DataMember(Name = "ToolName")]
    private string _ToolName = null!;

    [DataMember(Name = "IconUrl")]
    private string _IconUrl = null!;

    [DataMember(Name = "LogoUrl")]
    private string _LogoUrl = null!;

    [DataMember(Name = "SenderFromEmail")]
    private string _SenderFromEmail = null!;

    [DataMember(Name = "SenderFromName")]
    private string _SenderFromName = null!;

    [DataMember(Name = "PrintPageSize")]
    private string _PrintPageSize = null!;

    /// <summary>
    /// Leaves every field unset: strings are null and the two immutable arrays are default. Callers
    /// are expected to fill the instance by deserialization or With calls and then run Validate.
    /// </summary>
    public WebToolInput() {}

    /// <summary>
    /// Builds the request body for fetching input. The mode is compared case-insensitively, so
    /// "json" and "Json" both work, and instanceKey "abc" serializes to {"instanceKey":"abc"}. A
    /// null inputMode throws on the ToUpper call.
    /// </summary>
    public static string CreateInputRequestData(string inputMode, string instanceKey)
    {
        if (inputMode.ToUpper() == "JSON")
            return JsonConvert.SerializeObject(new
                    {
                        instanceKey,
                    });

        // Any mode other than JSON is rejected here, with the mode text included in the message.
        throw new InvalidOperationException($@"{inputMode} is an invalid input mode.");
    }

    /// <summary>
    /// Gives every With method one copy-then-mutate path. The mutation runs on the fresh clone
    /// only, so reference-type fields such as arrays and dictionaries end up shared between the
    /// original and the copy.
    /// </summary>
    private WebToolInput ShallowCopyWith(Action<WebToolInput> action)
    {
        var copy = (WebToolInput)MemberwiseClone();
        // MemberwiseClone also copies the cached hash. It is cleared because the action below may
        // change a hashed field, and a stale cache would break hashing-based lookups.
        copy._hashCodeCache = null;
        action(copy);
        return copy;
    }

    /// <summary>
    /// Returns a normalized copy and leaves this instance unchanged. It picks the photometric file
    /// to calculate with, downloads and parses that file if needed, throws on parse errors, and
    /// fills defaults for commands, tool name, sender, page size and light loss factor.
    /// </summary>
    public WebToolInput Validate()
    {
        var copy = this;

        // The match is by exact FileName against CalculateFileName. For example, with files A and
        // B and CalculateFileName "B", B is chosen.
        var photometricFile = copy.Photometry.FirstOrDefault(p => p.FileName == CalculateFileName);
        
        if (photometricFile == null)
        {
            // When nothing matches, or CalculateFileName is null, the first file is chosen and its
            // name is written back, so later readers of CalculateFileName see the file actually
            // used. An empty Photometry array makes First throw here.
            copy = copy.WithCalculateFileName(copy.Photometry.First().FileName);
            photometricFile = copy.Photometry.First();
        }

        // A file without a parsed source (or derived data) is fetched from FileUrl and rebuilt
        // through the parsing constructor, which fills Source and Errors.
        if (photometricFile.Source == null || photometricFile.Data == null)
        {
            var photoMetricText = Web.Get(photometricFile.FileUrl, true).GetResponseString();

            var photometricFileFixed = new PhotometricFile(photometricFile.FileName,
                                                           photometricFile.FileUrl,
                                                           photometricFile.ImageUrl,
                                                           photometricFile.Links,
                                                           photoMetricText);

            // Replace swaps the old file by equality for the rebuilt one, keeping its position in
            // the array. The local variable is then pointed at the new file so the error check
            // sees the fresh parse result.
            copy = copy.WithPhotometry(copy.Photometry.Replace(photometricFile, photometricFileFixed));
            photometricFile = photometricFileFixed;
        }
        
        // Stops validation with a combined message if the chosen file had parse errors. A freshly
        // downloaded file that failed to parse has a null Source, so it always fails here when it
        // has recorded errors.
        photometricFile.ThrowParseError();

        // Normalizes a default array to empty so later enumeration of CustomCommands does not
        // throw.
        if (copy.CustomCommands.IsDefault)
            copy = copy.WithCustomCommands(ImmutableArray<CustomCommand>.Empty);

        // set defaults if null
        copy = copy.WithToolName(ToolName ?? "Elrevia Area");
        // Each default applies only when the value on this instance is null. An empty string is
        // kept as given.
        copy = copy.WithSenderFromEmail(SenderFromEmail ?? "layouts@elrevia.example");
        copy = copy.WithSenderFromName(SenderFromName ?? "Elrevia Layouts");
        copy = copy.WithPrintPageSize(PrintPageSize ?? "Letter");

        // Comparison with 0 leaves NaN unchanged, because NaN <= 0 is false.
        copy = copy.WithLightLossFactor(LightLossFactor <= 0 ? 1 : LightLossFactor);

        return copy;
    }

    public string CalculateFileName => _CalculateFileName;
    public WebToolInput WithCalculateFileName(string value)
    {
        return ShallowCopyWith(copy => copy._CalculateFileName = value);
    }

    public ImmutableArray<PhotometricFile> Photometry => _Photometry;
    public WebToolInput WithPhotometry(ImmutableArray<PhotometricFile> value)
    {
        return ShallowCopyWith(copy => copy._Photometry = value);
    }

    public double LightLossFactor => _LightLossFactor;
    public WebToolInput WithLightLossFactor(double value)
    {
        return ShallowCopyWith(copy => copy._LightLossFactor = value);
    }

    public Layout Layout => _Layout;
    public WebToolInput WithLayout(Layout value)
    {
        return ShallowCopyWith(copy => copy._Layout = value);
    }

    public Display Display => _Display;
    public WebToolInput WithDisplay(Display value)
    {
        return ShallowCopyWith(copy => copy._Display = value);
    }

    public ImmutableDictionary<string, Color4> Colors => _Colors;
    public WebToolInput WithColors(ImmutableDictionary<string, Color4> value)
    {
        return ShallowCopyWith(copy => copy._Colors = value);
    }

    public ImmutableArray<CustomCommand> CustomCommands => _CustomCommands;
    public WebToolInput WithCustomCommands(ImmutableArray<CustomCommand> value)
    {
        return ShallowCopyWith(copy => copy._CustomCommands = value);
    }

    public string DistanceDisplayUnits => _DistanceDisplayUnits;
    public WebToolInput WithDistanceDisplayUnits(string value)
    {
        return ShallowCopyWith(copy => copy._DistanceDisplayUnits = value);
    }

    public string IlluminanceDisplayUnits => _IlluminanceDisplayUnits;
    public WebToolInput WithIlluminanceDisplayUnits(string value)
    {
        return ShallowCopyWith(copy => copy._IlluminanceDisplayUnits = value);
    }

    public string ToolName => _ToolName;
    public WebToolInput WithToolName(string value)
    {
        return ShallowCopyWith(copy => copy._ToolName = value);
    }

    public string IconUrl => _IconUrl;
    public WebToolInput WithIconUrl(string value)
    {
        return ShallowCopyWith(copy => copy._IconUrl = value);
    }

    public string LogoUrl => _LogoUrl;
    public WebToolInput WithLogoUrl(string value)
    {
        return ShallowCopyWith(copy => copy._LogoUrl = value);
    }

    public string SenderFromEmail => _SenderFromEmail;
    public WebToolInput WithSenderFromEmail(string value)
    {
        return ShallowCopyWith(copy => copy._SenderFromEmail = value);
    }

    public string SenderFromName => _SenderFromName;
    public WebToolInput WithSenderFromName(string value)
    {
        return ShallowCopyWith(copy => copy._SenderFromName = value);
    }

    public string PrintPageSize => _PrintPageSize;
    public WebToolInput WithPrintPageSize(string value)
    {
        return ShallowCopyWith(copy => copy._PrintPageSize = value);
    }

    /// <summary>
    /// Equality covers all fields, including Photometry, and compares them through
    /// MemberwiseSingleObjectComparer rather than plain reference equality.
    /// </summary>
    public bool Equals(WebToolInput? other)
    {
        if (ReferenceEquals(this, other))
            return true;
        if (other is null)
            return false;
        var c = new MemberwiseSingleObjectComparer();
        return c.Equals(_CalculateFileName, other._CalculateFileName) &&
               c.Equals(_Photometry, other._Photometry) &&
               c.Equals(_LightLossFactor, other._LightLossFactor) &&
               c.Equals(_Layout, other._Layout) &&
               c.Equals(_Display, other._Display) &&
               c.Equals(_Colors, other._Colors) &&
               c.Equals(_CustomCommands, other._CustomCommands) &&
               c.Equals(_DistanceDisplayUnits, other._DistanceDisplayUnits) &&
               c.Equals(_IlluminanceDisplayUnits, other._IlluminanceDisplayUnits) &&
               c.Equals(_ToolName, other._ToolName) &&
               c.Equals(_IconUrl, other._IconUrl) &&
               c.Equals(_LogoUrl, other._LogoUrl) &&
               c.Equals(_SenderFromEmail, other._SenderFromEmail) &&
               c.Equals(_SenderFromName, other._SenderFromName) &&
               c.Equals(_PrintPageSize, other._PrintPageSize);
    }

    public override bool Equals(object? obj)
    {
        return Equals(obj as WebToolInput);
    }

    /// <summary>
    /// The hash is cached after the first computation. This is valid only because fields change
    /// solely through ShallowCopyWith, which resets the cache on the copy.
    /// </summary>
    private int? _hashCodeCache;
    public override int GetHashCode()
    {
        if (_hashCodeCache is not null)
            return _hashCodeCache.Value;
        // Photometry is left out of the hash. Instances that differ only in their photometric
        // files hash alike, which is still consistent with Equals. Null reference fields
        // contribute 0.
        var result = HashCodeCreator.Create(_CalculateFileName?.GetHashCode() ?? 0,
                                            _LightLossFactor.GetHashCode(),
                                            _Layout?.GetHashCode() ?? 0,
                                            _Display?.GetHashCode() ?? 0,
                                            _Colors?.GetHashCode() ?? 0,
                                            _CustomCommands.GetHashCode(),
                                            _DistanceDisplayUnits?.GetHashCode() ?? 0,
                                            _IlluminanceDisplayUnits?.GetHashCode() ?? 0,
                                            _ToolName?.GetHashCode() ?? 0,
                                            _IconUrl?.GetHashCode() ?? 0,
                                            _LogoUrl?.GetHashCode() ?? 0,
                                            _SenderFromEmail?.GetHashCode() ?? 0,
                                            _SenderFromName?.GetHashCode() ?? 0,
                                            _PrintPageSize?.GetHashCode() ?? 0);
        _hashCodeCache = result;
        return result;
    }
}

/// <summary>
/// A photometric file entry: names and URLs, link commands, the parsed source definition and any
/// parse errors. Data is derived lazily from Source.
/// </summary>
[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class PhotometricFile : IEquatable<PhotometricFile>
{
    [DataMember(Name = "FileName")]
    private string _FileName = null!;

    [DataMember(Name = "FileUrl")]
    private string _FileUrl = null!;

    [DataMember(Name = "ImageUrl")]
    private string _ImageUrl = null!;

    [DataMember(Name = "Links")]
    private ImmutableArray<CustomCommand> _Links;

    [DataMember(Name = "Source")]
    private SourceDefinition _Source = null!;

    /// <summary>
    /// Not a data member itself. The Data property below is serialized instead and fills this cache
    /// on first read.
    /// </summary>
    private PhotometricData _Data = null!;

    [DataMember(Name = "Errors")]
    private ImmutableArray<string> _Errors;

    /// <summary>
    /// Passes nulls through to Initialize, which turns the null links and errors into empty arrays.
    /// </summary>
    public PhotometricFile()
        : this(null!, null!, null!)
    {
    }

    public PhotometricFile(string fileName, string fileUrl, string imageUrl)
    {
        Initialize(fileName, fileUrl, imageUrl, null!, null!, null!);
    }

    /// <summary>
    /// When fileData is null or empty, the file keeps a null Source and no errors. Otherwise the
    /// text is parsed: on success Source is built from the parsed data, and on failure Source stays
    /// null and the parse errors are stored for ThrowParseError.
    /// </summary>
    public PhotometricFile(string fileName,
                           string fileUrl,
                           string imageUrl,
                           IEnumerable<CustomCommand> links,
                           string? fileData)
    {
        if (fileData.IsNullOrEmpty())
        {
            Initialize(fileName, fileUrl, imageUrl, links, null!, null!);
            return;
        }
        // The qualified name selects the parser type from the Valrefen.Core.Photometry namespace
        // instead of this class of the same name.
        var photometricFile = Photometry.PhotometricFile.Parse(fileName, fileData!);
        var source = photometricFile.HasParseErrors
                         ? null
                         : new SourceDefinition(photometricFile.Data);
        var errors = photometricFile.ParseErrors;
        Initialize(fileName, fileUrl, imageUrl, links, source!, errors);
    }

    public PhotometricFile(string fileName, string fileUrl, string imageUrl, SourceDefinition source)
    {
        Initialize(fileName, fileUrl, imageUrl, null!, source, null!);
    }

    /// <summary>
    /// Shared by all constructors. Links and Errors always come out as real arrays, empty when null
    /// was passed, so Length and enumeration are safe on them.
    /// </summary>
    private void Initialize(string fileName,
                            string fileUrl,
                            string imageUrl,
                            IEnumerable<CustomCommand> links,
                            SourceDefinition source,
                            IEnumerable<string> errors)
    {
        _FileName = fileName;
        _FileUrl  = fileUrl;
        _ImageUrl = imageUrl;
        _Links    = links.EmptyIfNullValrefen().ToImmutableArray();
        _Source   = source!;
        _Errors   = errors.EmptyIfNullValrefen().ToImmutableArray();
    }

    public string FileName => _FileName;

    public string FileUrl => _FileUrl;

    public string ImageUrl => _ImageUrl;

    public ImmutableArray<CustomCommand> Links => _Links;

    public SourceDefinition Source => _Source;

    /// <summary>
    /// Computed on first access from Source and stored in _Data, so reading Data changes the
    /// object's internal state. A null Source gives null, and that null is not cached, so it is
    /// recomputed on each read.
    /// </summary>
    [DataMember(Name = "Data")]
    public PhotometricData? Data => _Data ??= Source == null ? null : new PhotometricData(Source);

    public ImmutableArray<string> Errors => _Errors;

    /// <summary>
    /// Does nothing when Errors is empty. Otherwise it throws one exception whose lines are the
    /// fixed heading, the file name, the URL, and then each parse error in order.
    /// </summary>
    public void ThrowParseError()
    {
        if (Errors.Length > 0)
        {
            var error = "Could not parse photometric file.";
            var fileName = "FileName:  " + FileName;
            var fileUrl = "FileUrl:  " + FileUrl;
            // Each Prepend puts its item in front, so applying them in reverse order yields
            // heading, FileName line, FileUrl line, and then the errors.
            var allErrors = Errors.Prepend(fileUrl).Prepend(fileName).Prepend(error);
            throw new InvalidOperationException(string.Join(Environment.NewLine, allErrors));
        }
    }

    /// <summary>
    /// Compares _Data through the field, not the property, so the result can depend on whether Data
    /// has already been read on either instance.
    /// </summary>
    public bool Equals(PhotometricFile? other)
    {
        if (ReferenceEquals(this, other))
            return true;
        if (other is null)
            return false;
        var c = new MemberwiseSingleObjectComparer();
        return c.Equals(_FileName, other._FileName) &&
               c.Equals(_FileUrl, other._FileUrl) &&
               c.Equals(_ImageUrl, other._ImageUrl) &&
               c.Equals(_Links, other._Links) &&
               c.Equals(_Source, other._Source) &&
               c.Equals(_Data, other._Data) &&
               c.Equals(_Errors, other._Errors);
    }

    public override bool Equals(object? obj)
    {
        return Equals(obj as PhotometricFile);
    }

    private int? _hashCodeCache;
    public override int GetHashCode()
    {
        if (_hashCodeCache is not null)
            return _hashCodeCache.Value;
        // Links and Errors are not part of the hash. The _Data term depends on whether Data was
        // read before the first hash call, and the result is then cached.
        var result = HashCodeCreator.Create(_FileName?.GetHashCode() ?? 0,
                                            _FileUrl?.GetHashCode() ?? 0,
                                            _ImageUrl?.GetHashCode() ?? 0,
                                            _Source?.GetHashCode() ?? 0,
                                            _Data?.GetHashCode() ?? 0);
        _hashCodeCache = result;
        return result;
    }
}

/// <summary>
/// Read-only view over a source definition exposing its description, lumens and shape for
/// serialization. Each value is recomputed from Source on every access.
/// </summary>
[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class PhotometricData : IEquatable<PhotometricData>
{
    /// <summary>
    /// Equality and hashing rest on this single field, so two views over equal sources compare
    /// equal.
    /// </summary>
    private readonly SourceDefinition Source = null!;

    public PhotometricData(SourceDefinition source)
    {
        Source = source;
    }

    /// <summary>
    /// Built from three bracketed keywords of the modified photometry. A null result becomes an
    /// empty string, so Description is never null.
    /// </summary>
    [DataMember(Name = "Description")]
    public string Description => Source.ModifiedPhotometry.DescriptionCustom(new[] { "[MANUFAC]", "[LUMCAT]", "[LUMINAIRE]" }, false) ?? string.Empty;

    [DataMember(Name = "LuminaireLumens")]
    public double LuminaireLumens => Source.ModifiedPhotometry.LuminaireLumens;

    [DataMember(Name = "LuminousShapeType")]
    public LuminousShape LuminousShapeType => Source.ModifiedPhotometry.LuminousShapeType;

    public bool Equals(PhotometricData? other)
    {
        if (ReferenceEquals(this, other))
            return true;
        if (other is null)
            return false;
        var c = new MemberwiseSingleObjectComparer();
        return c.Equals(Source, other.Source);
    }

    public override bool Equals(object? obj)
    {
        return Equals(obj as PhotometricData);
    }

    private int? _hashCodeCache;
    public override int GetHashCode()
    {
        if (_hashCodeCache is not null)
            return _hashCodeCache.Value;
        var result = HashCodeCreator.Create(Source?.GetHashCode() ?? 0);
        _hashCodeCache = result;
        return result;
    }
}

/// <summary>
/// Immutable link or command entry whose fields are set only by the constructor and compared member
/// by member.
/// </summary>
[ImmutableObject(true)]
[DataContract(Namespace = "")]
public class CustomCommand : IEquatable<CustomCommand>
{
    [DataMember(Name = "Name")]
    private readonly string _Name = null!;

    [DataMember(Name = "Url")]
    private readonly string _Url = null!;

    [DataMember(Name = "Window")]
    private readonly string _Window = null!;

    [DataMember(Name = "Output")]
    private readonly string _Output = null!;

    [DataMember(Name = "Icon")]
    private readonly string _Icon = null!;

    [DataMember(Name = "Text")]
    private readonly string _Text = null!;

    [DataMember(Name = "Tooltip")]
    private readonly string _Tooltip = null!;

    /// <summary>
    /// Stores the values as given, with no null checks. Null fields hash as 0 and are passed to the
    /// comparer in Equals.
    /// </summary>
    public CustomCommand(string name, string url, string window, string output, string icon, string text, string tooltip)
    {
        _Name    = name;
        _Url     = url;
        _Window  = window;
        _Output  = output;
        _Icon    = icon;
        _Text    = text;
        _Tooltip = tooltip;
    }

    public string Name => _Name;

    public string Url => _Url;

    public string Window => _Window;

    public string Output => _Output;

    public string Icon => _Icon;

    public string Text => _Text;

    public string Tooltip => _Tooltip;

    public bool Equals(CustomCommand? other)
    {
        if (ReferenceEquals(this, other))
            return true;
        if (other is null)
            return false;
        var c = new MemberwiseSingleObjectComparer();
        return c.Equals(_Name, other._Name) &&
               c.Equals(_Url, other._Url) &&
               c.Equals(_Window, other._Window) &&
               c.Equals(_Output, other._Output) &&
               c.Equals(_Icon, other._Icon) &&
               c.Equals(_Text, other._Text) &&
               c.Equals(_Tooltip, other._Tooltip);
    }

    public override bool Equals(object? obj)
    {
        return Equals(obj as CustomCommand);
    }

    private int? _hashCodeCache;
    /// <summary>
    /// All seven fields feed the hash. Because the fields are readonly, the cached value stays
    /// valid for the object's lifetime.
    /// </summary>
    public override int GetHashCode()
    {
        if (_hashCodeCache is not null)
            return _hashCodeCache.Value;
        var result = HashCodeCreator.Create(_Name?.GetHashCode() ?? 0,
                                            _Url?.GetHashCode() ?? 0,
                                            _Window?.GetHashCode() ?? 0,
                                            _Output?.GetHashCode() ?? 0,
                                            _Icon?.GetHashCode() ?? 0,
                                            _Text?.GetHashCode() ?? 0,
                                            _Tooltip?.GetHashCode() ?? 0);
        _hashCodeCache = result;
        return result;
    }
}
